/*
 * Base class for converters that load a CSV file into one table of an Access database.
 * KiriToDotNetConvert runs a fixed sequence of steps. CsvReader fills _dataList, and the insert
 * loop skips its first row as a header. The subclass's ReadDataChk validates the rows, DBDelete
 * empties the target table, and DBInsert inserts the rows in one transaction through the
 * subclass's CreateSQL, skipping any row that ThroughCondition flags. Status, counts and log text
 * gather in _objKekka, which is the result handed back; _prg shows progress and carries the user's
 * cancel request.
 */
using System;
using System.Collections;
using System.Data.OleDb;
using System.Windows.Forms;
using KiriToDotNetConvert.Cls;
using KiriToDotNetConvert.Ini;
using KiriToDotNetConvert.Lib;
using JbaFileLib.CSV;
using System.Text;


namespace KiriToDotNetConvert.Convert
{
    public abstract class AbstractConvert
    {

        protected long _maxId;

        protected ClsParameter _param { get; set; }

        /// <summary>
        /// Header labels filled by CreateColumn and printed by CreateMsg above each row's values.
        /// </summary>
        protected string[] columns;

        protected int _kiriInputCount = 0;

        protected int _insertCnt = 0;

        /// <summary>
        /// Rows read by CsvReader as string arrays; the insert loops treat element 0 as the header
        /// and skip it.
        /// </summary>
        protected ArrayList _dataList;

        protected FormMain ParentForm;

        protected ClsKekka _objKekka = new ClsKekka();

        /// <summary>
        /// Created only when there is at least one data row; failure paths close it and set it to
        /// null so later checks skip it.
        /// </summary>
        protected ProgressBarControl _prg;


        protected string throughMsg = "";



        /// <summary>
        /// コンストラクター
        /// </summary>
        public AbstractConvert(ClsParameter param)
        {
            _param = param;
            _objKekka.Index = _param.Index;
            ParentForm = _param.ParentForm;
        }



        /// <summary>
        /// 基幹生成
        /// </summary>
        /// <returns></returns>
        public ClsKekka KiriToDotNetConvert()
        {
            this.CsvReader();
            // Subtracting 1 drops the header: a CSV of 11 lines gives 10 rows to convert.
            _kiriInputCount = _dataList.Count - 1;
            _objKekka.TaisyoCnt = _kiriInputCount;
            // With no data rows the table is left untouched and no progress window opens; only
            // Total is filled in.
            if (_kiriInputCount == 0)
            {
                _objKekka.Total = _objKekka.KekkaCnt + "/" + _objKekka.TaisyoCnt;
                return _objKekka;
            }

            _prg = new ProgressBarControl();
            _prg.Maximum = _kiriInputCount;
            _prg.Show(ParentForm);


            _prg.Message = _param.TableNameAlias + "の取込データをチェックしています。";
            // Validation runs before DBDelete, so rows that fail it leave the existing table
            // contents intact.
            if (ReadDataChk() == false)
            {

                _objKekka.StrKekka = "失敗";
                if (_prg != null)
                {
                    _prg.Close();
                    _prg = null;
                }
                return _objKekka;
            }

            // DBDelete commits in its own transaction, so a later rollback in DBInsert does not
            // bring the deleted rows back.
            if (DBDelete() == false)
            {

                _objKekka.StrKekka = "失敗";
                _objKekka.Total = _objKekka.KekkaCnt + "/" + _objKekka.TaisyoCnt;
                if (_prg != null)
                {
                    _prg.Close();
                    _prg = null;
                }
                return _objKekka;
            }
            _prg.Value = 0;

            _prg.Message = _param.TableNameAlias + "をコンバートしています。";
            // The return value is not used; DBInsert records success, cancel or failure in
            // _objKekka and closes _prg itself.
            DBInsert();
            return _objKekka;


        }


        /// <summary>
        /// CSVデータ読み込み処理
        /// </summary>
        protected virtual void CsvReader()
        {

            _dataList = ClsCsv.FileReadEx(_param.CsvPathAndFileName, true);

        }

