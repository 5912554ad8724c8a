/*
 * Builds the grid of convertible data sets as a DataTable with seven columns and three rows. Each
 * row pairs a display name and source CSV with the table name that ConvertFactory switches on.
 */
using KiriToDotNetConvert;
using System;
using System.Data;

namespace KiriToDotNetConvert.Cls
{
    /// <summary>
    /// ﾃｰﾌﾞﾙ管理のｸﾗｽ
    /// </summary>
    public class ClsTable
    {
        public DataTable CreateList()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("選択",typeof(Boolean));
            dt.Columns.Add("対象データ",typeof(String));
            dt.Columns.Add("CSVデータ名",typeof(String));
            dt.Columns.Add("テーブル名", typeof(String));
            dt.Columns.Add("処理件数/全体件数", typeof(String));
            dt.Columns.Add("index",typeof(int));
            dt.Columns.Add("結果",typeof(String));
            int index = 0;
            // Each Rows.Add passes six values for seven columns, so 結果 starts as DBNull. The index
            // column becomes 0, 1 and 2 in row order.
            dt.Rows.Add(
                        true,
                       "会計マスタ",
                       "会計マスタ.csv",
                       "会計科目マスタ",
                       "",
                       index
                        );
            dt.Rows.Add(
                       true,
                       "収支/予算データ",
                       "会計管理.csv",
                       "会計管理",
                       "",
                       index+=1
                        );
            // 会計マスタ.csv is the source for both this row and the first row, each feeding a
            // different table.
            dt.Rows.Add(
                      true,
                      "同一通帳管理",
                      "会計マスタ.csv",
                      "同一通帳管理",
                      "",
                      index += 1
                       );
            return dt;
        }
    }
}
