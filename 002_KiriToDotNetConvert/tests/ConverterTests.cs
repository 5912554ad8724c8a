/*
 * Checks the three importers that ConvertFactory builds from a ClsParameter, each run directly on
 * a fresh SQLite copy of the accounting database, along with the factory's refusal of an unknown
 * table and DBBackup's prompt before overwriting. Each test writes a Shift-JIS CSV, seeds one row,
 * runs the converter and reads the returned ClsKekka, whose StrKekka holds 成功 or 失敗 and whose
 * LogMsg holds the per-line messages.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using KiriToDotNetConvert.Cls;
using KiriToDotNetConvert.Convert;
using KiriToDotNetConvert.Ini;
using KiriToDotNetConvert.Lib;
using Xunit;

namespace KiriToDotNetConvert.Tests
{
    /// <summary>The converters as ConvertFactory makes them, on a stand-in database.</summary>
    public class ConverterTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own folder and
        /// database.
        /// </summary>
        readonly string _folder = Ui.NewFolder();
        readonly string _db;

        public ConverterTests()
        {
            _db = Ui.NewDb(_folder);
            // The converters find the database through this static. Ui disables test
            // parallelization, so tests cannot overwrite each other's value.
            ClsStaticDB.StaticDB = _db;
        }

        /// <summary>
        /// The converter reads the CSV at the given path. Table and alias are both the table name.
        /// </summary>
        ClsKekka Run(string table, string csv, params string[] lines)
        {
            string path = Path.Combine(_folder, csv);
            Ui.WriteCsv(path, lines);
            // The seeded row is how the assertion below checks that a failed or empty import
            // leaves the table as it was, with one row.
            Ui.Sql(_db, "insert into " + table + " (年度) values (2018)");
            var param = new ClsParameter { TableName = table, TableNameAlias = table, CsvPathAndFileName = path };
            ClsKekka kekka = new ConvertFactory().CreateInstance(param).KiriToDotNetConvert();
            Assert.Equal(1L, Ui.Sql(_db, "select count(*) from " + table));
            return kekka;
        }

        [Fact]
        public void MasterRefusesBadCodesDuplicatesAndEmptyRows()
        {
            ClsKekka kekka = Run("会計科目マスタ", "会計マスタ.csv", Ui.MasterHeader,
                "1,授業料,授業料,授業料,,収入",
                "",
                "110101,授業料,授業料,授業料,,収入",
                "110101,教材費,授業料,教材費,,収入",
                "11010123456,教材費,授業料,教材費,,収入");
            Assert.Equal("失敗", kekka.StrKekka);
            Assert.Contains("2行目" + Environment.NewLine + "会計名コードの桁が2桁以下です。", kekka.LogMsg);
            Assert.Contains("3行目" + Environment.NewLine + "データがありません", kekka.LogMsg);
            Assert.Contains("会計コードの[110101」が重複しています。", kekka.LogMsg);
            Assert.Contains("6行目" + Environment.NewLine + "会計名コードの桁が10桁以上です。", kekka.LogMsg);
            Assert.Contains("6行目" + Environment.NewLine + "CODEが4文字以上です。", kekka.LogMsg);
        }

        [Fact]
        public void SameBankBookRefusesShortOrEmptyCodesAndEmptyRows()
        {
            ClsKekka kekka = Run("同一通帳管理", "会計マスタ.csv", Ui.MasterHeader,
                "1,授業料,授業料,授業料,,収入",
                "",
                ",文具,教育費,消耗品,,支出");
            Assert.Equal("失敗", kekka.StrKekka);
            Assert.Contains("2行目" + Environment.NewLine + "項1の桁が2桁以下です。", kekka.LogMsg);
            Assert.Contains("3行目" + Environment.NewLine + "データがありません", kekka.LogMsg);
            // An empty code gets the same message as a one-digit code.
            Assert.Contains("4行目" + Environment.NewLine + "項1の桁が2桁以下です。", kekka.LogMsg);
        }

        [Fact]
        public void LedgerRefusesEmptyYearsBadDatesAmountsAndEmptyRows()
        {
            ClsKekka kekka = Run("会計管理", "会計管理.csv",
                Ui.LedgerHeader,
                ",2019/13/40,110101,授業料,,x,5千,0,収入,授業料,授業料,,1,1989",
                "");
            Assert.Equal("失敗", kekka.StrKekka);
            // The single row has an empty 年度, month 13 and day 40, a 予算額 of "x" and a 収入額 of "5千".
            // Each of these must produce its own message.
            foreach (string message in new[] { "年度が未入力です。", "年月日が正しくありません", "予算額に数値以外の値が入っています。", "収入額に数値以外の値が入っています。", "3行目" + Environment.NewLine + "データがありません" })
            {
                Assert.Contains(message, kekka.LogMsg);
            }
            // 支出額 is "0", a valid number, so no message may name it.
            Assert.DoesNotContain("支出額", kekka.LogMsg);
        }

        [Fact]
        public void AHeaderOnlyCsvImportsNothing()
        {
            ClsKekka kekka = Run("会計科目マスタ", "会計マスタ.csv", Ui.MasterHeader);
            Assert.Equal("成功", kekka.StrKekka);
            // Total is "processed/total". A header-only file gives 0/0 and still succeeds.
            Assert.Equal("0/0", kekka.Total);
        }

        [Fact]
        public void FactoryRefusesAnUnknownTable()
        {
            // 会計 is not one of the table names the factory knows.
            Assert.Throws<ArgumentException>(() => new ConvertFactory().CreateInstance(new ClsParameter { TableName = "会計" }));
        }

        [Fact]
        public void BackupAsksBeforeReplacingAnEarlierCopy()
        {
            string copy = Path.Combine(_folder, "copy.mdb");
            File.WriteAllText(copy, "earlier");
            var said = new List<string>();
            bool replaced = false, kept = true;
            // The copy already exists, so BackUp asks once. Answering Yes replaces it with the
            // database file and returns true.
            Ui.Modal(() => replaced = new DBBackup(_db).BackUp(copy), Ui.Answer(said, DialogResult.Yes));
            Assert.True(replaced);
            Assert.Equal(new FileInfo(_db).Length, new FileInfo(copy).Length);
            // Answering No leaves the copy and returns false. Both calls recorded one prompt each,
            // so two in all.
            Ui.Modal(() => kept = new DBBackup(_db).BackUp(copy), Ui.Answer(said, DialogResult.No));
            Assert.False(kept);
            Assert.Equal(2, said.Count);
        }
    }
}
