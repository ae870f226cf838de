/*
 * Picture box that redraws double-buffered whenever it is resized.
 */
using System.Windows.Forms;

namespace RenraRix.Component.X.Controls
{
    class PictureBoxEx : PictureBox
    {
        public PictureBoxEx()
        {
            DoubleBuffered = ResizeRedraw = true;
        }
    }
}
