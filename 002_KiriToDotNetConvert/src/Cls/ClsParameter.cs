using KiriToDotNetConvert;

namespace KiriToDotNetConvert.Cls
{
    /// <summary>
    /// Settings for one selected table, handed from the main form to the converter.
    /// </summary>
    public class ClsParameter
    {
        /// <summary>
        /// コンバート処理を行うか
        /// </summary>
        public bool DoConvert { get; set; }

        /// <summary>
        /// CSVファイルフルパス+ファイル名
        /// </summary>
        public string CsvPathAndFileName { get; set; }

        /// <summary>
        /// 親のﾌｫｰﾑ
        /// </summary>
        public FormMain ParentForm { get; set;}

        /// <summary>
        /// テーブル名
        /// </summary>
        public string TableName { set; get; }

        public int Index { set;get; }

        /// <summary>
        /// Used together with TableName. Only TableName picks the converter.
        /// </summary>
        public string TableNameAlias { set;get; }
    }
}
