using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace KiriToDotNetConvert.Tests
{
    /// <summary>
    /// Drives the program's windows as a user would, in a folder of the test's own: the Desktop is
    /// a temporary folder and stubs/bin is on PATH.
    /// </summary>
    static class Ui
    {
        public static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
        public static readonly string Desktop;
        /// <summary>The header lines of 会計マスタ.csv and 会計管理.csv.</summary>
        public const string MasterHeader = "会計名コード,会計名,項,目,節,収支";
        public const string LedgerHeader = "年度,年月日,会計名コード,摘要,支払先,予算額,収入額,支出額,収支,項,目,節,伝番,西暦年度";

        static Ui()
        {
            string config = NewFolder();
            Desktop = Directory.CreateDirectory(Path.Combine(config, "Desktop")).FullName;
            File.WriteAllText(Path.Combine(config, "user-dirs.dirs"), "XDG_DESKTOP_DIR=\"" + Desktop + "\"\n");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config);
            Environment.SetEnvironmentVariable("PATH", Path.Combine(Root, "stubs/bin") + ":" + Environment.GetEnvironmentVariable("PATH"));
        }

        public static string NewFolder()
        {
            return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "kiri-" + Guid.NewGuid().ToString("N"))).FullName;
        }

        public static void WriteCsv(string path, params string[] lines)
        {
            File.WriteAllLines(path, lines, Encoding.GetEncoding("shift_jis"));
        }

        /// <summary>An accounting database made from stubs/Kaikei.sql.</summary>
        public static string NewDb(string folder)
        {
            string path = Path.Combine(folder, "Kaikei.mdb");
            Sql(path, File.ReadAllText(Path.Combine(Root, "stubs/Kaikei.sql")));
            return path;
        }

        public static object Sql(string db, string sql)
        {
            using (var con = new SqliteConnection("Data Source=" + db))
            using (var cmd = new SqliteCommand(sql, con))
            {
                con.Open();
                return cmd.ExecuteScalar();
            }
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        public static void Click(Control parent, string text)
        {
            parent.Controls.OfType<Button>().First(b => b.Text == text).PerformClick();
        }

        /// <summary>A handler that records a message box's text and answers it.</summary>
        public static Action<Form> Answer(List<string> said, DialogResult answer)
        {
            return box =>
            {
                said.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
                box.DialogResult = answer;
            };
        }

        /// <summary>A handler that types a path into a file dialog and opens it.</summary>
        public static Action<Form> Pick(string path)
        {
            return dialog =>
            {
                dialog.Controls.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = path;
                Click(dialog, "Open");
            };
        }

        static int _depth;

        /// <summary>
        /// Runs an action that opens modal windows and hands each window that opens, in turn, to
        /// the next handler; the innermost call takes them. The progress dialog is left to the
        /// program; a window that no handler is left for is closed and fails the test.
        /// </summary>
        public static void Modal(Action open, params Action<Form>[] handlers)
        {
            var queue = new Queue<Action<Form>>(handlers);
            var seen = new HashSet<Form>(Application.OpenForms.Cast<Form>());
            int depth = ++_depth;
            string unexpected = null;
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    var form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && !seen.Contains(f) && !(f is FrmProgress));
                    if (form == null || depth != _depth) return;
                    seen.Add(form);
                    if (queue.Count > 0) queue.Dequeue()(form);
                    else { unexpected = form.Text; form.Close(); }
                };
                timer.Start();
                try { open(); } finally { _depth--; }
            }
            Assert.Empty(queue);
            Assert.Null(unexpected);
        }
    }
}
