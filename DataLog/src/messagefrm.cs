using System.Drawing;
using System.Windows.Forms;

namespace DataLog
{
    /// <summary>
    /// Small window without a close box that shows a message while a long load runs.
    /// </summary>
    public class messagefrm : Form
    {
        public messagefrm(string message)
        {
            FormBorderStyle = FormBorderStyle.FixedSingle;
            ControlBox = false;
            ShowInTaskbar = false;
            TopMost = true;
            ClientSize = new Size(360, 60);
            Controls.Add(new Label { Text = message, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
        }
    }
}
