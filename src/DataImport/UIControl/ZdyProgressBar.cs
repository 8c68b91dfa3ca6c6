/*
 * Replaces the standard progress bar drawing with a flat blue fill sized by Value over Maximum,
 * drawn two pixels in from the top and left.
 */
using System.Drawing;
using System.Windows.Forms;
namespace DataImport.UIControl
{
    public class ZdyProgressBar:System.Windows.Forms.ProgressBar
    {
        public ZdyProgressBar()
        {

            // UserPaint makes the control call OnPaint rather than drawing the system bar.
            this.SetStyle(ControlStyles.UserPaint, true);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            SolidBrush brush = null;
            Rectangle rec = new Rectangle(0, 0, this.Width, this.Height);
            rec.Height = rec.Height - 4;
            // With Width 204, Value 50 and Maximum 100, the fill is 204*0.5-4 = 98 pixels wide.
            rec.Width = (int)(rec.Width * ((double)Value / Maximum)) - 4;
            brush = new SolidBrush(Color.FromArgb(28, 135, 255));
            e.Graphics.FillRectangle(brush, 2, 2, rec.Width, rec.Height);
        }
    }
}
