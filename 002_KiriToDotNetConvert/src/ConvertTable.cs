namespace KiriToDotNetConvert
{
    /// <summary>
    /// 各スプレッドシートの一覧作成
    /// </summary>
	public class ConvertTable
	{
        /// <summary>
        /// SchoolPRO側のテーブル名称
        /// </summary>
		public string Name { get; set; }
        /// <summary>
        /// SchoolPRO側の列値称
        /// </summary>
		public string KiriName { get; set; }
        /// <summary>
        /// .NET側のテーブル名
        /// </summary>
		public string SQLiteName { get; set; }

        /// <summary>
        /// 拡張子
        /// </summary>
        public string Extension { get; set; } = ".csv";

        /// <summary>
        /// B列：件数
        /// </summary>
        public string Kensuu { get; set; } = "";
	}   
}
