/*
 * Loads and saves application settings as XML serialized from ClsIniSettings at one file path.
 * IniLoad replaces appSettings with a fresh instance first, so a missing or unreadable file still
 * yields an empty settings object after a message box. IniSave writes the current appSettings
 * back, with only xmlDBPath updated from the given table.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

namespace KiriToDotNetConvert.Ini
{
    public class ClsIni
    {
        String _fileName = "";
        public ClsIniSettings appSettings;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="fileName"></param>
        public ClsIni(String fileName)
        {
            _fileName = fileName;
        }

        /// <summary>
        /// ini設定読込
        /// </summary>
        /// <returns></returns>
        public ClsIniSettings IniLoad()
        {
            appSettings = new ClsIniSettings();

            if (!File.Exists(_fileName))
            {
                MessageBox.Show("初期設定ファイルがみつかりません。", "エラー", MessageBoxButtons.OK,MessageBoxIcon.Exclamation);
                return appSettings;
            }

            try
            {
                XmlSerializer xml_s = new XmlSerializer(typeof(ClsIniSettings));

                // The reader prohibits DTDs and has no resolver, so the file is parsed without a
                // DTD and nothing outside it is loaded.
                using (FileStream fs = new FileStream(_fileName, FileMode.Open))
                using (XmlReader reader = XmlReader.Create(fs, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
                {
                    appSettings = (ClsIniSettings)xml_s.Deserialize(reader);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return appSettings;
        }

        /// <summary>
        /// ini設定保存
        /// </summary>
        /// <returns></returns>
        public bool IniSave(Dictionary<string, string> table)
        {
            bool returnValue = true;
            try
            {
                XmlSerializer xml_s = new XmlSerializer(typeof(ClsIniSettings));

                // FileMode.Create truncates an existing file, so the previous contents are gone
                // once this line runs.
                FileStream fs = new FileStream(_fileName, FileMode.Create);

                if (appSettings == null)
                {
                    appSettings = new ClsIniSettings();
                }
                // The table must contain the key xmlDBPath; if it does not, the
                // KeyNotFoundException is shown and false is returned.
                appSettings.xmlDBPath = table["xmlDBPath"];

                xml_s.Serialize(fs, appSettings);
                fs.Close();

                MessageBox.Show("保存しました", "設定保存", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                returnValue = false;
            }
            return returnValue;
        }
    }
}
