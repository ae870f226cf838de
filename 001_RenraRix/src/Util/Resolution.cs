/*
 * Keeps the display DPI and scale factors in lazily filled static state, and sizes and places
 * forms within the working area of their screen. The DPI getters call RefreshDpi on first read.
 * RefreshDpi sets up process DPI awareness once, then asks the window's monitor for its DPI,
 * falling back to GDI+ graphics DPI and finally to 96. EnsureShow reads the form's saved normal
 * placement and computes a minimum size, size and location for one of three scale modes. It writes
 * these back in a finally block, so they apply on every return path.
 */
using Newtonsoft.Json.Utilities;
using RenraRix.Component.X.Controls;
using RenraRix.Util.NativeMethod;
using RenraRix.Control.FormEx;
using Zenvitor.Infrastructure.Utility;
using System;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace RenraRix.Util
{
    internal static class Resolution
    {
        public const double DefaultDpiX = 96.0;
        public const double DefaultDpiY = 96.0;

        /// <summary>
        /// Set by SetDpiAware so that RefreshDpi sets up DPI awareness only on its first call.
        /// </summary>
        static bool _initialized;

        /// <summary>
        /// Null until RefreshDpi first runs; the getters use HasValue to fill them lazily.
        /// </summary>
        static double? _dpiX;
        static double? _dpiY;

        /// <summary>
        /// Ratio against 96 DPI, e.g. 144 DPI gives 1.5; reading it may trigger RefreshDpi through
        /// DpiX.
        /// </summary>
        public static double ScaleX { get => DpiX / Resolution.DefaultDpiX; }
        public static double ScaleY { get => DpiY / Resolution.DefaultDpiY; }

        public static double DpiX
        {
            get
            {
                // The first read refreshes with the default zero handle, not a specific window.
                if (!_dpiX.HasValue)
                {
                    Resolution.RefreshDpi();
                }
                return _dpiX.Value;
            }
            private set => _dpiX = value;
        }

        public static double DpiY
        {
            get
            {
                if (!_dpiY.HasValue)
                {
                    Resolution.RefreshDpi();
                }
                return _dpiY.Value;
            }
            private set => _dpiY = value;
        }

        /// <summary>
        /// Every path returns true; the handle picks the monitor or window whose DPI is read, and
        /// both axes are always assigned together.
        /// </summary>
        public static bool RefreshDpi(IntPtr handle = default(IntPtr))
        {
            if (!_initialized)
            {
                Resolution.SetDpiAware();
            }

            // Any exception from the native monitor query drops to the GDI+ fallback.
            try
            {
                var monitor = NativeMethods.MonitorFromWindow(handle, 2);
                NativeMethods.GetDpiForMonitor(monitor, 0, out uint dpiX, out uint dpiY);
                DpiX = dpiX;
                DpiY = dpiY;
                return true;
            }
            catch
            {
                try
                {
                    // The using block disposes the Graphics object once both DPI values are
                    // copied.
                    using (var graphics = Graphics.FromHwnd(handle))
                    {
                        DpiX = graphics.DpiX;
                        DpiY = graphics.DpiY;
                    }
                    return true;
                }
                catch
                {
                    // Last resort: assume the 96 DPI baseline so the scales become 1.0.
                    DpiX = DefaultDpiX;
                    DpiY = DefaultDpiY;
                    return true;
                }
            }
        }

        /// <summary>
        /// Tries the newer awareness call first and the older one only if that throws; a failure of
        /// both is logged, not rethrown.
        /// </summary>
        public static void SetDpiAware()
        {
            try
            {
                NativeMethods.SetProcessDpiAwareness(2);
            }
            catch
            {
                try
                {
                    //防止windows版本低找不到SetProcessDpiAwareness导致dll无法加载,而使用加载SetProcessDPIAware
                    NativeMethods.SetProcessDPIAware();
                }
                catch (Exception ex) { Log.W(ex); }
            }
            // Set even when both calls failed, so later refreshes do not retry.
            Resolution._initialized = true;
        }

        /// <summary>
        /// 基于Font模式替换，可以缓解dpi引起的字体放发，进而引起布局乱的问题
        /// </summary>
        public static void SetScaleMode(this ContainerControl container, AutoScaleMode mode)
        {
            // Font mode uses a 6x12 baseline; other modes get a zero size.
            var size = mode == AutoScaleMode.Font ? new SizeF(6, 12) : new SizeF(0, 0);
            container.AutoScaleDimensions = size;
            container.AutoScaleMode = mode;

            // Only direct ContainerControl children are changed, and they inherit the parent's
            // mode; ToList materializes the children before ForEach runs.
            container.Controls
            .OfType<ContainerControl>()
            .ToList()
            .ForEach(control =>
            {
                control.AutoScaleDimensions = size;
                control.AutoScaleMode = AutoScaleMode.Inherit;
            });
        }

        /// <summary>
        /// 显示窗口激活窗口
        /// </summary>
        public static double EnsureShow(this XFormBase form, int scaleMode, bool showCenter, Size minSizeDefault, Size sizeDefault)
        {
            // These start from the form's current values and are kept when no scale branch
            // replaces them.
            var minSize = form.MinimumSize;
            var size = form.Size;
            var location = form.Location;

            var screen = Screen.FromControl(form);
            var workingArea = screen.WorkingArea;

            NativeMethods.ManagedWindowPlacement placement = new NativeMethods.ManagedWindowPlacement
            {
                Length = Marshal.SizeOf(typeof(NativeMethods.ManagedWindowPlacement))
            };
            // The normal placement is the restored rectangle, valid even when the window is
            // maximized or minimized; if the call fails, only MinimumSize is written back.
            var hasPositioned = NativeMethods.GetWindowPlacement(form.Handle, ref placement);
            if (hasPositioned)
            {
                size = placement.NormalPosition.Size;
                location = placement.NormalPosition.Location;
            }

            //处理窗口大小，位置，可用工作区域之类的
            try
            {
                // Any mode other than 1, 2 or 3 leaves the values as they are and returns 1.0.
                switch (scaleMode)
                {
                    case 1:/* 缩放窗口模式 */
                        {
                            //按dpi计算窗体大小
                            Resolution.RefreshDpi(form.Handle);
                            var tpl = workingArea.Size;
                            // Each axis is scaled by DPI and capped at the working area, e.g.
                            // 800x600 at 144 DPI on a 1920x1040 area gives 1200x900.
                            minSize = new Size((int)Math.Min(minSizeDefault.Width * Resolution.ScaleX, tpl.Width), (int)Math.Min(minSizeDefault.Height * Resolution.ScaleY, tpl.Height));
                            size = new Size((int)Math.Min(sizeDefault.Width * Resolution.ScaleX, tpl.Width), (int)Math.Min(sizeDefault.Height * Resolution.ScaleY, tpl.Height));
                            if (showCenter)
                            {
                                //屏幕居中
                                location = new Point(workingArea.Left + (workingArea.Width - size.Width) / 2, workingArea.Top + (workingArea.Height - size.Height) / 2);
                            }
                            else
                            {
                                //位置保持
                                var windowLeftTop = workingArea.Location;
                                var windowRightBottom = new Point(workingArea.Right - size.Width, workingArea.Bottom - size.Height);
                                // Clamps the top-left corner so the whole window stays inside the
                                // working area; the size is already capped, so the upper bound is
                                // never below the lower one.
                                location = new Point(Math.Min(Math.Max(location.X, windowLeftTop.X), windowRightBottom.X), Math.Min(Math.Max(location.Y, windowLeftTop.Y), windowRightBottom.Y));
                            }

                            // Returns the smaller scale actually reached, e.g. 1200/800 and
                            // 900/600 give 1.5; a size cap lowers it.
                            return Math.Min(minSize.Width * 1.0 / minSizeDefault.Width, minSize.Height * 1.0 / minSizeDefault.Height);
                        }
                    case 2:/* 缩放图片和字体 */
                    case 3:/* 缩放图片 */
                        {
                            // Mode 2 skips scaling when both axes are at about 96 DPI, and the
                            // break leads to a 1.0 return. Mode 3 always scales and does not
                            // refresh DPI.
                            if (scaleMode == 2 && (!Resolution.RefreshDpi(form.Handle) || (MathUtils.ApproxEquals(Resolution.DpiX, Resolution.DefaultDpiX) && MathUtils.ApproxEquals(Resolution.DpiY, Resolution.DefaultDpiY))))
                            {
                                break;
                            }

                            //允许最大的窗体边界
                            //允许最小的窗体边界
                            var maxScreenWSize0_95 = 0.95 * workingArea.Size.Width;//最大工作区域宽度0.95
                            var maxScreenHSize0_95 = 0.95 * workingArea.Size.Height;//最大工作区域高度0.95

                            var maxScreenWSize1_00 = 1.00 * workingArea.Size.Width;//窗口大于此紧急上限后，无论显示的窗口大小设计尺寸是多少始终缩放原大小
                            var maxScreenHSize1_00 = 1.00 * workingArea.Size.Height;//窗口大于此紧急上限后，无论显示的窗口大小设计尺寸是多少始终缩放原大小

                            var dpiScale = 1D;//显示dpi适应缩放率
                            var maximalCanFitScale = 1D;//为了适应窗口可见区，最大缩小比率

                            // A design that fits in 95% of the area is enlarged uniformly until
                            // the tighter axis fills it. On a 1920x1040 area, an 800x600 size
                            // gives min(2.28, 1.6467) and ends up roughly 1317x988.
                            if (sizeDefault.Width <= maxScreenWSize0_95 && sizeDefault.Height <= maxScreenHSize0_95)
                            {
                                dpiScale = Math.Min(maxScreenWSize0_95 / sizeDefault.Width, maxScreenHSize0_95 / sizeDefault.Height);
                                minSizeDefault = new Size((int)(minSizeDefault.Width * dpiScale), (int)(minSizeDefault.Height * dpiScale));
                                sizeDefault = new Size((int)(sizeDefault.Width * dpiScale), (int)(sizeDefault.Height * dpiScale));
                            }

                            //先处理按照原本界面缩放，长宽比例不变缩放后仍然超出可见区的最小窗口大小
                            if (minSizeDefault.Width >= maxScreenWSize1_00 || minSizeDefault.Height >= maxScreenHSize1_00)
                            {
                                //按照设计默认大小的比率进行缩小，使所有部件正好能够显示出来
                                maximalCanFitScale = Math.Min(maxScreenWSize1_00 / minSizeDefault.Width, maxScreenHSize1_00 / minSizeDefault.Height);

                                //缩小后的最小大小比率
                                minSizeDefault = new Size((int)(minSizeDefault.Width * maximalCanFitScale), (int)(minSizeDefault.Height * maximalCanFitScale));
                                sizeDefault = minSizeDefault;
                            }
                            //再处理设计的界面缩放，长宽比例不变缩放后仍然超出可见区的可见窗口大小
                            else if (sizeDefault.Width >= maxScreenWSize1_00 || sizeDefault.Height >= maxScreenHSize1_00)
                            {
                                //按照设计默认大小的比率进行缩小，使所有部件正好能够显示出来
                                maximalCanFitScale = Math.Min(maxScreenWSize1_00 / sizeDefault.Width, maxScreenHSize1_00 / sizeDefault.Height);

                                //缩小后的最小大小比率
                                minSizeDefault = new Size((int)(minSizeDefault.Width * maximalCanFitScale), (int)(minSizeDefault.Height * maximalCanFitScale));
                                sizeDefault = new Size((int)(sizeDefault.Width * maximalCanFitScale), (int)(sizeDefault.Height * maximalCanFitScale));
                            }

                            minSize = minSizeDefault;
                            size = sizeDefault;

                            if (showCenter)
                            {
                                //屏幕居中
                                location = new Point(workingArea.Left + (workingArea.Width - size.Width) / 2, workingArea.Top + (workingArea.Height - size.Height) / 2);
                            }
                            else
                            {
                                //位置保持
                                var windowLeftTop = workingArea.Location;
                                var windowRightBottom = new Point(workingArea.Right - size.Width, workingArea.Bottom - size.Height);
                                location = new Point(Math.Min(Math.Max(location.X, windowLeftTop.X), windowRightBottom.X), Math.Min(Math.Max(location.Y, windowLeftTop.Y), windowRightBottom.Y));
                            }

                            // The combined factor, e.g. 1.6467 when no overflow shrink was needed.
                            return dpiScale * maximalCanFitScale;
                        }
                    default:
                        break;
                }
                return 1.0;
            }
            finally
            {
                // Runs on every return, on the break path and on exceptions, so partly computed
                // values are still applied.
                form.MinimumSize = minSize;
                placement.NormalPosition.Size = size;
                placement.NormalPosition.Location = location;
                if (hasPositioned)
                {
                    // The placement is written back only when it was read, so its Length and other
                    // fields are valid.
                    NativeMethods.SetWindowPlacement(form.Handle, ref placement);
                }
            }
        }

        /// <summary>
        /// Hides object.ToString only when called as Resolution.ToString(); at 144 DPI it gives
        /// "144.0--1.5, 144.0--1.5".
        /// </summary>
        public new static string ToString()
        {
            return $"{DpiX.ToString("0.0")}--{ScaleX.ToString("0.0")}, {DpiY.ToString("0.0")}--{ScaleY.ToString("0.0")}";
        }
    }
}