        /// <summary>
        /// DBの指定テーブルを削除する
        /// </summary>
        /// <returns></returns>
        protected virtual bool DBDelete()
        {
            var sql = "Delete from " + _param.TableName;
            ClsAccessDB objADb = new ClsAccessDB(sql);
            bool returnValue = true;

            using (OleDbConnection _con = new OleDbConnection())
            {
                try
                {
                    objADb._con = _con;
                    objADb.Open(ClsStaticDB.StaticDB);
                    objADb.CreateCommand();
                    objADb.Begin();

                    objADb.UPDATE_Tran(sql);
                    objADb.Commit();


                }
                catch (Exception ex)
                {
                    returnValue = false;
                    MessageBox.Show(_param.TableNameAlias + "削除中にエラーが発生しました。\n" + ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    objADb.Close();
                }
                return returnValue;
            }
        }

        /// <summary>
        /// DBにインサートを行う。
        /// </summary>
        /// <returns></returns>
        protected virtual bool DBInsert()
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

                    foreach (string[] line in _dataList)
                    {
                        if (_prg.Canceled)
                        {
                            _objKekka.StrKekka = "キャンセル";
                            break;
                        }
                        if (loop == 0)
                        {

                            loop++;
                            continue;
                        }
                        //エラーが起きたとき原因を特定するため

                        lineMsg = CreateMsg(line);

                        // lineMsg is built before this check so that both the skip log and the
                        // catch block can show the row being handled.
                        if (ThroughCondition(line) == true)
                        {
                            _objKekka.ThroughCnt += 1;
                            _objKekka.LogMsg += System.Environment.NewLine + "読み飛ばし対象データ:" + (loop + 1) + "行目" + System.Environment.NewLine + lineMsg + throughMsg + System.Environment.NewLine;



                            loop += 1;
                            continue;
                        }

                        row = CreateSQL(line, loop);

                        // Affected row count, normally 1 for a single-row INSERT; an exception
                        // here reaches the catch with the transaction already rolled back by
                        // UPDATE_Tran.
                        _insertCnt = objADb.UPDATE_Tran(row);
                        _objKekka.KekkaCnt += _insertCnt;
                        loop += 1;
                        _maxId += 1;

                        if (_prg != null)
                        {
                            // Skipped rows do not advance the bar, so it ends below Maximum when
                            // any row is skipped.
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

                    // Any skipped row yields 確認 for the whole run; otherwise a run that was not
                    // cancelled reports 成功.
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
                    // Assignment, not append, so skip messages gathered earlier are replaced by
                    // the failing row and the exception details.
                    _objKekka.LogMsg = "エラー対象データ" + lineMsg + System.Environment.NewLine + ex.ToString() + System.Environment.NewLine + ex.StackTrace;
                    MessageBox.Show(_param.TableNameAlias + "コンバートにエラーが発生しました\n" + ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                finally
                {
                    // Runs on the return false path too, so Total is set even after a failure.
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

        /// <summary>
        /// コンバート結果ログメッセージを作成する。対象データを含む。
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        protected virtual string CreateMsg(string[] obj)
        {
            //何行目のデータに問題があるのか知るためのメッセージ
            StringBuilder msg = new StringBuilder();

            // columns is rebuilt on every call; the result is two tab-separated lines, the labels
            // and then the row's fields.
            CreateColumn();

            for (int index = 0; index < columns.Length; index++)
            {
                msg.Append(columns[index] + "\t");
            }
            msg.Append(System.Environment.NewLine);


            foreach (string str in obj)
            {
                msg.Append(str + "\t");
            }
            msg.Append(System.Environment.NewLine);

            return msg.ToString();
        }

        protected abstract void CreateColumn();

        /// <summary>
        /// Returns one complete SQL statement for a row; index is the row's position counted from
        /// the header.
        /// </summary>
        protected abstract string CreateSQL(string[] line, int index=0);
        /// <summary>
        /// Returning false stops the run before the table is touched and marks the result 失敗.
        /// </summary>
        protected abstract bool ReadDataChk();

        /// <summary>
        /// Returning true skips the row, counts it in ThroughCnt and logs it with throughMsg; the
        /// default skips nothing.
        /// </summary>
        protected virtual bool ThroughCondition(string[] line)
        {
            return false;
        }

    }
}
