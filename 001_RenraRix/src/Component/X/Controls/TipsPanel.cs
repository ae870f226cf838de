/*
 * Shows a short message panel that slides up into view, stays for 1.5 seconds, then slides away.
 * ShowTips stores the text, repaints, animates the panel in and starts a one-shot timer. The
 * timer's Elapsed handler hands the slide-out to the control's thread. The Paint handler draws a
 * rounded dark box centred vertically, a flag icon at the left and the stored text beside it. A
 * new tip that arrives while one is shown first hides the old one with a faster slide, then shows
 * the new one.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Timers;
using Zenvitor.Infrastructure;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.Utility;
using RenraRix.Util.NativeMethod;
using RenraRix.Properties;
using Timer = System.Timers.Timer;

namespace RenraRix.Component.X.Controls
{
    class TipsPanel : Panel
    {
        /// <summary>
        /// Milliseconds a tip stays visible before it slides out.
        /// </summary>
        private const int Interval = 1500;

        private readonly Timer _timer;

        private string _tips;

        public TipsPanel()
        {
            Font = GlobalFonts.Font12;

            DoubleBuffered = ResizeRedraw = true;

            // AutoReset false makes the timer fire once per Start, so each ShowTips call gets
            // exactly one hide.
            _timer = new Timer(Interval) { AutoReset = false };
            // Elapsed runs on a thread-pool thread, so the hide is passed through
            // BeginInvokeIfRequired before it touches the window. The Visible check skips the
            // slide-out when the panel is already hidden.
            _timer.Elapsed += (sender, args) => this.BeginInvokeIfRequired(new Action(() =>
            {
                if (Visible)
                {
                    NativeMethods.AnimateWindow(new HandleRef(this, Handle), 400,
                        (int)NativeMethods.AnimateWindowConsts.AW_SLIDE | (int)NativeMethods.AnimateWindowConsts.AW_VER_NEGATIVE |
                        (int)NativeMethods.AnimateWindowConsts.AW_HIDE);
                    // AnimateWindow with AW_HIDE hides only the native window; Hide keeps the
                    // control's Visible flag in step with it.
                    Hide();
                }
            }));

            Paint += (sender, args) =>
            {
                var graphics = args.Graphics;
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;

                // The box is 64 scaled pixels tall and centred vertically: with Height 100 and
                // scale 1 it spans y 18 to 82.
                using (var roundPath = CreateRoundPath(new Rectangle(0,
                        (Height - 64.GetScaledValue()) / 2,
                        Width, 64.GetScaledValue()), 16.GetScaledValue()))
                {
                    using (var solidBrush = new SolidBrush(Color.FromArgb(20, 44, 66)))
                    {
                        graphics.FillPath(solidBrush, roundPath);
                    }
                    using (var pen = new Pen(Color.White, 1.5f.GetScaledValue()) { Alignment = PenAlignment.Inset })
                    {
                        graphics.DrawPath(pen, roundPath);
                    }
                }

                using (var flagImage = Resources.FlagOk)
                {
                    graphics.DrawImageUnscaled(flagImage,
                        new Point(16.GetScaledValue(), (Height - flagImage.Height.GetScaledValue()) / 2));
                }

                // Text wraps at the panel width minus 64 scaled pixels and starts at x 56, to the
                // right of the icon drawn at x 16.
                var sizeF = graphics.MeasureString(_tips, Font, Width - 64.GetScaledValue());
                using (var textBrush = new SolidBrush(Color.FromArgb(33, 123, 204)))
                {
                    graphics.DrawString(_tips, Font, textBrush,
                        new RectangleF(new PointF(56.GetScaledValue(), (Height - sizeF.Height) / 2), sizeF));
                }
            };
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _timer.Dispose();
            }
            base.Dispose(disposing);
        }

        public void ShowTips(string tips)
        {
            // A running timer means a tip is still up, so the timer is stopped and the old tip
            // slides out in 150 ms rather than 400.
            if (_timer.Enabled)
            {
                _timer.Stop();

                if (Visible)
                {
                    NativeMethods.AnimateWindow(new HandleRef(this, Handle), 150,
                        (int)NativeMethods.AnimateWindowConsts.AW_SLIDE | (int)NativeMethods.AnimateWindowConsts.AW_VER_NEGATIVE |
                        (int)NativeMethods.AnimateWindowConsts.AW_HIDE);
                    Hide();
                }
            }

            _tips = tips;
            // The new text is painted before the slide-in so the animation does not show the
            // previous tip.
            Refresh();

            if (!Visible)
            {
                NativeMethods.AnimateWindow(new HandleRef(this, Handle), 400,
                    (int)NativeMethods.AnimateWindowConsts.AW_SLIDE | (int)NativeMethods.AnimateWindowConsts.AW_VER_NEGATIVE);
                Show();
            }

            // Restarting the timer here gives every call a full 1500 ms, counted from the latest
            // tip.
            _timer.Start();
        }

        /// <summary>
        /// Each arc uses a radius-by-radius bounding square, so the corner curve spans radius
        /// pixels. The minus one keeps the right and bottom arcs inside the last pixel column and
        /// row. With a rect 200 wide and radius 16, the right-hand arcs start at x 183.
        /// </summary>
        private static GraphicsPath CreateRoundPath(Rectangle rect, int radius)
        {
            var graphicsPath = new GraphicsPath();
            graphicsPath.AddArc(rect.X, rect.Y, radius, radius, 180, 90);
            graphicsPath.AddArc(rect.Right - radius - 1, rect.Y, radius, radius, 270, 90);
            graphicsPath.AddArc(rect.Right - radius - 1, rect.Bottom - radius - 1, radius, radius, 0, 90);
            graphicsPath.AddArc(rect.X, rect.Bottom - radius - 1, radius, radius, 90, 90);
            graphicsPath.CloseFigure();
            return graphicsPath;
        }
    }
}
