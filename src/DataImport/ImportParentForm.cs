using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace DataImport
{
    /// <summary>
    /// Base form of the screens ImportFun opens: the result text handed back to OpenIni, closing
    /// with OK or Cancel, and bringing the borderless window to the front. The user32 calls exist
    /// only on Windows and are skipped under Mono.
    /// </summary>
    public class ImportParentForm : Form
    {
        public string Returns { get; set; } = "";

        protected static readonly bool IsMono = Type.GetType("Mono.Runtime") != null;

        [DllImport("user32")]
        private static extern void mouse_event(int flags, int dx, int dy, int data, int extraInfo);

        private const int MOUSEEVENTF_LEFTDOWN = 0x02;
        private const int MOUSEEVENTF_LEFTUP = 0x04;

        public void FunOk()
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        public virtual void FunCan()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public void SetForeform(IntPtr hwnd)
        {
            if (IsMono) return;
            ImportFun.SetForegroundWindow(hwnd);
            ImportFun.SetActiveWindow(hwnd);
        }

        /// <summary>Clicks at screen point x,y so the borderless window takes the input focus.</summary>
        public void SetMouseClick(int x, int y)
        {
            if (IsMono) return;
            Cursor.Position = new Point(x, y);
            mouse_event(MOUSEEVENTF_LEFTDOWN, 0, 0, 0, 0);
            mouse_event(MOUSEEVENTF_LEFTUP, 0, 0, 0, 0);
        }
    }
}
