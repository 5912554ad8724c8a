/*
 * Static fields for today's wareki year and era, zero until something assigns them.
 */
using System.Windows.Forms;

namespace KiriToDotNetConvert
{
    /// <summary>
    /// グローバル的な変数クラス
    /// </summary>
    public class ClsGlobalVer
    {
        public static int TodayWarekiYear;
        public static int TodayEra;
    }
}
