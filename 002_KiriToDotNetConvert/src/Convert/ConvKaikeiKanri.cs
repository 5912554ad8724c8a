/*
 * Converts rows of 会計管理.csv into Insert statements for the table named in the parameter.
 * ReadDataChk scans all rows, skips the first, and appends a message to the result log for every
 * bad field; any logged message makes it return false. CreateSQL builds one Insert for one row. It
 * maps CSV fields 0–13 to nineteen columns, adding SEQ from index and deriving 年, 月, 日 and 元号 from
 * the date in field 1. CreateColumn lists the sixteen column names.
 */
using KiriToDotNetConvert.Cls;
using System;
using System.Globalization;
using System.Text;

namespace KiriToDotNetConvert.Convert
{
    /// <summary>
    /// ConvertFactory creates this class when TableName is 会計管理.
    /// </summary>
    public class ConvKaikeiKanri : AbstractConvert
    {
        public ConvKaikeiKanri(ClsParameter param) : base(param) { }

        /// <summary>
        /// ｴｸｽﾎﾟｰﾄｷｰ単位の列を作成
        /// </summary>
        protected override void CreateColumn()
        {
            //Csv件数
            columns = new string[] {"年度","年月日","会計名コード","摘要","支払先","予算額","収入額","支出額","収支","項","目","節","年","月","日","元号" };
        }

        /// <summary>
        /// Insert文作成
        /// </summary>
        protected override string CreateSQL(string[] line,int index = 0)
        {
            // The column list and the value lines must stay in the same order. Every value after
            // the first starts with a comma.
            StringBuilder sb = new StringBuilder();
            DateTime tempDate;
            // The result of TryParse is ignored here. If parsing fails, tempDate stays
            // DateTime.MinValue and the date becomes #0001/01/01 00:00:00#.
            DateTime.TryParse(line[1], out tempDate);
            // The table name is taken from the parameter as it is.
            sb.AppendLine("Insert into " + _param.TableName + " ( ");
            sb.AppendLine("  年度");
            sb.AppendLine(" ,年月日");
            sb.AppendLine(" ,会計名コード");
            sb.AppendLine(" ,摘要");
            sb.AppendLine(" ,支払先");
            sb.AppendLine(" ,予算額");
            sb.AppendLine(" ,収入額");
            sb.AppendLine(" ,支出額");
            sb.AppendLine(" ,SEQ");
            sb.AppendLine(" ,収支");
            sb.AppendLine(" ,項");
            sb.AppendLine(" ,目");
            sb.AppendLine(" ,節");
            sb.AppendLine(" ,年 ");
            sb.AppendLine(" ,月 ");
            sb.AppendLine(" ,日 ");
            sb.AppendLine(" ,元号 ");
            sb.AppendLine(" ,伝番 ");
            sb.AppendLine(" ,西暦年度 ");
            sb.AppendLine("    )Values( ");
            sb.AppendLine("" + ClsCommon.StrToInt(line[0]));
            // With InvariantCulture the separators are always "/" and ":", whatever the machine's
            // culture. The # marks delimit a date literal.
            sb.AppendLine(",#" + tempDate.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture) +"#");//年月日
            sb.AppendLine("," + ClsCommon.SqlEscape(line[2]));
            sb.AppendLine("," + ClsCommon.SqlEscape(line[3]));
            sb.AppendLine("," + ClsCommon.SqlEscape(line[4]));
            sb.AppendLine("," + ClsCommon.StrToInt(line[5]));
            sb.AppendLine("," + ClsCommon.StrToInt(line[6]));
            sb.AppendLine("," + ClsCommon.StrToInt(line[7]));
            // SEQ is the caller's index, and it is 0 when none is passed.
            sb.AppendLine("," + index);//SEQ
            sb.AppendLine("," + ClsCommon.SqlEscape(line[8]));
            sb.AppendLine("," + ClsCommon.SqlEscape(line[9]));
            sb.AppendLine("," + ClsCommon.SqlEscape(line[10]));
            sb.AppendLine("," + ClsCommon.SqlEscape(line[11]));
            // Only the first slash-separated piece of the converted date is used, as 年.
            string[] tempDateArray = ClsCommon.SeirekiToWarekiSlash2(line[1]).Split('/');
            if (tempDateArray.Length != 0 )
            {
                sb.AppendLine("," + ClsCommon.SqlEscape(tempDateArray[0]));//年
                // Month and day come from the parsed date, not the split string, so they have no
                // leading zero; e.g. 2019/04/05 gives "4" and "5".
                sb.AppendLine("," + ClsCommon.SqlEscape(tempDate.Month.ToString()));
                sb.AppendLine("," + ClsCommon.SqlEscape(tempDate.Day.ToString()));
            }
            else
            {
                sb.AppendLine("," + ClsCommon.SqlEscape(""));
                sb.AppendLine("," + ClsCommon.SqlEscape(""));
                sb.AppendLine("," + ClsCommon.SqlEscape(""));
            }
            
