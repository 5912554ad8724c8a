/*
 * Shows a FrmProgress dialog on its own background thread so the calling thread can keep working.
 * Show starts that thread and blocks until the dialog's first Activated event signals startEvent.
 * Each property setter stores its value in a volatile field, then uses Invoke to run a Set method
 * on the dialog thread. The cancel button and the user closing the window only raise Canceled,
 * which the caller polls. Close sets closing so form_Closing lets the close through; ShowDialog
 * then returns and Run disposes the form.
 */
using System;
using System.Windows.Forms;
using System.Threading;

namespace KiriToDotNetConvert.Cls
{
    /// <summary>
    /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰ表示ｸﾗｽ
    /// </summary>
    public class ProgressBarControl : IDisposable
    {
        /// <summary>
        /// Fields are volatile because the caller's thread writes them and the dialog thread reads
        /// them.
        /// </summary>
        volatile string _title = "進行状況";
        /// <summary>ﾀｲﾄﾙ</summary>
        public string Title
        {
            get { return _title; }
            // Before Show the form is null, so the value is only stored and Run copies it into the
            // form when the form is created.
            set
            {
                //すぐに反映させる
                _title = value;
                if (m_statusForm != null)
                    m_statusForm.Invoke(new MethodInvoker(SetTitle));
            }
        }

        volatile int _minimum = 0;
        /// <summary>最小値</summary>
        public int Minimum
        {
            get { return _minimum; }
            set
            {
                //すぐに反映させる
                _minimum = value;
                if (m_statusForm != null)
                    m_statusForm.Invoke(new MethodInvoker(SetProgressMinimum));
            }
        }

        volatile int _maximum = 100;
        /// <summary>最大値</summary>
        public int Maximum
        {
            get { return _maximum; }
            set
            {
                //すぐに反映させる
                _maximum = value;
                if (m_statusForm != null)
                    m_statusForm.Invoke(new MethodInvoker(SetProgressMaximum));
            }
        }

        volatile int _value = 0;
        /// <summary>現在の値</summary>
        public int Value
        {
            get { return _value; }
            // The value must lie between Minimum and Maximum; otherwise the ProgressBar throws on
            // the dialog thread, and Invoke passes that exception back to the caller.
            set
            {
                //すぐに反映させる
                _value = value;
                if (m_statusForm != null)
                {
                    // Invoke blocks until the dialog thread has run each update, so the bar and
                    // the count label are refreshed before the setter returns.
                    m_statusForm.Invoke(new MethodInvoker(SetProgressValue));
                    m_statusForm.Invoke(new MethodInvoker(SetCntValue));
                }

            }
        }

        /// <summary>表示するﾒｯｾｰｼﾞ</summary>
        volatile string _message = "";
        public string Message
        {
            get { return _message; }
            // Run does not copy _message into the new form, so a message set before Show is
            // displayed only once Message is set again.
            set
            {
                //すぐに反映させる
                _message = value;
                if (m_statusForm != null)
                    m_statusForm.Invoke(new MethodInvoker(SetMessage));
            }
        }

        /// <summary>
        /// Cancelﾎﾞﾀﾝが押されたかどうか
        /// </summary>
        volatile bool _canceled = false;
        /// <summary>
        /// Set by the cancel button or by closing the window; the dialog stays open, and the caller
        /// must read this flag to stop.
        /// </summary>
        public bool Canceled { get { return _canceled; } }

        /// <summary>
        /// Created on the background thread inside Run; volatile so that the caller's thread sees
        /// the new reference.
        /// </summary>
        volatile FrmProgress m_statusForm = null;
        /// <summary>
        /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰを表示する
        /// </summary>
        /// <param name="owner">ﾌﾟﾛｸﾞﾚｽﾊﾞｰを表示するｵｰﾅｰ</param>
        public void Show(Form owner)
        {
            // An instance can be shown only once; a second call throws even after the dialog has
            // closed.
            if (showed)
                throw new Exception("ダイアログは一度表示されています。");
            showed = true;

            //初期化
            _canceled = false;
            startEvent = new ManualResetEvent(false);
            ownerForm = owner;

            //ﾌﾟﾛｸﾞﾚｽﾊﾞｰを別のｽﾚｯﾄﾞで開く
            thread = new Thread(new ThreadStart(Run));
            // As a background thread it does not keep the process alive on exit.
            thread.IsBackground = true;
            thread.Start();

            //開始するまで待つ
            startEvent.WaitOne();
            // Safe to close here because form_Activated has already called Set and unhooked
            // itself.
            startEvent.Close();
        }

        /// <summary>
        /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰ
        /// </summary>
        public void Show()
        {
            // Without an owner, the dialog keeps its own start position instead of being centred.
            Show(null);
        }

        /// <summary>
        /// Signalled by the first Activated event so Show returns only once the dialog is up.
        /// </summary>
        ManualResetEvent startEvent;
        bool showed = false;
        /// <summary>
        /// When false, form_Closing vetoes every close; Close sets it to true before closing the
        /// form.
        /// </summary>
        volatile bool closing = false;
        Form ownerForm;
        Thread thread;

