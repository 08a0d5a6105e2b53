using System.Windows.Forms;

namespace Sellaza.Tools.Ui
{
    public static class MsgBox
    {
        /// <summary>
        /// Shows a message box and returns the button the user chose.
        /// </summary>
        public static DialogResult Show(string text, string caption = "", MessageBoxButtons buttons = MessageBoxButtons.OK,
            MessageBoxIcon icon = MessageBoxIcon.None, MessageBoxDefaultButton defaultButton = MessageBoxDefaultButton.Button1)
        {
            return MessageBox.Show(text, caption, buttons, icon, defaultButton);
        }
    }
}
