/*
 * StaticDB holds the database path the converters pass to ClsAccessDB.Open.
 */
namespace KiriToDotNetConvert.Ini
{
    public static class ClsStaticDB
    {
        /// <summary>
        /// 静的変数
        /// </summary>
        public static string StaticDB { get; set; }
        public static string AppPath { get; set; }
    }
}
