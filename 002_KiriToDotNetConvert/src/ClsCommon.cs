/*
 * Static helpers for converting between Western (seireki) and Japanese-era (wareki) dates, working
 * out April-start fiscal years (nendo), mapping eras to and from single-letter abbreviations,
 * cleaning numeric text and building SQL literals. Every era-aware conversion goes through
 * GetCultureInfo, which returns a new ja-JP culture whose calendar is JapaneseCalendar, so the
 * "gg" and "yy" formats yield the era name and the era year. GengoList is filled only by
 * CreateGengoList and stays null until that call. Helpers differ on bad input: some throw, while
 * others return "", -1 or 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Data;

namespace KiriToDotNetConvert
{
    /// <summary>
    /// クラス名　：　共通処理属性クラス
    /// クラス概要：　共通処理作成する
    /// 作　成　日：　9/5/20
    /// 更　新　日： 11/7/20
    /// </summary>
	public class ClsCommon
	{
        /// <summary>
        /// Era names for selection lists: "西暦" first, then the calendar's eras except 明治, 大正 and
        /// 昭和. It is null until CreateGengoList runs, and each call replaces it with a new list.
        /// </summary>
        public static List<string> GengoList;

        /// <summary>
        /// 西暦変換クラス
        /// </summary>
        /// <param name="target">和暦日付(令和元年4月10日)</param>
        /// <returns>西暦DateTime形式</returns>
        public static DateTime WarekiToSeireki(string target)
        {
            DateTime date;
            // The Japanese calendar in the culture makes gg read the era name and yy the era year;
            // text that does not match the pattern throws FormatException.
            date = DateTime.ParseExact(target, "ggyy年M月d日", GetCultureInfo());

            return date;
        }
        public static string WarekiYearToSeirekiYear(string strY)
        {
            // Unparseable text becomes 0, which counts as one digit and so comes back as "1988".
            int intY = StrToInt(strY);
            // Any value under four digits is taken as an era year and offset by 1988: "20" gives
            // 2008 and "4" gives 1992, while "2008" is kept as it is.
            if (GetKeta(intY) < 4)
            {
                intY = intY + 1988;
            }
            return intY.ToString("0000");
        }
        //wareki 20 → 2008へ変換
        public static int IntWarekiYearToSeirekiYear(int intY)
        {
            // Same rule as WarekiYearToSeirekiYear without the string step: 31 becomes 2019, and
            // 2019 stays 2019.
            int intD = intY;
            if (GetKeta(intD) < 4)
            {
                intD = intD + 1988;
            }
            return intD;
        }

        /// <summary>
        /// 和暦変換クラス
        /// </summary>        
        /// <param name="target">西暦日付(令和元年1月1日)</param>
        /// <returns>和暦string形式</returns>
        public static string SeirekiToWareki(string target)
        {
            DateTime date = DateTime.Parse(target);
            // DateTime.Parse reads the input with the current culture and throws on text it cannot
            // parse; the output zero-pads era year, month and day, so era year 2, month 1, day 5
            // is written as 02年01月05日 after the era name.
            return date.ToString("ggyy年MM月dd日", GetCultureInfo());
        }

        /// <summary>
        /// 和暦変換クラス（エクセル用）
        /// </summary>        
        /// <param name="target">西暦日付(2020/1/2)</param>
        /// <returns>和暦string形式(yy/MM/dd)</returns>
        public static string SeirekiToWarekiSlash(string target)
        {
            DateTime date;
            // A date that does not parse gives an empty string.
            if (!DateTime.TryParse(target, out date)) return "";

            // Under the Japanese calendar, yy is the two-digit era year, not the Western year, and
            // no era name is written, so dates from different eras can give the same text.
            return date.ToString("yy/MM/dd", GetCultureInfo());
        }

        /// <summary>
        /// 和暦変換クラス（エクセル用）
        /// </summary>        
        /// <param name="target">西暦日付(2020/1/2)</param>
        /// <returns>和暦string形式(y/M/d)</returns>
        public static string SeirekiToWarekiSlash2(string target)
        {
            DateTime date;
            if (!DateTime.TryParse(target, out date)) return "";

            // Same as SeirekiToWarekiSlash but without zero padding: era year 2, month 1, day 5
            // gives 2/1/5.
            return date.ToString("y/M/d", GetCultureInfo());
        }

        /// <summary>
        /// 西暦から年度取得クラス
        /// </summary>
        /// <param name="isKonNendo">true:今年度、false:前年度</param>
        /// <returns>年度（年度未満切捨て）</returns>
        public static int GetTodaySeirekiNendo(bool isKonNendo = true)
        {
            DateTime today = DateTime.Today;
            int year = int.Parse(today.ToString("yyyy"));
            int month = int.Parse(today.ToString("MM"));

            // Fiscal years start in April: months 4 to 12 belong to the current calendar year and
            // months 1 to 3 to the year before. In month 2 of year Y this returns Y-1, or Y-2 when
            // the previous fiscal year is asked for.
            if (isKonNendo)
            {
                //今年度
                if (4 <= month && month <= 12)
                {
                    return year;
                }
                else
                {
                    return year - 1;
                }
            }
            else
            {
                //前年度
                if (4 <= month && month <= 12)
                {
                    return year - 1;
                }
                else
                {
                    return year - 2;
                }
            }
        }

        /// <summary>
        /// 西暦から年度取得クラス
        /// </summary>
        /// <param name="target">任意の日付</param>
        /// <returns>target加工後年度（年度未満切捨て）</returns>
        public static int GetSeirekiNendo(string target)
        {
            DateTime date;
            // A null provider means the current culture. Month and day may have one or two digits,
            // and surrounding spaces are allowed; any other text, such as an era-style date,
            // leaves year at -1.
            bool isDateTime = DateTime.TryParseExact(target, "yyyy/M/d", null, DateTimeStyles.AllowLeadingWhite | DateTimeStyles.AllowTrailingWhite, out date);

            int year = -1;
            string[] splitData;
            if (isDateTime)
            {
                //年度変数初期化
                splitData = target.Split('/');
                int month = int.Parse(splitData[1]);
                //今年度
                if (4 <= month && month <= 12)
                {
                    // For example, month 3 of 2021 gives 2020, and month 4 gives 2021.
                    year = int.Parse(splitData[0]);
                }
                else
                {
                    year = int.Parse(splitData[0]) - 1;
                }
            }

            return year;
        }

        /// <summary>
        /// 和暦から年度取得クラス
        /// </summary>
        /// <param name="target">任意の日付</param>
        /// <returns>target加工後年度（年度未満切捨て）</returns>
        public static int GetWarekiNendo(string target)
        {
            // DateTime.Parse throws on unparseable text. Year and month come from
            // JapaneseCalendar, so the result is an era year; months 1 to 3 give one less, which
            // is 0 when those months fall in an era's first year.
            DateTime date = DateTime.Parse(target);
            JapaneseCalendar wareki = new JapaneseCalendar();

            int year = wareki.GetYear(date);
            int month = wareki.GetMonth(date);
            //今年度
            if (4 <= month && month <= 12)
            {
                return year;
            }
            else
            {
                return year - 1;
            }
        }



        public static string abc123ToHankaku(string s)
        {
            // Matches runs of full-width digits, Latin letters, colon, hyphen-minus and
            // ideographic space; characters outside these, such as kana, are left untouched.
            var regex = new Regex("[０-９Ａ-Ｚａ-ｚ：－　]+");

            return regex.Replace(s, myReplacer);
        }
        private static string myReplacer(Match m)
        {
            // Narrow converts each matched full-width character to its half-width form, so ＡＢ１２
            // becomes AB12.
            return Strings.StrConv(m.Value, VbStrConv.Narrow);
        }


        #region "元号情報取得メソッド"

        /// <summary>
        /// 元号名称リストを作成する
        /// </summary>
        /// <remarks></remarks>
        public static void CreateGengoList()
        {

            //元号リスト初期化
            GengoList = new List<string>();

            // 西暦 is placed ahead of every era name.
            GengoList.Add("西暦");

            DateTimeFormatInfo Wareki = GetCultureInfo().DateTimeFormat;

            // Calendar.Eras lists the era numbers known to JapaneseCalendar, and GetEraName turns
            // each one into its full name.
            foreach (int N in Wareki.Calendar.Eras)
            {
                string EraName;
                EraName = Wareki.GetEraName(N);

                if (EraName != "明治" && EraName != "大正" && EraName != "昭和")
                {
                    GengoList.Add(EraName);
                }
            }

        }

        /// <summary>
        /// 本日の元号を取得する
        /// </summary>
        /// <returns>元号(文字列型)</returns>
        public static string GetTodayGengo()
        {
            // gg writes today's era name under the Japanese calendar.
            return DateTime.Today.ToString("gg", GetCultureInfo());
        }

        /// <summary>
        /// 本日の年を和暦で取得する
        /// </summary>
        /// <returns>現在の年(整数型)</returns>
        public static int GetTodayWarekiYear()
        {

            // yy gives today's era year as two digits, which int.Parse turns back into a number,
            // so 05 becomes 5.
            return int.Parse(DateTime.Today.ToString("yy", GetCultureInfo()));
        }


        /// <summary>
        /// 宣言された日付から元号アルファベット略称を取得する
        /// </summary>
        /// <params name="date">宣言された日付(文字列型)</params>
        /// <returns>元号アルファベット略称(文字列型)</returns>
        public static string GetTodayGengoShortName(string date = "")
        {
            DateTime CDate;
            if (date == "")
            {
                CDate = DateTime.Today;
            }
            else
            {
                // The empty default selects today. Any other text must be a four-digit year with
                // two-digit month and day, or ParseExact throws FormatException.
                CDate = DateTime.ParseExact(date, "yyyy/MM/dd", null);
            }

            JapaneseCalendar Wareki = new JapaneseCalendar();
            int ERA = Wareki.GetEra(CDate);

            DateTimeFormatInfo FormatInfo = GetCultureInfo().DateTimeFormat;
            // Each letter is tried as an era name; GetEra returns the matching era number, or -1
            // for a letter that names no era.
            const string StrAlphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            string GengoShortName = "";
            for (int i = 0; i < StrAlphabet.Length; i++)
            {
                // The first letter whose era equals the target era wins; if no letter matches, the
                // result is an empty string.
                if (FormatInfo.GetEra(StrAlphabet[i].ToString()) == ERA)
                {
                    GengoShortName = StrAlphabet[i].ToString();
                    break;
                }
            }
            return GengoShortName;
        }

        /// <summary>
        /// 元号アルファベット略称を元号正式名称に変換する
        /// </summary>
        /// <params name="shortName">元号アルファベット略称</params>
        /// <returns>元号(文字列型)</returns>
        public static string GetShortNameToGengo(string shortName)
        {
            string gengoName = "";

            try
            {

                DateTimeFormatInfo f = GetCultureInfo().DateTimeFormat;
                // An unknown abbreviation gives -1 from GetEra, and GetEraName then throws. The
                // catch shows an error dialog, and "" is returned.
                int ERA = f.GetEra(shortName);
                gengoName = f.GetEraName(ERA);
            }
            catch (Exception ex)
            {
                MessageBox.Show("元号アルファベット略称から元号正式名称変換でエラーが発生しました。" + "\n" + ex.Message, "変換エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return gengoName;
        }

        /// <summary>
        /// 年号を和暦で表示するために必要なカルチャ情報
        /// </summary>
        /// <returns>和暦に変換するカルチャ情報</returns>
        public static CultureInfo GetCultureInfo()
        {
            //カルチャクラスのインスタンス生成
            CultureInfo ci = new CultureInfo("ja-JP", true);

            //和暦カレンダークラスのインスタンス生成
            JapaneseCalendar jpCal = new JapaneseCalendar();

            //日本の暦
            ci.DateTimeFormat.Calendar = jpCal;

            // A new instance is built on every call, so replacing its Calendar never changes a
            // culture another caller already holds.
            return ci;
        }

        /// <summary>
        /// 本日の元号の一つ前の元号をアルファベット略称で取得する
        /// </summary>
        /// <returns>前の元号のアルファベット略称</returns>
        public static string GetFormerGengoShortName()
        {
            JapaneseCalendar Wareki = new JapaneseCalendar();
            int ERA = Wareki.GetEra(DateTime.Today);
            // JapaneseCalendar numbers eras upward in time, so subtracting 1 gives the era before
            // today's; the letter search then works as in GetTodayGengoShortName.
            ERA = ERA - 1;
            DateTimeFormatInfo FormatInfo = GetCultureInfo().DateTimeFormat;
            const string StrAlphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            string GengoShortName = "";
            for (int i = 0; i < StrAlphabet.Length; i++)
            {
                if (FormatInfo.GetEra(StrAlphabet[i].ToString()) == ERA)
                {
                    GengoShortName = StrAlphabet[i].ToString();
                    break;
                }

            }

            return GengoShortName;
        }
        public static int GetTodayEra()
        {
            JapaneseCalendar Wareki = new JapaneseCalendar();
            // The number follows JapaneseCalendar's numbering, in which later eras have higher
            // numbers.
            int ERA = Wareki.GetEra(DateTime.Today);
            return ERA;
        }



        #endregion

        /// <summary>
        /// Int型の文字列を3桁で,記号挿入しstringにし返却する
        /// </summary>
        /// <param name="val">Int型の数字が格納された文字列</param>
        /// <returns>3桁区切りの数字文字列</returns>
        public static string MoneyFormat<Type>(Type val)
        {
            // #,0 inserts the current culture's group separator every three digits and shows 0 for
            // zero, so 1234567 becomes 1,234,567. Grouping applies only to numeric values; a
            // string argument comes back unchanged.
            string retVal = string.Format("{0:#,0}", val);
            return retVal;
        }

        /// <summary>
        /// 文字列の半角数字のみ取得
        /// </summary>
        /// <param name="val">数字,アルファベットが混在した文字列</param>
        /// <returns>半角数字文字列</returns>
        public static string GetNumberOnly(string val)
        {
            // Removes every character other than ASCII 0 to 9, so full-width digits and signs are
            // dropped as well: "No.12-3" gives "123".
            Regex r = new Regex("[^0-9]");
            string retVal = r.Replace(val, "");
            return retVal;
        }

        /// <summary>
        /// 数字が含まれた文字列からint型に変換
        /// </summary>
        /// <param name="val">数字,アルファベットが混在した文字列</param>
        /// <returns>整数型</returns>
        public static int ConvStrToInt(string val)
        {
            int convNum;
            // The TryParse result is not checked, so empty text or a digit run too large for int
            // gives 0. The minus sign is already stripped, so the value is never negative.
            int.TryParse(GetNumberOnly(val), out convNum);
            return convNum;
        }

        /// <summary>
        /// 数値として解釈できるかを調査
        /// </summary>
        /// <param name="stTarget">調査文字列</param>
        /// <returns>true:数字</returns>
        public static bool IsNumeric(string stTarget)
        {
            double result;
            // NumberStyles.Any with a null provider accepts the current culture's currency symbol,
            // group separators, parentheses and exponent, so "1,000" or "(5)" count as numeric.
            return double.TryParse(stTarget, System.Globalization.NumberStyles.Any, null, out result);
        }

        /// <summary>
        /// データフィールドからnullの場合はnull非許容型のnullに変換して返す
        /// </summary>
        /// <typeparam name="Type">返却するデータの型</typeparam>
        /// <param name="dr">DataRow</param>
        /// <param name="columnName">項目名</param>
        /// <returns>空値の場合はnull</returns>
        public static Type ConvertDataRow<Type>(DataRow dr, string columnName)
        {
            //nullの場合はnull非許容型[default()により]として扱う
            Type val = !dr.IsNull(columnName) ? dr.Field<Type>(columnName) : default(Type);
            // DBNull gives default(Type), which is 0 for int and null for reference or nullable
            // types; Field<Type> throws if the stored value cannot be cast to Type.
            return (object)val == null ? default(Type) : val;
        }

        /// <summary>
        /// 渡された数の桁数を返す(10で2桁、100であれば3桁・・・)
        /// </summary>
        /// <param name="num">調べたい数字</param>
        /// <returns>渡された数val：3076253であれば7</returns>
        public static int GetKeta(int num)
        {
            // Log10 gives the power of ten, so 999 gives 3 and 1000 gives 4. Zero is handled
            // separately because Log10(0) is negative infinity.
            return num == 0 ? 1 : (int)Math.Log10(num) + 1;
        }

        /// <summary>
        /// 文字列からint型に変換
        /// </summary>
        /// <param name="val">数字文字列</param>
        /// <returns>整数型</returns>
        public static int StrToInt(string val)
        {
            int convNum;
            // Any text int.TryParse rejects, including null, empty text or digits beyond int
            // range, yields 0.
            int.TryParse(val, out convNum);
            return convNum;
        }

        /// <summary>
        /// DataRowのNULL判別
        /// </summary>
        /// <param name="dr">DataRow</param>
        /// <param name="columnName">項目名</param>
        /// <returns>true:Null</returns>
        public static bool DBNullChk(DataRow dr, string columnName)
        {
            return dr.IsNull(columnName);
        }


        /// <summary>
        /// SQLでnullを入れたい場合はこちらを使用
        /// </summary>
        /// <param name="val">SQLに組み込む整数値</param>
        /// <returns>valが空であれば"null"を返却</returns>
        public static string NullOrInt(string val)
        {
            // Only the empty string becomes the SQL keyword null; any other value, including null,
            // is returned as given and without quotes.
            if (val == "")
            {
                return "null";
            }
            else
            {
                return val;
            }
        }

        /// <summary>
        /// SQLでnullを入れたい場合はこちらを使用
        /// </summary>
        /// <param name="val">SQLに組み込む文字列</param>
        /// <returns>valが空であれば"null"を返却、(' ')付与する</returns>
        public static string NullOrString(string val)
        {
            if (val == "")
            {
                return "null";
            }
            else
            {
                // Single quotes are doubled and the result is wrapped in quotes, so it's becomes
                // 'it''s'. A null val passes the empty check and becomes ''.
                return "'" + (val ?? "").Replace("'", "''") + "'";
            }
        }


        /// <summary>
        /// 対象和暦年から元号アルファベット略称を取得
        /// </summary>
        /// <param name="taisyoWarekiYear">対象和暦年度</param>
        /// <returns>本日の和暦年より大きければ前の元号、それ以外は本日の元号の略称</returns>
        public static string GetTaisyoGengoShortName(int taisyoWarekiYear)
        {
            // Only era years are compared: a target larger than today's era year is taken from the
            // previous era. With today's era year at 5, a target of 30 maps to the former era's
            // letter and 3 maps to the current one.
            if (taisyoWarekiYear > ClsCommon.GetTodayWarekiYear())
            {
                return ClsCommon.GetFormerGengoShortName();
            }
            else
            {
                return ClsCommon.GetTodayGengoShortName();
            }
        }

        /// <summary>
        /// 日付文字列(yyyy年M月d日)をyyyy-MM-ddで返却
        /// </summary>
        /// <param name="val">日付(2019年5月2日)</param>
        /// <returns>変換できなかったら空、変換できたらyyyy-MM-dd形式</returns>
        public static string GetYmd(string val)
        {
            DateTime time;
            // A null provider means the current culture. Month and day may have one or two digits
            // and surrounding spaces are allowed; the output pads them to two digits, so 5月2日
            // becomes -05-02.
            bool retB = DateTime.TryParseExact(val, "yyyy年M月d日", null, DateTimeStyles.AllowLeadingWhite | DateTimeStyles.AllowTrailingWhite, out time);
            if (retB)
            {
                return time.ToString("yyyy-MM-dd");
            }
            else
            {
                return "";
            }

        }


        /// <summary>
        /// List<string>の重複項目を取得
        /// </summary>
        /// <param name="list">対象リスト</param>
        /// <returns>重複語の一覧</returns>
        public static List<string> FindDuplication(List<string> list)
        {
            //リストの要素を確認しつつ、リストの要素が2以上を返す
            var result = list.GroupBy(name => name)
                              .Where(name => name.Count() > 1)
                              .Select(group => group.Key).ToList();
            // GroupBy keeps the order of first appearance, so each repeated value appears once, at
            // the place it first occurs; a list without repeats gives an empty list.
            return result;
        }

        /// <summary>
        /// 令和の場合TRUE、令和以外の場合FALSE
        /// </summary>
        /// <param name="date">日付</param>
        /// <returns>令和の範囲で返却</returns>
        public static bool IsReiwa(DateTime date)
        {
            bool ret = false;
            DateTime reiwaStarted = new DateTime(2019, 5, 1);
            // The start value is at midnight, so any time on the first day counts as true; every
            // earlier value returns false.
            if (date >= reiwaStarted)
            {
                return ret = true;
            }
            return ret;
        }

        /// <summary>
        /// "令和"または"元号"を返却
        /// </summary>
        /// <param name="dt">日付</param>
        /// <returns>令和の範囲の場合では"令和文字列"返却</returns>
        public static string GetGengo(DateTime dt)
        {
            // Dates from that start return the literal name without consulting the calendar;
            // earlier dates take the era name from GetCultureInfo through gg.
            if (IsReiwa(dt))
            {
                return "令和";
            }
            return dt.ToString("gg", GetCultureInfo());
        }

        /// <summary>
        /// 'を2つ連結にして返却
        /// </summary>
        /// <param name="val">文字列</param>
        /// <returns>文字列の前後を'で括って返却</returns>
        public static String SqlEscape(String val)
        {
            // Doubles each single quote and wraps the text in quotes; unlike NullOrString, empty
            // text gives '' rather than null.
            return "'" + val.Replace("'", "''") + "'";
        }
    }
}
