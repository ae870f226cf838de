/*
 * Shared WinForms helpers: a 12-pixel default font, one lazily made instance per type, a locked
 * append-only log, a tolerance compare, the screen scale against 96 DPI, and shell32 imports.
 * DpiEx reads the DPI once, on first use, and divides it by 96, so 1.0 means unscaled. Scaled
 * relies on MathUtils to tell exactly 1 from a float that is only close to it.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Zenvitor.Infrastructure
{
    public static class GlobalFonts
    {
        /// <summary>
        /// The 12 is in pixels, not points.
        /// </summary>
        public static readonly Font Font12 = new Font(SystemFonts.DefaultFont.FontFamily, 12f, GraphicsUnit.Pixel);
    }
}

namespace Zenvitor.Infrastructure.SystemEx
{
    /// <summary>
    /// One shared instance of T.
    /// </summary>
    public static class Singleton<T> where T : new()
    {
        /// <summary>
        /// Made when the class for that T is first touched; each closed type runs its own
        /// initializer, so Singleton&lt;A&gt; and Singleton&lt;B&gt; hold separate instances.
        /// </summary>
        public static T Instance { get; } = new T();
    }
}

namespace Zenvitor.Infrastructure.Utility
{
    public enum ControlState
    {
        Normal,
        Hover,
        Pressed
    }

    /// <summary>
    /// Writes warnings, errors and notes with their time to the log file, one line each.
    /// </summary>
    public static class Log
    {
        /// <summary>
        /// Serializes appends, so lines from different threads do not interleave in the file.
        /// </summary>
        private static readonly object Lock = new object();

        /// <summary>
        /// Settable, so it can be pointed elsewhere before the first write.
        /// </summary>
        public static string LogFile { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName, "app.log");

        private static void Write(string level, object message)
        {
            try
            {
                lock (Lock)
                {
                    // Created on every write, because LogFile may have been changed to a folder
                    // that does not exist yet.
                    Directory.CreateDirectory(Path.GetDirectoryName(LogFile));
                    // Newlines in the message become " | ", so each entry stays on one line;
                    // "a\r\nb" on Windows is written as "a | b". Convert.ToString turns null into
                    // an empty string, and any failure to write is dropped, so logging never
                    // throws to the caller.
                    File.AppendAllText(LogFile, string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}{3}", DateTime.Now, level, Convert.ToString(message).Replace(Environment.NewLine, " | "), Environment.NewLine));
                }
            }
            catch
            {
            }
        }

        public static void W(object message)
        {
            Write("W", message);
        }

        public static void E(object message)
        {
            Write("E", message);
        }

        public static void I(object message)
        {
            Write("I", message);
        }
    }

    public static class MathUtils
    {
        public static bool ApproxEquals(double a, double b)
        {
            // The tolerance is an absolute 1e-6, so 1.0000001 equals 1 but 1.00001 does not.
            return Math.Abs(a - b) < 1e-6;
        }
    }

    /// <summary>
    /// The screen's scale against 96 DPI.
    /// </summary>
    public static class DpiEx
    {
        public enum ScaleXY
        {
            X,
            Y
        }

        /// <summary>
        /// Measured once, through the graphics of a 1×1 bitmap; if that throws, 96 DPI is assumed,
        /// which gives a scale of 1.
        /// </summary>
        private static readonly Lazy<SizeF> Dpi = new Lazy<SizeF>(() =>
        {
            try
            {
                using (var graphics = Graphics.FromImage(new Bitmap(1, 1)))
                {
                    return new SizeF(graphics.DpiX, graphics.DpiY);
                }
            }
            catch
            {
                return new SizeF(96f, 96f);
            }
        });

        public static float ScaleX
        {
            // For example, 144 DPI gives 1.5.
            get { return Dpi.Value.Width / 96f; }
        }

        public static float ScaleY
        {
            get { return Dpi.Value.Height / 96f; }
        }

        public static bool Scaled
        {
            get { return !MathUtils.ApproxEquals(ScaleX, 1) || !MathUtils.ApproxEquals(ScaleY, 1); }
        }

        public static float GetScaledValue(float value, ScaleXY xy)
        {
            // For example, 10 on the X axis at 144 DPI returns 15.
            return value * (xy == ScaleXY.X ? ScaleX : ScaleY);
        }
    }
}

namespace Zenvitor.Infrastructure.NativeMethod
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// shell32 imports (Windows only).
    /// </summary>
    public static class NativeMethods
    {
        public enum OpenFolderAndSelectItems : uint
        {
            Default = 0
        }

        [DllImport("shell32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr ILCreateFromPath(string path);

        [DllImport("shell32.dll")]
        public static extern int SHOpenFolderAndSelectItems(IntPtr pidlFolder, uint cidl, IntPtr[] apidl, OpenFolderAndSelectItems flags);
    }
}
