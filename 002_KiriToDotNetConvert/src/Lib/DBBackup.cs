/*
 * Copies the database file to a backup path and back again. Both methods ask the user before
 * overwriting, report errors in a message box, and return false instead of throwing when the user
 * declines or a copy fails.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace KiriToDotNetConvert.Lib
{
    public class DBBackup
    {
        private string _dbFileName;

        public DBBackup(string dbFileName)
        {
            _dbFileName = dbFileName;
        }

        public bool BackUp(string strFlnm)
        {
            bool returnValue = true;

            try
            {
                // An existing backup file is deleted only after the user agrees, and then
                // File.Copy writes the new one, which would fail if the file still existed.
                if (File.Exists(strFlnm))
                {
                    if (MessageBox.Show(strFlnm + "が既に存在します。上書きしますか?", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes)
                    {
                        File.Delete(strFlnm);
                    }
                    else
                    {
                        return returnValue = false;
                    }
                }
                File.Copy(_dbFileName, strFlnm);
            }
            catch (Exception ex)
            {
                MessageBox.Show("DBバックアップ中にエラーが発生しました。エラー詳細：\n" + ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return returnValue = false;
            }

            return returnValue;
        }

        public bool Restore(string strFlnm)
        {
            bool returnValue = true;

            // The confirmation appears only when a current database file exists; with none, the
            // restore proceeds without asking.
            if (File.Exists(_dbFileName))
            {
                // The copy below overwrites the current database, so a backup that can't be read
                // leaves it as it was.
                if (MessageBox.Show("現在のデータは全て消去されます。よろしいですか?", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) != DialogResult.Yes)
                {
                    returnValue = false;
                }
            }
            if (returnValue)
            {
                try
                {
                    // The true argument lets the copy replace the existing database file.
                    File.Copy(strFlnm, _dbFileName, true);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("リストア中にエラーが発生しました。エラー詳細：\n" + ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return returnValue = false;
                }
                MessageBox.Show("リストアは終了しました", "確認", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                MessageBox.Show("リストアを中断しました", "確認", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return returnValue;
        }
    }
}
