/*
 * Drives FormMain end to end through its controls. Each test builds an app folder, a CSV folder
 * and an SQLite database, may write K.config pointing at that database, and shows the window. It
 * then clicks buttons while Ui.Modal answers, in order, the message boxes and dialogs that open.
 * The grid has one row per import, with a 選択 flag, a 処理件数/全体件数 figure and a 結果. Tests check it
 * together with the database rows, the backup folder, the Desktop error log and the window's
 * labels. Config must run before Start, because the form checks the setting when it is shown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using KiriToDotNetConvert.Ini;
using Xunit;

namespace KiriToDotNetConvert.Tests
{
    public class FormMainTests : IDisposable
    {
        /// <summary>
        /// _app is where K.config is written. Its parent folder also receives the bk backups.
        /// </summary>
        readonly string _app;
        readonly string _csv;
        readonly string _db;
        FormMain _form;

        /// <summary>
        /// The master CSV has three codes; two share the first two digits 11. The ledger CSV has
        /// one income row and one expense row.
        /// </summary>
        public FormMainTests()
        {
            string work = Ui.NewFolder();
            _app = Directory.CreateDirectory(Path.Combine(work, "app")).FullName;
            _csv = Directory.CreateDirectory(Path.Combine(work, "csv")).FullName;
            _db = Ui.NewDb(work);
            Ui.WriteCsv(Path.Combine(_csv, "会計マスタ.csv"),
                Ui.MasterHeader,
                "110101,授業料,授業料,授業料,,収入",
                "110102,教材費,授業料,教材費,,収入",
                "210101,消耗品費,教育費,消耗品,,支出");
            Ui.WriteCsv(Path.Combine(_csv, "会計管理.csv"),
                Ui.LedgerHeader,
                "1,2019/05/10,110101,授業料,,,5000,0,収入,授業料,授業料,,1,1989",
                "1,2019/06/01,210101,文具,,,0,1200,支出,教育費,消耗品,,2,1989");
        }

        /// <summary>
        /// Dispose is skipped when a test has already closed the window, as EndClosesTheWindow
        /// does.
        /// </summary>
        public void Dispose()
        {
            if (_form != null && !_form.IsDisposed) _form.Dispose();
        }

        /// <summary>
        /// The XML element name is the one ClsIni reads back as xmlDBPath. An empty string writes a
        /// setting with no path.
        /// </summary>
        void Config(string dbPath)
        {
            File.WriteAllText(Path.Combine(_app, "K.config"), "<ClsIniSettings><xmlDBPath>" + dbPath + "</xmlDBPath></ClsIniSettings>");
        }

        /// <summary>
        /// AppPath is set after the constructor but before Show, so checks made when the window
        /// loads use the test's app folder.
        /// </summary>
        FormMain Start()
        {
            _form = new FormMain();
            ClsStaticDB.AppPath = _app;
            _form.Show();
            // DoEvents lets the window handle the messages from being shown before the test
            // inspects it.
            Application.DoEvents();
            return _form;
        }

        /// <summary>参照: the folder dialog, opened on the test's CSV folder, is accepted.</summary>
        void ChooseCsvFolder()
        {
            // folderDialog is private, so it is reached by reflection. Presetting SelectedPath
            // makes the dialog's OK return the test folder.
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
            // Each answer handler takes the next message box in turn. A box beyond the given
            // answers fails the test in Ui.Modal.
            Ui.Modal(() => Ui.Find<Button>(_form, "CmdExe").PerformClick(), answers.Select(a => Ui.Answer(said, a)).ToArray());
            return said;
        }

        void OpenDBSetting(Action<Form> handler)
        {
            Ui.Modal(() => Ui.Find<MenuStrip>(_form, "menuStrip1").Items["ToolStripDBSetting"].PerformClick(), handler);
        }

        long Count(string table)
        {
            return (long)Ui.Sql(_db, "select count(*) from " + table);
        }

        [Fact]
        public void StartListsTheImportsAndRefusesToRunWithoutASetting()
        {
            Start();
            // All three imports are listed and selected by default.
            Assert.Equal(new[] { "会計マスタ", "収支/予算データ", "同一通帳管理" }, Grid().AsEnumerable().Select(r => r["対象データ"]));
            Assert.All(Grid().AsEnumerable(), r => Assert.True((bool)r["選択"]));
            // With no folder chosen, the CSV folder defaults to DORDEREX on the Desktop, which Ui
            // points at a temporary folder.
            Assert.Equal(Path.Combine(Ui.Desktop, "DORDEREX"), Ui.Find<Label>(_form, "lblPathFolder").Text);
            Assert.Equal("データベース設定ファイルがみつかりません。データベース設定を行って下さい。", Ui.Find<Label>(_form, "LblDB").Text);
            // Without a setting, 実行 stays disabled.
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
            // A full run shows exactly one message box.
            Assert.Equal(new[] { "正常に終了しました。" }, Execute(DialogResult.OK));

            // The backup goes to bk/yyyyMMdd beside the app folder, one file per run.
            Assert.Single(Directory.GetFiles(Path.Combine(Path.GetDirectoryName(_app), "bk", DateTime.Now.ToString("yyyyMMdd")), "コンバート前DBBackup*.mdb"));
            // 同一通帳管理 handles 2 of 3 master rows. 110101 and 110102 share 項1 11, and 210101 gives
            // 21, matching the 11,21 checked below.
            Assert.Equal(new object[] { "3/3", "2/2", "2/3" }, Grid().AsEnumerable().Select(r => r["処理件数/全体件数"]));
            Assert.All(Grid().AsEnumerable(), r => Assert.Equal("成功", r["結果"]));
            Assert.Equal(3L, Count("会計科目マスタ"));
            // For 110102 the stored 項1 is the first two digits, 11, and CODE is the last four,
            // 0102.
            Assert.Equal("教材費|11|0102", Ui.Sql(_db, "select 会計名 || '|' || 項1 || '|' || CODE from 会計科目マスタ where 会計名コード = '110102'"));
            // 2019/06/01 falls in the first year of 令和, which began in May 2019, so 年 is 1.
            Assert.Equal("2019/06/01 00:00:00|0|1200|2|1|令和", Ui.Sql(_db, "select 年月日 || '|' || 収入額 || '|' || 支出額 || '|' || SEQ || '|' || 年 || '|' || 元号 from 会計管理 where 伝番 = 2"));
            Assert.Equal("11,21", Ui.Sql(_db, "select group_concat(項1) from 同一通帳管理"));
        }

        [Fact]
        public void ExecuteWithABadRowFailsThatImportKeepsItsRowsAndWritesTheLog()
        {
            // The earlier row lets the test check that the failed import leaves 会計管理 as it was:
            // only 前回 is left, and no new row.
            Ui.Sql(_db, "insert into 会計管理 (年度, 摘要) values (1, '前回')");
            // The log sits on the Desktop and is named by the day of the month. Its earlier text
            // must still be at the start after the run.
            string log = Path.Combine(Ui.Desktop, "納入金コンバートエラーLog" + DateTime.Now.ToString("dd") + ".txt");
            File.WriteAllText(log, "前の実行\r\n", Encoding.GetEncoding("shift_jis"));
            Ui.WriteCsv(Path.Combine(_csv, "会計管理.csv"),
                Ui.LedgerHeader,
                ",2019/05/10,110101,授業料,,,5000,0,収入,授業料,授業料,,1,1989");
            Config(_db);
            Start();
            ChooseCsvFolder();
            Assert.Equal(new[] { "コンバートに失敗しました。\nログファイルを確認して下さい。" }, Execute(DialogResult.OK));
            Assert.Equal(new object[] { "成功", "失敗", "成功" }, Grid().AsEnumerable().Select(r => r["結果"]));
            Assert.Equal("前回", Ui.Sql(_db, "select group_concat(摘要) from 会計管理"));
            Assert.StartsWith("前の実行\r\n", File.ReadAllText(log, Encoding.GetEncoding("shift_jis")));
            // Newlines are normalized so the check holds whatever Environment.NewLine the log was
            // written with.
            Assert.Contains("2行目\r\n年度が未入力です。", File.ReadAllText(log, Encoding.GetEncoding("shift_jis")).Replace(Environment.NewLine, "\r\n"));
        }

        [Fact]
        public void CancelInTheProgressDialogStopsThatImportAndTheOnesAfterIt()
        {
            // This earlier row shows that the import after the cancelled one never runs.
            Ui.Sql(_db, "insert into 同一通帳管理 (項1) values ('前回')");
            var lines = new List<string> { Ui.LedgerHeader };
            // 20000 rows keep the ledger import busy long enough for the cancel thread to click.
            for (int i = 1; i <= 20000; i++) lines.Add("1,2019/05/10,110101,授業料,,,5000,0,収入,授業料,授業料,," + i + ",1989");
            Ui.WriteCsv(Path.Combine(_csv, "会計管理.csv"), lines.ToArray());
            Config(_db);
            Start();
            ChooseCsvFolder();
            // With the master unselected, its 結果 stays empty.
            Grid().Rows[0]["選択"] = false;
            // The progress dialog lives on a thread of its own: its キャンセル is clicked there once it shows.
            var cancel = new System.Threading.Thread(() =>
            {
                Form progress = null;
                while (progress == null)
                {
                    System.Threading.Thread.Sleep(10);
                    // OpenForms is copied to an array first, since the UI thread may open or close
                    // forms while it is read.
                    progress = Application.OpenForms.Cast<Form>().ToArray().FirstOrDefault(f => f is FrmProgress && f.IsHandleCreated && f.Visible);
                }
                // once the inserts have begun
                while ((int)progress.Invoke(new Func<int>(() => Ui.Find<ProgressBar>(progress, "ProgressBar").Value)) == 0) System.Threading.Thread.Sleep(10);
                // Controls of the progress dialog must be touched on its own thread, hence Invoke.
                progress.Invoke(new MethodInvoker(() => Ui.Click(progress, "キャンセル")));
            }) { IsBackground = true };
            cancel.Start();
            Assert.Equal(new[] { "処理がキャンセルされました。" }, Execute(DialogResult.OK));
            Assert.Equal(new object[] { "", "キャンセル", "" }, Grid().AsEnumerable().Select(r => r["結果"]));
            // The ledger table started empty and stays so, so nothing from the cancelled import is
            // kept.
            Assert.Equal(0L, Count("会計管理"));
            Assert.Equal("前回", Ui.Sql(_db, "select group_concat(項1) from 同一通帳管理"));
        }

        [Fact]
        public void ExecuteStopsOnAMissingFolderSelectionOrCsv()
        {
            Config(_db);
            Start();
            // Before a folder is chosen, the default DORDEREX folder does not exist on the
            // temporary Desktop.
            Assert.Equal(new[] { "csvファイルパスフォルダが存在しません" }, Execute(DialogResult.OK));
            ChooseCsvFolder();
            Ui.Find<CheckBox>(_form, "chkboxSelect").Checked = false;
            Assert.Equal(new[] { "変換対象が選択されていません。" }, Execute(DialogResult.OK));
            Ui.Find<CheckBox>(_form, "chkboxSelect").Checked = true;
            File.Delete(Path.Combine(_csv, "会計管理.csv"));
            System.Threading.Thread.Sleep(1000); // a backup of the same second would ask to overwrite
            // The missing file is listed by name. The run stops before importing anything, so
            // 会計科目マスタ stays empty even though its CSV exists.
            Assert.Equal(new[] { "下記csvファイルが存在していません。\n会計管理.csv\n" }, Execute(DialogResult.OK));
            Assert.Equal(0L, Count("会計科目マスタ"));
        }

        [Fact]
        public void DatabaseSettingRefusesAnEmptyPathSavesKConfigAndTheMainWindowRechecksIt()
        {
            // No Config call, so the window starts without a setting.
            Start();
            var said = new List<string>();
            OpenDBSetting(setting =>
            {
                // The first save, with the path still empty, is refused with a message.
                Ui.Modal(() => Ui.Click(setting, "保　存"), Ui.Answer(said, DialogResult.OK));
                // Ui.Pick types the database path into the file dialog opened by 参照.
                Ui.Modal(() => Ui.Click(setting, "参照"), Ui.Pick(_db));
                Ui.Modal(() => Ui.Click(setting, "保　存"), Ui.Answer(said, DialogResult.OK));
                Ui.Click(setting, "終　了");
            });
            Assert.Equal(new[] { "データベースパスが設定されていません。", "保存しました" }, said);
            Assert.Equal(_db, new ClsIni(Path.Combine(_app, "K.config")).IniLoad().xmlDBPath);
            // After 終了 the main window rechecks the new setting: the title shows the path, the
            // warning clears and 実行 is enabled.
            Assert.Equal("School PRO学校会計取込処理  " + _db, _form.Text);
            Assert.Equal("", Ui.Find<Label>(_form, "LblDB").Text);
            Assert.True(_form.Enabled);
            Assert.True(Ui.Find<Button>(_form, "CmdExe").Enabled);
        }

        [Fact]
        public void DatabaseSettingLoadsTheSavedPathAndAsksBeforeDroppingAChange()
        {
            Config(_db);
            Start();
            var said = new List<string>();
            string shown = null;
            bool openAfterNo = false;
            OpenDBSetting(setting =>
            {
                // On opening, the text box holds the path already saved in K.config.
                var path = Ui.Find<TextBox>(setting, "tbDBPath");
                shown = path.Text;
                Ui.Modal(() => Ui.Click(setting, "参照"), Ui.Pick(_db));
                // Choosing a path with 参照 counts as a change even when it is the same path, so 終了
                // asks. Answering No keeps the window open.
                Ui.Modal(() => Ui.Click(setting, "終　了"), Ui.Answer(said, DialogResult.No));
                path.Text = "/elsewhere/Kaikei.mdb";
                // Setting Text from code resets a TextBox's Modified flag to false, so it is set
                // by hand to look like a user edit.
                path.Modified = true;
                Ui.Modal(() => Ui.Click(setting, "終　了"), Ui.Answer(said, DialogResult.No));
                openAfterNo = !setting.IsDisposed;
                // Answering Yes closes without saving, so K.config keeps the original path.
                Ui.Modal(() => Ui.Click(setting, "終　了"), Ui.Answer(said, DialogResult.Yes));
            });
            Assert.Equal(_db, shown);
            Assert.True(openAfterNo);
            // Every 終了 that found an unsaved change asked the same question, three times in all.
            Assert.Equal(3, said.Count(m => m == "設定が保存されていません。終了してもよろしいですか？"));
            Assert.Equal(_db, new ClsIni(Path.Combine(_app, "K.config")).IniLoad().xmlDBPath);
        }

        [Fact]
        public void DatabaseSettingIsDisposedOnceItsEndHasClosedIt()
        {
            Start();
            Form shown = null;
            OpenDBSetting(setting => { shown = setting; Ui.Click(setting, "終　了"); });
            // Closing with 終了 must also dispose the setting window, and leave the main window
            // enabled.
            Assert.True(shown.IsDisposed);
            Assert.True(_form.Enabled);
        }

        [Fact]
        public void SettingCheckSaysWhatIsWrong()
        {
            // An empty path gives a different message from a missing K.config or a missing
            // database file.
            Config("");
            Start();
            Assert.Equal("データベース設定がされていません。データベース設定を行って下さい。", Ui.Find<Label>(_form, "LblDB").Text);
            string missing = Path.Combine(_app, "none.mdb");
            Config(missing);
            // Opening and closing the setting window is what makes the main window reread
            // K.config.
            OpenDBSetting(setting => Ui.Click(setting, "終　了"));
            Assert.Equal("指定されたデータベースが見つかりません。データベース設定を行って下さい。", Ui.Find<Label>(_form, "LblDB").Text);
            Assert.Equal("School PRO学校会計取込処理  " + missing, _form.Text);
            Assert.False(Ui.Find<Button>(_form, "CmdExe").Enabled);
        }

        [Fact]
        public void EndClosesTheWindow()
        {
            Start();
            // 終了 on the main window closes and disposes it.
            Ui.Find<Button>(_form, "CmdEnd").PerformClick();
            Assert.True(_form.IsDisposed);
        }
    }
}