        /// <summary>
        /// 会話式ﾃﾞｨﾛｸﾞを初期化し、表示する
        /// </summary>
        private void Run()
        {
            //ﾌﾟﾛｸﾞﾚｽﾊﾞｰを初期化
            m_statusForm = new FrmProgress();
            m_statusForm.Text = this._title;
            m_statusForm.CmdCancel.Click
                += new EventHandler(CmdCancel_Click);
            m_statusForm.Closing
                += new System.ComponentModel.CancelEventHandler(form_Closing);
            m_statusForm.Activated
                += new EventHandler(form_Activated);
            // Min and max are set before the value so the value is checked against the final
            // range.
            m_statusForm.ProgressBar.Minimum = this._minimum;
            m_statusForm.ProgressBar.Maximum = this._maximum;
            m_statusForm.ProgressBar.Value = this._value;

            //親ﾌｫｰﾑがあるとき、その中央に表示する
            if (ownerForm != null)
            {
                m_statusForm.StartPosition
                    = FormStartPosition.Manual;
                // Centres on the owner; e.g. owner Left 100, Width 800 and dialog Width 300 give
                // 100 + (800 − 300) / 2 = 350.
                m_statusForm.Left
                    = ownerForm.Left +
                    (ownerForm.Width - m_statusForm.Width) / 2;
                m_statusForm.Top
                    = ownerForm.Top +
                    (ownerForm.Height - m_statusForm.Height) / 2;
            }

            //ﾌﾟﾛｸﾞﾚｽﾊﾞｰを表示する
            m_statusForm.ShowDialog();
            // ShowDialog runs this thread's message loop and returns only after the form has
            // really closed, i.e. after Close.
            m_statusForm.Dispose();
        }

        /// <summary>
        /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰを閉じる
        /// </summary>
        public void Close()
        {
            // Set before the null check, so a Close before Show still lets a later close through.
            closing = true;

            if (m_statusForm == null || m_statusForm.IsDisposed)
                return;

            // From the caller's thread this is true, so the close is marshalled to the dialog
            // thread that owns the form.
            if (m_statusForm.InvokeRequired)
                //外部ｽﾚｯﾄﾞからのｱｸｾｽに対応
                m_statusForm.Invoke(
                    new MethodInvoker(m_statusForm.Close));
            else
                m_statusForm.Close();
        }

        /// <summary>
        /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰを破棄する
        /// </summary>
        public void Dispose()
        {
            // Once Run has disposed the form after closing, this returns without doing anything.
            if (m_statusForm == null || m_statusForm.IsDisposed)
                return;

            if (m_statusForm.InvokeRequired)
                //外部ｽﾚｯﾄﾞからのｱｸｾｽに対応
                m_statusForm.Invoke(
                    new MethodInvoker(m_statusForm.Dispose));
            else
                m_statusForm.Dispose();
        }

        /// <summary>
        /// 現在の値のｾｯﾄ
        /// </summary>
        private void SetProgressValue()
        {
            // Runs on the dialog thread through Invoke; the IsDisposed check skips the update once
            // the form is gone.
            if (m_statusForm != null && !m_statusForm.IsDisposed)
                m_statusForm.ProgressBar.Value = _value;
        }

        private void SetCntValue()
        {
            // Shows the value against the maximum; e.g. 3 and 10 give "3/ 10".
            if (m_statusForm != null && !m_statusForm.IsDisposed)
                m_statusForm.lblCnt.Text = _value + "/ " + _maximum;
        }

        /// <summary>
        /// ﾒｯｾｰｼﾞのｾｯﾄ
        /// </summary>
        private void SetMessage()
        {
            if (m_statusForm != null && !m_statusForm.IsDisposed)
                m_statusForm.lblMsg.Text = _message;
        }

        /// <summary>
        /// ﾀｲﾄﾙのｾｯﾄ
        /// </summary>
        private void SetTitle()
        {
            if (m_statusForm != null && !m_statusForm.IsDisposed)
                m_statusForm.Text = _title;
        }

        /// <summary>
        /// 最大値のｾｯﾄ
        /// </summary>
        private void SetProgressMaximum()
        {
            if (m_statusForm != null && !m_statusForm.IsDisposed)
                m_statusForm.ProgressBar.Maximum = _maximum;
        }

        /// <summary>
        /// 最小値のｾｯﾄ
        /// </summary>
        private void SetProgressMinimum()
        {
            if (m_statusForm != null && !m_statusForm.IsDisposed)
                m_statusForm.ProgressBar.Minimum = _minimum;
        }

        /// <summary>
        /// ｷｬﾝｾﾙﾎﾞﾀﾝを押されたとき
        /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰは閉じず、ここでﾌﾗｸﾞを立てるだけ
        /// </summary>
        private void CmdCancel_Click(object sender, EventArgs e)
        {
            this._canceled = true;
        }

        /// <summary>
        /// ﾌﾞﾛｸﾞﾚｽﾊﾞｰが閉じようとしたとき
        /// ﾌﾟﾛｸﾞﾚｽﾊﾞｰは閉じず、ここでﾌﾗｸﾞを立てるだけ
        /// </summary>
        private void form_Closing(object sender,
            System.ComponentModel.CancelEventArgs e)
        {
            //外からClose()が押されない限りキャンセルする
            if (!closing)
            {
                // Vetoes a user close (e.g. the window's X button) and turns it into a cancel
                // request.
                e.Cancel = true;
                _canceled = true;
            }
        }

        private void form_Activated(object sender, EventArgs e)
        {
            // Unhooked on the first call because startEvent is closed after Show, and calling Set
            // again would throw ObjectDisposedException.
            m_statusForm.Activated -= form_Activated;
            startEvent.Set();
        }
    }
}
