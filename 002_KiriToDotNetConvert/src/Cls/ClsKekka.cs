/*
 * Carries the result of one conversion: the counts start at 0, StrKekka starts as 成功, Total and
 * LogMsg start empty, and Index keeps its default of 0.
 */
using System;

namespace KiriToDotNetConvert.Cls
{
    public class ClsKekka
    {
        public int TaisyoCnt { set; get; }
        public int KekkaCnt { set; get; }
        public string StrKekka { set; get; }
        public int ThroughCnt { set; get; }
        public int Index { set; get; }
        public string Total { set; get; }
        public string LogMsg { set; get; }

        public ClsKekka()
        {
            this.TaisyoCnt = 0;
            this.KekkaCnt = 0;
            this.StrKekka = "成功";
            this.Total = "";
            this.LogMsg = "";
            this.ThroughCnt = 0;
        }
    }
}
