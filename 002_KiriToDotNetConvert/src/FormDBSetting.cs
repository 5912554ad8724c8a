/*
 * Lets the user choose a database file path, shows it in a text box and saves it under the key
 * xmlDBPath in K.config in the application folder, through ClsIni. On load, an existing config
 * fills the box; without that file the box stays empty and objIni stays null until the first save.
 * The text box's Modified flag tracks unsaved changes: browsing sets it, a successful save clears
 * it, and closing while it is set asks for confirmation.
 */
using System;
using System.Windows.Forms;
using KiriToDotNetConvert.Ini;
using System.IO;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace KiriToDotNetConvert
{
    public partial class FormDBSetting : Form
    {
        /// <summary>
        /// Null until Load finds the config file or the first save creates it.
        /// </summary>
        ClsIni objIni;
        ClsIniSettings appSettings;
        private string _ConfigPath;

        public FormDBSetting()
        {
            InitializeComponent();
        }

        private void FormDBSetting_Load(object sender, EventArgs e)
        {
            // _ConfigPath is set before the early return, so CmdSave_Click can still build a
            // ClsIni when no config file exists yet.
            _ConfigPath = Path.Combine(ClsStaticDB.AppPath, "K.config");

            if (!File.Exists(_ConfigPath)) return;
            objIni = new ClsIni(_ConfigPath);
            appSettings = objIni.IniLoad();
            tbDBPath.Text = appSettings.xmlDBPath;

            //テキストボックスが読み込み直後からModified属性がtrueになるかもしれないので、明示的にfalseにしとく
            tbDBPath.Modified = false;
        }

        private void CmdRefDB_Click(object sender, EventArgs e)
        {
            // An empty string means the dialog was cancelled, and the box keeps its old text.
            string strFilename = OpenFileDialog();
            if (strFilename != "")
            {
                tbDBPath.Text = strFilename;
                // Text set from code leaves Modified false; the chosen path is unsaved until 保存.
                tbDBPath.Modified = true;
            }

        }

        private void CmdSave_Click(object sender, EventArgs e)
        {
            // Blank input stops the save here, after Validation has shown its message.
            if (!Validation()) return;

            Dictionary<string, string> dic = new Dictionary<string, string>();
            dic.Add("xmlDBPath", tbDBPath.Text.Trim());

            if (objIni == null) objIni = new ClsIni(_ConfigPath);
            // Modified is cleared only when IniSave reports success, so a failed save still brings
            // up the prompt on close.
            if (objIni.IniSave(dic))
            {
                tbDBPath.Modified = false;
            }

        }

        private void CmdEnd_Click(object sender, EventArgs e)
        {
            //保存されていなければ、警告を出す
            if (!tbDBPath.Modified)
            {
                // Close ends the dialog without raising the unsaved-changes prompt; under Mono, Dispose
                // would leave the main window disabled.
                Close();
            }
            else
            {
                // With Button2 as the default, pressing Enter answers No and the form stays open.
                DialogResult result = MessageBox.Show("設定が保存されていません。終了してもよろしいですか？",
                                                                 "入力エラー",
                                                                 MessageBoxButtons.YesNo,
                                                                 MessageBoxIcon.Question,
                                                                 MessageBoxDefaultButton.Button2);
                if (result == DialogResult.Yes)
                {
                    this.Close();
                }
                return;
            }

        }

        private string OpenFileDialog()
        {

            ofd.FileName = "Kaikei.mdb";
            string path = Path.Combine(ClsStaticDB.AppPath, "dataSP2015");
            ofd.InitialDirectory = path;
            ofd.Filter = "データベースファイル(*.mdb;)|*.mdb;";
            ofd.Title = "ファイルを選択してください";
            // RestoreDirectory puts the working directory back after the dialog closes; the Check
            // flags reject names of files or folders that do not exist.
            ofd.RestoreDirectory = true;
            ofd.CheckFileExists = true;
            ofd.CheckPathExists = true;
            if (ofd.ShowDialog() == DialogResult.OK)
            {
                return ofd.FileName;
            }
            return "";

        }

        private string NetworkPathConvert(string strVal)
        {
            // Any run of leading backslashes is replaced by exactly four, so a path starting with
            // one or two backslashes comes back starting with four; other paths are returned
            // unchanged.
            if (Regex.IsMatch(strVal, @"^\\+"))
            {
                string tmpStr = Regex.Replace(strVal, @"^\\+", "");
                return "\\\\" + "\\\\" + tmpStr;
            }
            return strVal;
        }

        private bool Validation()
        {
            bool ret = true;
            if (tbDBPath.Text.Trim() == "")
            {
                MessageBox.Show("データベースパスが設定されていません。",
                           "入力エラー",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Error);
                ret = false;
                return ret;
            }
            return ret;
        }
    }
}
