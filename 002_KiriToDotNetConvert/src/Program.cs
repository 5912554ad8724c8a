/*
 * Runs FormMain as the main window on an STA thread after setting the thread's culture and UI
 * culture to Japanese and enabling visual styles.
 */
using System;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;

namespace KiriToDotNetConvert
{
    static class Program
    {
        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>
        [STAThread]
        static void Main()
        {
            // false ignores user overrides, so formatting uses the standard ja-JP settings.
            CultureInfo currentCulture = new CultureInfo("ja-JP", false);
            Thread.CurrentThread.CurrentCulture = currentCulture;
            Thread.CurrentThread.CurrentUICulture = currentCulture;
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new FormMain());
        }
    }
}
