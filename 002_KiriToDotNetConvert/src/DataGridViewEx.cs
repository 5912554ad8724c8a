/*
 * Extends DataGridView so that Enter moves to the next cell the way Tab does, and raises
 * CheckedChanged just before each such move. Enter is handled the same way in both
 * ProcessDialogKey and ProcessDataGridViewKey. The constructor turns on double buffering.
 */
using System;
using System.Windows.Forms;
using System.Security.Permissions;
using System.ComponentModel;

namespace KiriToDotNetConvert
{
    /// <summary>
    /// クラス名　：　データグリッドのEnterキー拡張クラス
    /// 作　成　日　：　2017/09/28
    /// </summary>
    public class DataGridViewEx : DataGridView
    {
        public event EventHandler<EventArgs> CheckedChanged;

        /// <summary>
        /// チェック状態変更時のイベントハンドラ
        /// 親クラスDataGridViewExからkeyを受け取って実行
        /// </summary>
        /// <param name="e"></param>
        [Description("チェック状態が変更されるときに発生するイベントです")]
        protected virtual void OnCheckedChanged(EventArgs e, Keys key)
        {
            // The key argument is not used; subscribers receive only the sender and
            // EventArgs.Empty.
            if (CheckedChanged != null)
                CheckedChanged(this, e);
        }
        /// <summary>
        /// Enterキー押下時にTabキーと同様に次のセルへ移動
        /// </summary>
        /// <param name="keyData">押下されたキー</param>
        /// <returns>処理した場合true</returns>
        [UIPermissionAttribute(SecurityAction.Demand,Window = UIPermissionWindow.AllWindows)]
        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Masking with KeyCode drops the modifier bits for the test, so Shift+Enter or
            // Ctrl+Enter also take this path, and their modifiers stay in the value passed to
            // ProcessTabKey.
            if ((keyData & Keys.KeyCode) == Keys.Return)
            {
                OnCheckedChanged(EventArgs.Empty, keyData);
                return ProcessTabKey(keyData);
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// 数値キーのEnterどちらでも可
        /// </summary>
        /// <param name="e">キーを受け取る</param>
        /// <returns>キー押下で右に移動させる</returns>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        protected override bool ProcessDataGridViewKey(KeyEventArgs e)
        {
            // e.KeyCode carries no modifier bits, so ProcessTabKey here always receives a plain
            // Return.
            if (e.KeyCode == Keys.Return)
            {
                OnCheckedChanged(EventArgs.Empty, e.KeyCode);
                return ProcessTabKey(e.KeyCode);
            }
            return base.ProcessDataGridViewKey(e);
        }

        /// <summary>
        /// データグリッドのちらつき防止
        /// </summary>
        /// <returns>ダブルバッファリング性に変更</returns>
        public DataGridViewEx()
        {
            this.DoubleBuffered = true;
        }
    }
}
