/*
 * Converter whose insert step writes one row per distinct two-character prefix of the first CSV
 * field rather than one row per CSV line. ReadDataChk requires each row to be non-empty with a
 * first field of 2 to 10 characters. The overridden DBInsert first groups the data rows by that
 * prefix, building a four-field array for each new prefix. It then feeds those arrays through
 * CreateMsg, ThroughCondition and CreateSQL inside one transaction, with the same cancel, commit
 * and status handling as the base class.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Text;
using System.Windows.Forms;
using KiriToDotNetConvert.Cls;
using KiriToDotNetConvert.Ini;
using KiriToDotNetConvert.Lib;

namespace KiriToDotNetConvert.Convert
{
    public class ConvDouitsutsuchoukanri : AbstractConvert
    {
        public ConvDouitsutsuchoukanri(ClsParameter param) : base(param)
        {
        }

        protected override void CreateColumn()
        {
            // Labels for the four-field arrays built in DBInsert, in the order CreateSQL writes
            // them.
            columns = new string[] { "項1", "項", "同一通帳管理", "年度" };
        }


        protected override string CreateSQL(string[] line, int index = 0)
        {
            StringBuilder SQL = new StringBuilder();
            SQL.AppendLine("Insert into " + _param.TableName + " ( ");

            SQL.AppendLine(" 項1");
            SQL.AppendLine(" ,項 ");
            SQL.AppendLine(" ,同一通帳管理 ");
            SQL.AppendLine(" ,年度 ");
            SQL.AppendLine("    )Values( ");

            SQL.AppendLine(ClsCommon.SqlEscape(line[0]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[1]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[2]));
            // line[3] is the year that DBInsert formats from an int, so it goes in as a bare
            // numeric literal while the other three fields are escaped.
            SQL.AppendLine("," + line[3]);

            SQL.AppendLine(")");
            return SQL.ToString();
        }

        protected override bool ReadDataChk()
        {
            int index = 0;
            // Unlike the insert loop, this check does not skip index 0, so the header row must
            // also pass it.
            foreach (string[] line in _dataList)
            {
                // An empty row is logged and skipped before line[0] is read.
                if (line.Length == 0)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "データがありません" + System.Environment.NewLine;
                    index++;
                    continue;
                }
                // Both length tests can add a message for the same row; the insert step later
                // takes Substring(0, 2), which needs at least 2 characters.
                if (line[0].Length < 2)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "項1の桁が2桁以下です。" + System.Environment.NewLine;
                }
                if (line[0].Length > 10)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "項の桁が10桁以上です。" + System.Environment.NewLine;
                }
                index++;
            }
            // The outcome depends only on whether any message was logged, not on StrKekka.
            if (string.IsNullOrEmpty(_objKekka.LogMsg))
            {
                return true;
            }
            return false;
        }

        protected override bool DBInsert()
        {
            bool returnValue = true;

            string lineMsg = "";
            string row = "";
            ClsAccessDB objADb;

            using (OleDbConnection _con = new OleDbConnection())
            {
                objADb = new ClsAccessDB();
                try
                {
                    objADb._con = _con;
                    objADb.Open(ClsStaticDB.StaticDB);
                    objADb.CreateCommand();
                    objADb.Begin();

                    _insertCnt = 0;
                    int loop = 0;

                    // Maps each prefix to the column 2 value of the first row that had it; later
                    // rows with the same prefix are ignored.
                    Dictionary<string, string> hash = new Dictionary<string, string>();
                    ArrayList arrayList = new ArrayList();

                    int index = 0;
                    foreach (string[] line in _dataList)
                    {
                        if (index == 0)
                        {
                            index++;
                            continue;
                        }
                        // Example: first fields "0101", "0102" and "0201" give keys "01", "01",
                        // "02", so two rows are inserted, with "01" taking column 2 of the "0101"
                        // row.
                        string key = line[0].Substring(0, 2);
                        if (!hash.ContainsKey(key))
                        {
                            hash[key] = line[2];//[項の頭2桁,C]
                            // The array holds the prefix, column 2, the fixed text しない and the
                            // year from ClsCommon.GetTodaySeirekiNendo(true), matching CreateSQL's
                            // column order.
                            string[] addStr = { key, line[2], "しない", ClsCommon.GetTodaySeirekiNendo(true) + "" };
                            arrayList.Add(addStr);
                        }
                        index++;
                    }

                    row = "";
                    // Only the grouped rows are inserted, so the progress bar, whose Maximum is
                    // the CSV data row count, stops short when prefixes repeat.
                    foreach (string[] line in arrayList)
                    {
                        if (_prg.Canceled)
                        {
                            _objKekka.StrKekka = "キャンセル";
                            break;
                        }

                        //エラーが起きたとき原因を特定するため
                        lineMsg = CreateMsg(line);

                        if (ThroughCondition(line) == true)
                        {
                            _objKekka.ThroughCnt += 1;
                            // Here loop counts grouped rows from 0, so loop + 1 is the position in
                            // the grouped list, not a CSV line number.
                            _objKekka.LogMsg += System.Environment.NewLine + "読み飛ばし対象データ:" + (loop + 1) + "行目" + System.Environment.NewLine + lineMsg + throughMsg + System.Environment.NewLine;


                            loop += 1;
                            continue;
                        }

                        row = CreateSQL(line, loop);
                        _insertCnt = objADb.UPDATE_Tran(row);
                        _objKekka.KekkaCnt += _insertCnt;
                        loop += 1;
                        _maxId += 1;

                        if (_prg != null)
                        {
                            _prg.Value += _insertCnt;
                        }
                    }

                    // A cancelled import keeps none of its rows.
                    if (_objKekka.StrKekka == "キャンセル")
                    {
                        objADb.Rollback();
                    }
                    else
                    {
                        objADb.Commit();
                    }

                    if (_objKekka.ThroughCnt > 0)
                    {
                        _objKekka.StrKekka = "確認";
                    }
                    else if (_objKekka.StrKekka != "キャンセル")
                    {
                        _objKekka.StrKekka = "成功";
                    }

                }
                catch (Exception ex)
                {
                    if (_prg != null)
                    {
                        _prg.Close();
                        _prg = null;
                    }
                    _objKekka.StrKekka = "失敗";
                    // Replaces the whole log with the grouped row being handled and the exception
                    // details.
                    _objKekka.LogMsg = "エラー対象データ" + lineMsg + System.Environment.NewLine + ex.ToString() + System.Environment.NewLine + ex.StackTrace;
                    MessageBox.Show(_param.TableNameAlias + "コンバートにエラーが発生しました\n" + ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                finally
                {
                    objADb.Close();
                    if (_prg != null)
                    {
                        _prg.Close();
                    }
                    _objKekka.Total = _objKekka.KekkaCnt + "/" + _objKekka.TaisyoCnt;
                }
            }
            return returnValue;

        }
    }
}
