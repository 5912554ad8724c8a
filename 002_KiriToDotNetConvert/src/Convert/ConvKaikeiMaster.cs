/*
 * Converter for the accounting master table, mapping each CSV data row to one INSERT. Before
 * anything is deleted, ReadDataChk checks field lengths on each row and looks for duplicate
 * account codes across all rows. CreateSQL then splits the account code into a two-character
 * prefix and the rest, and fills the remaining columns with constants and the current fiscal year.
 */
using System.Text;
using KiriToDotNetConvert.Cls;

using System.Collections.Generic;
using System.Linq;

namespace KiriToDotNetConvert.Convert
{
    public class ConvKaikeiMaster : AbstractConvert
    {
        public ConvKaikeiMaster(ClsParameter param) : base(param)
        {
        }

        protected override void CreateColumn()
        {

            // Labels for CSV columns 0 to 5, in file order.
            columns = new string[] { "会計名コード", "会計名", "項", "目", "節", "収支" };
        }

        protected override string CreateSQL(string[] line, int index = 0)
        {
            StringBuilder SQL = new StringBuilder();
            SQL.AppendLine("Insert into " + _param.TableName + " ( ");

            SQL.AppendLine(" 開始月");
            SQL.AppendLine(" ,会計名コード ");
            SQL.AppendLine(" ,会計名 ");
            SQL.AppendLine(" ,項 ");
            SQL.AppendLine(" ,目 ");
            SQL.AppendLine(" ,節 ");
            SQL.AppendLine(" ,収支 ");
            SQL.AppendLine(" ,同一通帳管理 ");
            SQL.AppendLine(" ,備考 ");
            SQL.AppendLine(" ,項1 ");
            SQL.AppendLine(" ,年度 ");
            SQL.AppendLine(" ,KCD ");
            SQL.AppendLine(" ,CODE ");

            SQL.AppendLine("    )Values( ");

            // 開始月 is always 0, and 同一通帳管理 and 備考 get escaped empty strings.
            SQL.AppendLine("0");
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[0]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[1]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[2]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[3]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[4]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(line[5]));
            SQL.AppendLine("," + ClsCommon.SqlEscape(""));
            SQL.AppendLine("," + ClsCommon.SqlEscape(""));
            string kcd = string.Empty;
            string code = string.Empty;

            // Example: code "011234" gives kcd "01" and code "1234"; a code under 2 characters
            // leaves both empty, though ReadDataChk rejects those first.
            if (line[0].Length >= 2)
            {
                kcd = line[0].Substring(0, 2);
                code = line[0].Substring(2);
            }

            // The prefix is written twice, to 項1 and to KCD.
            SQL.AppendLine("," + ClsCommon.SqlEscape(kcd));//項1
            int seireki = ClsCommon.GetTodaySeirekiNendo(true);
            SQL.AppendLine("," + seireki);//年度
            SQL.AppendLine("," + ClsCommon.SqlEscape(kcd));//kcd
            SQL.AppendLine("," + ClsCommon.SqlEscape(code));//code
            SQL.AppendLine(")");
            return SQL.ToString();
        }

        //会計コードの文字列の長さはちゃんとあっているかどうか
        //基幹においてやっていた、部別登録関連の処理はここには書かない
        protected override bool ReadDataChk()
        {
            // Account codes from every non-empty data row, checked for duplicates after the loop.
            List<string> kaikeiCD = new List<string>();
            int index = 0;

            foreach (string[] line in _dataList)
            {
                if (index == 0)
                {
                    index++;
                    continue;
                }
                // Only an entirely empty row is caught here; the checks below read fields 0 to 5,
                // so other rows need at least six fields.
                if (line.Length == 0)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "データがありません" + System.Environment.NewLine;
                    index++;
                    continue;
                }
                kaikeiCD.Add(line[0]);
                // Each failed check adds its own message, so one row can log several errors, and
                // all rows are still checked.
                if (line[0].Length < 2)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "会計名コードの桁が2桁以下です。" + System.Environment.NewLine;
                }
                if (line[0].Length > 10)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "会計名コードの桁が10桁以上です。" + System.Environment.NewLine;
                }
                if (line[1].Length > 20)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "会計名20文字以上です。" + System.Environment.NewLine;
                }

                if (line[2].Length > 20)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "項が20文字以上です。" + System.Environment.NewLine;

                }
                if (line[3].Length > 20)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "目が20文字以上です。" + System.Environment.NewLine;
                }
                if (line[4].Length > 8)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "節が8文字以上です。" + System.Environment.NewLine;
                }
                if (line[5].Length > 10)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "収支が8文字以上です。" + System.Environment.NewLine;
                }
                // The part after the two-character prefix may be at most 4 characters, so codes
                // longer than 6 characters fail here even though the 10-character check allows
                // them; e.g. "0112345" leaves "12345".
                if (line[0].Length > 2 && line[0].Substring(2).Length > 4)
                {
                    _objKekka.StrKekka = "失敗";
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + (index + 1) + "行目" + System.Environment.NewLine + "CODEが4文字以上です。" + System.Environment.NewLine;
                }
                index++;
            }
            // Each value ClsCommon.FindDuplication returns is logged without a row number, since a
            // duplicate spans several rows.
            List<string> duplications = ClsCommon.FindDuplication(kaikeiCD);
            if (duplications.Count() > 0)
            {
                _objKekka.StrKekka = "失敗";
                foreach (string data in duplications)
                {
                    _objKekka.LogMsg += System.Environment.NewLine + "エラー対象データ:" + System.Environment.NewLine + "会計コードの[" + data + "」が重複しています。" + System.Environment.NewLine;
                }
            }

            // The result depends only on whether LogMsg is empty.
            if (string.IsNullOrEmpty(_objKekka.LogMsg))
            {
                return true;
            }
            return false;
        }

    }
}
