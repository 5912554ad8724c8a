namespace KiriToDotNetConvert.Ini
{
    public class ClsIniSettings
    {

        /// <summary>
        /// DBパスの取得
        /// </summary>
        public string xmlDBPath
        { get; set; }

        /// <summary>
        /// パスの取得
        /// </summary>
        /// <returns></returns>
        public string GetDataSource()
        {
            return xmlDBPath;
        }
    }
}