            string Gengo = ClsCommon.GetGengo(tempDate);
            sb.AppendLine("," + ClsCommon.SqlEscape(Gengo));
            // Fields 12 and 13 fill 伝番 and 西暦年度, after the derived date columns.
            sb.AppendLine("," + ClsCommon.StrToInt(line[12]));//伝票
            sb.AppendLine("," + ClsCommon.StrToInt(line[13]));//西暦年度
            sb.AppendLine(")");
            return sb.ToString();
        }


        /// <summary>
        /// ﾃﾞｰﾀｽﾄｱすべきでないﾃﾞｰﾀが１件でも存在するとｺﾝﾊﾞｰﾄ処理は一切行わない
        /// </summary>
        protected override bool ReadDataChk()
        {
            // Counts rows including the skipped first one, so error messages use its 1-based
            // position; e.g. lineCnt 1 is reported as 2行目.
            int lineCnt = 0;
            //以下の場合はｺﾝﾊﾞｰﾄ処理を行わせない
            foreach (string[] line in _dataList)
            {

                // The first entry of _dataList is never checked.
                if (lineCnt == 0)
                {
                    lineCnt += 1;
                    continue;
                }
                // An empty row logs one error and skips the field checks that would index into it.
                if (line.Length == 0)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "データがありません" + Environment.NewLine;
                    lineCnt += 1;
                    continue;
                }
                // The checks do not stop at the first error, so one row can log several messages.
                if (line[0].Length == 0)//年度
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "年度が未入力です。" + Environment.NewLine;
                }
                if (line[1].Length == 0)//年月日
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "年月日が未入力です。" + Environment.NewLine;
                }
                DateTime tempDate;
                // Uses the current culture, the same as CreateSQL, so a date accepted here parses
                // to the same value there.
                if (!DateTime.TryParse(line[1],out tempDate))
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "年月日が正しくありません" + Environment.NewLine;
                }
                // Length limits fail only when the text is longer than the limit; a code of
                // exactly 10 characters passes.
                if (line[2].Length > 10)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "会計名コードが10桁以上です。" + Environment.NewLine;

                }
                if (line[3].Length > 44)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "摘要が44文字以上です。" + Environment.NewLine;

                }
                if (line[4].Length > 30)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "支払先が30文字以上です。" + Environment.NewLine;

                }
                // An empty amount passes. Otherwise it must parse as a long in the current
                // culture, so "-500" passes and "1,000" fails.
                if(line[5].Length > 0 )
                {
                    long temp;
                    if(!long.TryParse(line[5], out temp))
                    {
                        _objKekka.StrKekka = "失敗";
                        _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "予算額に数値以外の値が入っています。" + Environment.NewLine;
                    }
                }
                if (line[6].Length > 0)
                {
                    long temp;
                    if (!long.TryParse(line[6], out temp))
                    {
                        _objKekka.StrKekka = "失敗";
                        _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "収入額に数値以外の値が入っています。" + Environment.NewLine;
                    }
                }
                if (line[7].Length > 0)
                {
                    long temp;
                    if (!long.TryParse(line[7], out temp))
                    {
                        _objKekka.StrKekka = "失敗";
                        _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "支出額に数値以外の値が入っています。" + Environment.NewLine;
                    }
                }
                if (line[8].Length > 10)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "収支が10文字以上です。" + Environment.NewLine;

                }
                if (line[9].Length > 20)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "項が20文字以上です。" + Environment.NewLine;

                }
                if (line[10].Length > 20)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "目が20文字以上です。" + Environment.NewLine;

                }
                if (line[11].Length > 20)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += Environment.NewLine + "エラー対象データ:" + (lineCnt + 1) + "行目" + Environment.NewLine + "節が20文字以上です。" + Environment.NewLine;

                }
                lineCnt += 1;
            }
            // True only when LogMsg is null or empty after the scan, so a message already in the
            // log beforehand also blocks the conversion.
            if (string.IsNullOrEmpty(_objKekka.LogMsg))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

       
    }
}
