using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace KiriToDotNetConvert.Cls
{
    /// <summary>
    /// ﾛｸﾞｸﾗｽ
    /// </summary>
    public class ClsLog
    {
        /// <summary>
        /// ﾛｸﾞﾌｧｲﾙのﾌﾙﾊﾟｽ
        /// </summary>
        private static string _logFile = "";

        /// <summary>
        /// ﾄﾚｰｽｴﾗｰﾛｸﾞを出力し
        /// ﾛｸﾞﾌｧｲﾙのﾌﾙﾊﾟｽを返す
        /// </summary>
        public static string WriteTraceLog(string msg, System.Exception ex = null)
        {
            string logDir;
            string logTextForWindow;
            StreamWriter sw;
            DateTime dt = DateTime.Now;

            //ﾛｸﾞﾌｧｲﾙのﾌﾙﾊﾟｽ
            logDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory);
            // The file name carries only the day of the month, so the logs rotate over a month;
            // the messages of one day are added to that day's file.
            _logFile = logDir + @"\納入金コンバートエラーLog" + dt.ToString("dd") + ".txt";

            //1ヶ月前のﾛｸﾞ(明日の日付)を削除
            try
            {
                // The log for tomorrow's day number is a month old, so it is deleted now. On the
                // 31st that name is 01. A day number not in the next month, such as 30 or 31, is
                // never cleared this way.
                string lastMonthLogFile = logDir + @"\納入金コンバートエラーLog" + dt.AddDays(1).ToString("dd") + ".txt";
                if (File.Exists(lastMonthLogFile))
                {
                    FileInfo fo = new FileInfo(lastMonthLogFile);
                    if ((fo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                    {
                        // FileInfo.Delete fails on a read-only file, so the attribute is cleared
                        // first.
                        fo.IsReadOnly = false;
                    }
                    fo.Delete();
                }
            }
            catch (Exception e2)
            {
                MessageBox.Show("過去のログを削除中にエラーが発生しました。\n" + e2.Message
                   , "ログ書き込みエラー"
                   , MessageBoxButtons.OK
                   , MessageBoxIcon.Error);
                // If deleting the old log fails, the error is shown and nothing is written. The
                // caller gets an empty path.
                return "";
            }

            //ﾛｸﾞ用文字列を作成
            logTextForWindow = dt.ToString("yyyy/MM/dd HH:mm:ss") + "\t" + msg;
            if (ex != null)
            {
                logTextForWindow += Environment.NewLine + ex.ToString()
                                  + Environment.NewLine + ex.StackTrace;
            }

            //ﾛｸﾞﾌｧｲﾙに書く
            sw = null;
            try
            {
                // Append is true, so each call adds to the day's file and earlier messages stay.
                sw = new StreamWriter(_logFile, true, Encoding.GetEncoding("Shift-JIS"));
                sw.WriteLine(logTextForWindow);
            }
            catch (Exception e)
            {
                MessageBox.Show("ログ書き込み中にエラーが発生しました。\n" + e.Message
                   , "ログ書き込みエラー"
                   , MessageBoxButtons.OK
                   , MessageBoxIcon.Error);
            }
            finally
            {
                if (sw != null)
                {
                    sw.Close();
                }
            }

            return _logFile;
        }
    }
}
