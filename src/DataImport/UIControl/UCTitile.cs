/*
 * Draws the member-sync wizard's four-step header as a row of labels and recolours them to mark
 * the current step. The constructor builds one label per entry of Steps, then calls
 * PageDisplay(1), so step 1 starts highlighted. Later calls to PageDisplay move the highlight to
 * another step.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DataImport.UIControl
{
    /// <summary>
    /// The 1024×90 step header of the member-sync wizard: four steps, the current one highlighted.
    /// </summary>
    public class UCTitile : UserControl
    {
        static readonly string[] Steps = { "1 会员资料", "2 同步数据", "3 确认上云", "4 同步结果" };
        readonly Label[] _labels = new Label[Steps.Length];

        public UCTitile()
        {
            Size = new Size(1024, 90);
            BackColor = Color.White;
            for (int i = 0; i < Steps.Length; i++)
            {
                // Labels are 234 wide at a 250 pitch starting at x=20, so the fourth label spans x
                // 770 to 1004 and fits inside the 1024-wide control.
                _labels[i] = new Label
                {
                    Name = "lbl_step" + (i + 1),
                    Text = Steps[i],
                    TextAlign = ContentAlignment.MiddleCenter,
                    Location = new Point(20 + i * 250, 25),
                    Size = new Size(234, 40),
                };
                Controls.Add(_labels[i]);
            }
            PageDisplay(1);
        }

        /// <summary>Marks step <paramref name="page"/> (1..4) as the current one.</summary>
        public void PageDisplay(int page)
        {
            for (int i = 0; i < _labels.Length; i++)
            {
                // A page outside 1..4 matches no label, so all four labels show the inactive
                // colours.
                bool cur = i + 1 == page;
                _labels[i].BackColor = cur ? Color.FromArgb(28, 135, 255) : Color.FromArgb(235, 238, 242);
                _labels[i].ForeColor = cur ? Color.White : Color.FromArgb(49, 53, 60);
                _labels[i].Font = new Font(Font.FontFamily, 11F, cur ? FontStyle.Bold : FontStyle.Regular);
            }
        }
    }
}
