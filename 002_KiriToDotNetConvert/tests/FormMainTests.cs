using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using KiriToDotNetConvert.Ini;
using Xunit;

namespace KiriToDotNetConvert.Tests
{
    public class FormMainTests : IDisposable
    {
        readonly string _app;
        readonly string _csv;
        readonly string _db;
        FormMain _form;

        public FormMainTests()
        {
            string work = Ui.NewFolder();
            _app = Directory.CreateDirectory(Path.Combine(work, "app")).FullName;
            _csv = Directory.CreateDirectory(Path.Combine(work, "csv")).FullName;
            _db = Ui.NewDb(work);
            Ui.WriteCsv(Path.Combine(_csv, "会計マスタ.csv"),
                "会計名コード,会計名,項,目,節,収支",
                "110101,授業料,授業料,授業料,,収入",
                "110102,教材費,授業料,教材費,,収入",
                "210101,消耗品費,教育費,消耗品,,支出");
            Ui.WriteCsv(Path.Combine(_csv, "会計管理.csv"),
                "年度,年月日,会計名コード,摘要,支払先,予算額,収入額,支出額,収支,項,目,節,伝番,西暦年度",
                "1,2019/05/10,110101,授業料,,,5000,0,収入,授業料,授業料,,1,1989",
                "1,2019/06/01,210101,文具,,,0,1200,支出,教育費,消耗品,,2,1989");
        }

        public void Dispose()
        {
            if (_form != null && !_form.IsDisposed) _form.Dispose();
        }

        void Config(string dbPath)
        {
            File.WriteAllText(Path.Combine(_app, "K.config"), "<ClsIniSettings><xmlDBPath>" + dbPath + "</xmlDBPath></ClsIniSettings>");
        }

        FormMain Start()
        {
            _form = new FormMain();
            ClsStaticDB.AppPath = _app;
            _form.Show();
            Application.DoEvents();
            return _form;
        }

        /// <summary>参照: the folder dialog, opened on the test's CSV folder, is accepted.</summary>
        void ChooseCsvFolder()
        {
            var dialog = (FolderBrowserDialog)typeof(FormMain).GetField("folderDialog", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_form);
            dialog.SelectedPath = _csv;
            Ui.Modal(() => Ui.Find<Button>(_form, "CmdRef").PerformClick(), d => Ui.Click(d, "OK"));
        }

        DataTable Grid()
        {
            return (DataTable)Ui.Find<DataGridView>(_form, "dataGridView1").DataSource;
        }

        List<string> Execute(params DialogResult[] answers)
        {
            var said = new List<string>();
            Ui.Modal(() => Ui.Find<Button>(_form, "CmdExe").PerformClick(), answers.Select(a => Ui.Answer(said, a)).ToArray());
            return said;
        }

        long Count(string table)
        {
            return (long)Ui.Sql(_db, "select count(*) from " + table);
        }

        [Fact]
        public void StartListsTheImportsAndRefusesToRunWithoutASetting()
        {
            Start();
            Assert.Equal(new[] { "会計マスタ", "収支/予算データ", "同一通帳管理" }, Grid().AsEnumerable().Select(r => r["対象データ"]));
            Assert.All(Grid().AsEnumerable(), r => Assert.True((bool)r["選択"]));
            Assert.Equal(Path.Combine(Ui.Desktop, "DORDEREX"), Ui.Find<Label>(_form, "lblPathFolder").Text);
            Assert.Equal("データベース設定ファイルがみつかりません。データベース設定を行って下さい。", Ui.Find<Label>(_form, "LblDB").Text);
            Assert.False(Ui.Find<Button>(_form, "CmdExe").Enabled);
            Assert.Equal("Ver.1.0.0", Ui.Find<StatusStrip>(_form, "statusStrip1").Items["LblVer"].Text);
        }
    
        [Fact]
        public void SelectAllCheckboxSetsEveryRow()
        {
            Start();
            var all = Ui.Find<CheckBox>(_form, "chkboxSelect");
            all.Checked = false;
            Assert.All(Grid().AsEnumerable(), r => Assert.False((bool)r["選択"]));
            all.Checked = true;
            Assert.All(Grid().AsEnumerable(), r => Assert.True((bool)r["選択"]));
        }

        [Fact]
        public void BrowseChangesTheCsvFolder()
        {
            Start();
            ChooseCsvFolder();
            Assert.Equal(_csv, Ui.Find<Label>(_form, "lblPathFolder").Text);
        }

        [Fact]
        public void ExecuteImportsEveryTableAfterABackup()
        {
            Config(_db);
            Start();
            ChooseCsvFolder();
            Assert.Equal(new[] { "正常に終了しました。" }, Execute(DialogResult.OK));

            Assert.Single(Directory.GetFiles(Path.Combine(Path.GetDirectoryName(_app), "bk", DateTime.Now.ToString("yyyyMMdd")), "コンバート前DBBackup*.mdb"));
            Assert.Equal(new object[] { "3/3", "2/2", "2/3" }, Grid().AsEnumerable().Select(r => r["処理件数/全体件数"]));
            Assert.All(Grid().AsEnumerable(), r => Assert.Equal("成功", r["結果"]));
            Assert.Equal(3L, Count("会計科目マスタ"));
            Assert.Equal("教材費|11|0102", Ui.Sql(_db, "select 会計名 || '|' || 項1 || '|' || CODE from 会計科目マスタ where 会計名コード = '110102'"));
            Assert.Equal("2019/06/01 00:00:00|0|1200|2|1|令和", Ui.Sql(_db, "select 年月日 || '|' || 収入額 || '|' || 支出額 || '|' || SEQ || '|' || 年 || '|' || 元号 from 会計管理 where 伝番 = 2"));
            Assert.Equal("11,21", Ui.Sql(_db, "select group_concat(項1) from 同一通帳管理"));
        }
    }
}
