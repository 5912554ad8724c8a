/*
 * Backs up the database and then converts each selected CSV file in a chosen folder, one selected
 * grid row at a time, showing each row's count and result back in the grid. The DataTable `dt` is
 * the grid's data source and is shared by all handlers; row selection, clearing and result writing
 * all edit it directly. Load order matters: `CreateList` must build the columns before `DG_Style`
 * indexes them by position, and `DBSettingChk` sets `ClsStaticDB.StaticDB`, which `CmdExe_Click`
 * then hands to `DBBackup`. `_configErr` gates the execute button, so conversion can only start
 * after a settings check has passed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using KiriToDotNetConvert.Cls;
using KiriToDotNetConvert.Ini;
using KiriToDotNetConvert.Lib;

namespace KiriToDotNetConvert
{
	public partial class FormMain : Form
	{
		/// <summary>
		/// Loaded from K.config through ClsIni; only its xmlDBPath is used, copied into
		/// ClsStaticDB.StaticDB and shown in the window title.
		/// </summary>
		private ClsIniSettings _appSettings;
		private List<ConvertTable> _ConvertTables = new List<ConvertTable>();
		private string _strFlnm;
		private string _backupFolder;
		private string _backupFileName;

		/// <summary>
		/// Result rows are written back by position, so kekka.Index must equal the row's position
		/// in this table.
		/// </summary>
		private DataTable dt = new DataTable();

		/// <summary>
		/// Folder searched for the CSV files; CmdRef_Click keeps it equal to lblPathFolder's text.
		/// </summary>
		private string _pathFolder = "";
		ClsIni objIni;
		/// <summary>
		/// True when the settings file, the database path or the database file is missing;
		/// buttonControl then disables CmdExe.
		/// </summary>
		private bool _configErr;

		private string _defaultTitle = "School PRO学校会計取込処理";


		#region コンストラクタ フォームロード

		public FormMain()
		{
			InitializeComponent();

			// Set in the constructor, before Load runs, because DBSettingChk and CmdExe_Click both
			// build paths from AppPath.
			ClsStaticDB.AppPath = Application.StartupPath;
		}

		private void FormMain_Load(object sender, EventArgs e)
		{
			// Default folder on the desktop; whether it exists is checked only when the user runs
			// the conversion.
			_pathFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "DORDEREX");
			lblPathFolder.Text = _pathFolder;
			CreateList();
			DG_Style();
			// データベース設定チェック
			DBSettingChk();

			// バージョン取得
			getVersion();
		}

		#endregion

		#region 全選択 全解除
		private void chkboxSelect_CheckedChanged(object sender, EventArgs e)
		{
			if (chkboxSelect.Checked)
			{
				AllON();
			}
			else
			{
				AllOff();
			}
		}
		#endregion

		#region コンストラクトテーブル作成

		/// <summary>
		/// リストvalueをデータテーブルに読み込み
		/// </summary>
		private void CreateList()
		{
			var clsTable = new ClsTable();
			// Replaces the table and rebinds the grid, so any earlier references to the old dt no
			// longer reach the grid.
			dt = clsTable.CreateList();
			dataGridView1.DataSource = dt;
		}

		#endregion


		#region 終了

		/// <summary>
		/// フォームを終了する
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void CmdEnd_Click(object sender, EventArgs e)
		{
			// フォームを終了する
			this.Dispose();

		}

		#endregion


		#region データグリッドビュー記載（選択肢）
		// 選択反映
		private void AllON()
		{
			for (var i = 0; i < dt.Rows.Count; i++)
			{
				// Changes go into the bound DataTable, and the grid shows them through data
				// binding.
				dt.Rows[i]["選択"] = true;
			}
			dataGridView1.Update();
		}

		// 選択反映
		private void AllOff()
		{
			for (var i = 0; i < dt.Rows.Count; i++)
			{
				dt.Rows[i]["選択"] = false;
			}
			dataGridView1.Update();
		}
		#endregion
		#region データグリッドビュースタイル作成

		/// <summary>
		/// 設定テーブルスタイル
		/// </summary>
		private void DG_Style()
		{
			// Hides the テーブル名 and index columns, which are still read in CmdExe_Click to fill
			// ClsParameter.
			for (var i = 0; i < dataGridView1.ColumnCount; i++)
			{
				//列ヘッダーはソートしない
				dataGridView1.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
				dataGridView1.Columns[i].DefaultCellStyle.Font = new Font("MSゴシック", 11, FontStyle.Regular);

				if (dataGridView1.Columns[i].Name == "テーブル名")
				{
					dataGridView1.Columns[i].Visible = false;
				}
				if (dataGridView1.Columns[i].Name == "index")
				{
					dataGridView1.Columns[i].Visible = false;
				}
			}

			// 選択幅変更
			dataGridView1.Columns[0].Width = 30;
			// 対象データ列幅変更、Read-only設定
			dataGridView1.Columns[1].Width = 290;
			// Columns are addressed by position from here on, so this relies on the column order
			// produced by ClsTable.CreateList.
			dataGridView1.Columns[1].ReadOnly = true;
			// CSVデータ名幅変更
			dataGridView1.Columns[2].Width = 150;
			// 一致HPP列幅変更,右寄せ,Read-only
			dataGridView1.Columns[4].Width = 90;
			dataGridView1.Columns[4].ReadOnly = true;
			// 結果列幅変更,センター,Read-only
			dataGridView1.Columns[6].Width = 55;
			dataGridView1.Columns[6].ReadOnly = true;
			dataGridView1.Columns[4].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridView1.Columns[6].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

			dataGridView1.RowHeadersWidth = 30;
			//列ヘッダー文字と位置設定
			dataGridView1.ColumnHeadersDefaultCellStyle.Font = new Font("MSゴシック", 11, FontStyle.Regular);
			dataGridView1.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
		}

		#endregion
		#region 変換

		/// <summary>
		/// 変換のメイン処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void CmdExe_Click(object sender, EventArgs e)
		{
			//フォルダの存在チェック
			if (!FolderExistChk())
			{
				// Checked before the backup, so no backup file is created when the folder is
				// missing.
				MessageBox.Show("csvファイルパスフォルダが存在しません", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			this.Cursor = Cursors.WaitCursor;
			// バックアップDB名作成
			var appParent = Directory.GetParent(ClsStaticDB.AppPath);

			// バックアップフォルダ作成
			_backupFolder = Path.Combine(appParent.FullName, "bk", DateTime.Now.ToString("yyyyMMdd"));
			// Backups go to a per-day folder beside the application folder, for example AppPath
			// C:\Tools\Conv gives C:\Tools\bk\<yyyyMMdd>.
			if (!Directory.Exists(_backupFolder)) Directory.CreateDirectory(_backupFolder);
			// 
			_backupFileName = "コンバート前DBBackup" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".mdb";
			// 
			_strFlnm = Path.Combine(_backupFolder, _backupFileName);

			// DB バックアップ
			var objDbBk = new DBBackup(ClsStaticDB.StaticDB);
			// A failed backup stops the run before any table is touched.
			if (!objDbBk.BackUp(_strFlnm))
			{
				this.Cursor = Cursors.Default;
				_strFlnm = "";
				return;
			}

			// Clears the previous run's counts and results so that rows not run this time show
			// nothing stale.
			DisplayCountClear();
			// 変換対象リスト作成
			var convert = dt.AsEnumerable().Where(_x => (_x["選択"] as bool?) == true);
			// 変換対象があるかチェック
			var count = convert.Count();
			// `convert` is a deferred query, so Count, FileExistChk and the loop below each
			// re-read the current 選択 values; the backup has already been made even when nothing is
			// selected.
			if (count == 0)
			{
				this.Cursor = Cursors.Arrow;
				//messageを表示する
				MessageBox.Show("変換対象が選択されていません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			// ファイルの存在チェック
			if (!FileExistChk(convert))
			{
				this.Cursor = Cursors.Arrow;
				return;
			}
			var clsParams = new List<ClsParameter>();
			//作成したリストから対象テーブル変換クラスを作成し、実行
			foreach (var table in convert)
			{
				//引き渡しパラメーター作成
				ClsParameter clsParam = new ClsParameter();
				// CSVフルパス作成
				string strFlnm = Path.Combine(_pathFolder, table["CSVデータ名"].ToString());
				clsParam.CsvPathAndFileName = strFlnm;
				clsParam.TableName = table["テーブル名"].ToString();
				clsParam.TableNameAlias = table["対象データ"].ToString();
				clsParam.ParentForm = this;
				// The row's index value travels with the parameter and comes back as kekka.Index,
				// which places the result in the right grid row.
				clsParam.Index = table.Field<int>("index");
				clsParams.Add(clsParam);
			}
			var convertFactory = new Convert.ConvertFactory();
			var kekkaList = new List<ClsKekka>();
			foreach (var clsParam in clsParams)
			{
				// Tables are converted one after another; after a cancel the rest are never
				// started and get no entry in kekkaList, so their result cells stay empty.
				var kekka = convertFactory.CreateInstance(clsParam).KiriToDotNetConvert();
				kekkaList.Add(kekka);
				if (kekka.StrKekka == "キャンセル") break;
			}
			this.Cursor = Cursors.Default;


			foreach (var kekka in kekkaList)
			{
				// Uses kekka.Index as a row position, so it only lines up while the index column
				// matches row order.
				dt.Rows[kekka.Index]["処理件数/全体件数"] = kekka.Total;
				dt.Rows[kekka.Index]["結果"] = kekka.StrKekka;
			}

			var fuka = kekkaList.Where(x => x.StrKekka == "失敗").Count();
			var cancel = kekkaList.Where(x => x.StrKekka == "キャンセル").Count();
			var through = kekkaList.Where(x => x.ThroughCnt > 0).Count();

			// Messages can stack: with fuka=1 and cancel=1 both the cancel and the failure boxes
			// appear, while through>0 alone gives the partial-success message.
			if (fuka == 0 && cancel == 0 && through == 0)
			{
				MessageBox.Show("正常に終了しました。", "コンバート処理", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else if (fuka == 0 && cancel == 0 && through > 0)
			{
				MessageBox.Show("処理が正常に終了しましたが、\n一部データに不備があり取り込めませんでした。\nログファイルを確認して下さい。", "コンバート処理", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			if (cancel > 0)
			{
				MessageBox.Show("処理がキャンセルされました。", "コンバート処理", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			if (fuka > 0)
			{
				MessageBox.Show("コンバートに失敗しました。\nログファイルを確認して下さい。", "コンバート処理", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			//変換結果をログに記録 表示
			var lstErrLog = kekkaList.Where(x => x.StrKekka == "失敗").Select(x => x.LogMsg).ToList();
			// A failed result that also has ThroughCnt>0 appears in both lists, so its LogMsg is
			// written twice.
			var lstThroughLog = kekkaList.Where(x => x.ThroughCnt > 0).Select(x => x.LogMsg).ToList();
			var errorLog = "";
			foreach (var msg in lstErrLog)
			{
				errorLog += msg + Environment.NewLine;
			}
			foreach (var msg in lstThroughLog)
			{
				errorLog += msg + Environment.NewLine;
			}
			// The log is written only when something failed or some data was skipped.
			if (errorLog == "") return;
			var errorLogPath = ClsLog.WriteTraceLog(errorLog, null);
			LogDisplay(errorLogPath);
		}

		/// <summary>
		/// 表示を空にする
		/// </summary>
		private void DisplayCountClear()
		{
			for (var i = 0; i < dt.Rows.Count; i++)
			{
				dt.Rows[i]["処理件数/全体件数"] = "";
				dt.Rows[i]["結果"] = "";
			}
		}

		#region ログ表示
		/// <summary>
		/// エラーログがあった場合にエラーログを表示する
		/// </summary>
		/// <param name="errorLogPath"></param>
		private void LogDisplay(string errorLogPath)
		{
			// An empty path or a file that does not exist opens nothing.
			if (errorLogPath == "") return;
			if (!File.Exists(errorLogPath)) return;
			Process.Start(new ProcessStartInfo()
			{
				FileName = "notepad.exe",
				Arguments = errorLogPath,
			});
		}
		#endregion


		#region 参照ボタン処理

		/// <summary>
		/// 参照ボタン処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void CmdRef_Click(object sender, EventArgs e)
		{
			//参照ボタン 選択ダイアログ表示
			if (folderDialog.ShowDialog(this) == DialogResult.OK)
			{
				lblPathFolder.Text = folderDialog.SelectedPath;
				// The folder is read back from the label, so the field and the label stay in step.
				_pathFolder = lblPathFolder.Text;
			}
		}

		#endregion


		/// <summary>
		/// ファイル存在チェック
		/// </summary>
		/// <param name="row">選択されている行</param>
		/// <returns></returns>
		private bool FileExistChk(EnumerableRowCollection<DataRow> row)
		{
			// Names in this list are never reported as missing, even when absent; the match
			// ignores case, so "JYTYOU01L.CSV" is also excused.
			var rakuten = new List<string> { "jymin101l.csv", "jymin001l.csv", "jytyou01L.csv", "jytyou02L.csv", "jytyou03L.csv", "jytyou04L.csv" };
			StringBuilder sb = new StringBuilder();
			foreach (var data in row)
			{
				// A row is reported only when its file is absent from _pathFolder and its name is
				// not in the list above.
				if (!File.Exists(Path.Combine(_pathFolder, data["CSVデータ名"].ToString())) && rakuten.Where(x => string.Compare(x, data["CSVデータ名"].ToString(), true) == 0).Count() <= 0)
				{
					sb.Append(data["CSVデータ名"].ToString() + "\n");
				}
			}
			var str = sb.ToString();
			//message表示して変換中止
			if (!string.IsNullOrEmpty(str))
			{
				MessageBox.Show("下記csvファイルが存在していません。\n" + str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
			return true;
		}

		private bool FolderExistChk()
		{
			return Directory.Exists(_pathFolder);
		}
		#endregion

		#region データベース設定

		/// <summary>
		/// データベース設定画面を表示する
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ToolStripDBSetting_Click(object sender, EventArgs e)
		{
			var formDBSetting = new FormDBSetting();
			formDBSetting.ShowDialog();
			// A dialog shown with ShowDialog is only hidden when it closes; it is disposed here.
			formDBSetting.Dispose();
			// Re-runs the check after the dialog closes so the label, the title and CmdExe reflect
			// the new settings.
			DBSettingChk();
		}

		/// <summary>
		/// データベース設定チェック
		/// </summary>
		private void DBSettingChk()
		{
			var configPath = Path.Combine(ClsStaticDB.AppPath, "K.config");
			// 設定ファイルの存在チェック
			if (!File.Exists(configPath))
			{
				LblDB.Text = "データベース設定ファイルがみつかりません。データベース設定を行って下さい。";
				_configErr = true;
				buttonControl();
				return;
			}
			objIni = new ClsIni(configPath);
			_appSettings = objIni.IniLoad();
			// データベース設定有無チェック
			if (string.IsNullOrWhiteSpace(_appSettings.xmlDBPath))
			{
				LblDB.Text = "データベース設定がされていません。データベース設定を行って下さい。";
				_configErr = true;
				buttonControl();
				return;
			}
			// データベースの存在チェック
			if (!File.Exists(_appSettings.xmlDBPath))
			{
				LblDB.Text = "指定されたデータベースが見つかりません。データベース設定を行って下さい。";
				// The missing path is still stored and shown in the title, even though execute
				// stays disabled.
				ClsStaticDB.StaticDB = _appSettings.xmlDBPath;
				this.Text = _defaultTitle + "  " + ClsStaticDB.StaticDB;
				_configErr = true;
				buttonControl();
				return;
			}
			_configErr = false;
			LblDB.Text = string.Empty;
			buttonControl();
			// Settings are loaded a second time here, and this fresh xmlDBPath is the one used.
			_appSettings = objIni.IniLoad();
			ClsStaticDB.StaticDB = _appSettings.xmlDBPath;
			this.Text = _defaultTitle + "  " + ClsStaticDB.StaticDB;
		}

		/// <summary>
		/// 設定エラー時は実行ボタンを使用不可にする
		/// </summary>
		private void buttonControl()
		{
			if (_configErr)
			{
				CmdExe.Enabled = false;
			}
			else
			{
				CmdExe.Enabled = true;
			}
		}

		#endregion

		#region バージョン表示

		/// <summary>
		/// バージョン取得
		/// </summary>
		private void getVersion()
		{
			// Overwrites the designer's default version text with the assembly's product version.
			var version = Application.ProductVersion;
			LblVer.Text = "Ver." + version;
		}

		#endregion
	}
}
