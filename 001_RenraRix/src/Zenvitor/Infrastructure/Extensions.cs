/*
 * Extension helpers for strings, arrays, images and Windows Forms controls. Most are independent
 * one-liners; the stateful one is FullScreen, whose weak table holds each form's border, state and
 * bounds between entering and leaving full screen. The invoke helpers run a delegate directly when
 * already on the control's thread, and otherwise queue it or wait for it there.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Zenvitor.Infrastructure.Utility;

namespace Zenvitor.Infrastructure.Extension
{
    public static class Extensions
    {
        /// <summary>
        /// Casts to the anonymous type of the sample.
        /// </summary>
        public static T CastTo<T>(this object obj, T sample)
        {
            // Only the compile-time type of sample matters; the cast throws InvalidCastException
            // unless obj is an instance of that same anonymous type from the same assembly.
            return (T)obj;
        }

        /// <summary>
        /// Copies the folder with all its files and subfolders into destDir, overwriting.
        /// </summary>
        public static void Copy(this string srcDir, string destDir)
        {
            Directory.CreateDirectory(destDir);
            // Files in destDir that srcDir lacks are left alone; only same-named files are
            // overwritten.
            foreach (var file in Directory.GetFiles(srcDir))
            {
                File.Copy(file, Path.Combine(destDir, Path.GetFileName(file)), true);
            }
            foreach (var dir in Directory.GetDirectories(srcDir))
            {
                dir.Copy(Path.Combine(destDir, Path.GetFileName(dir)));
            }
        }

        public static T ToEnum<T>(this string value) where T : struct
        {
            // Case-insensitive, so "open" parses as Open; an unknown name throws
            // ArgumentException.
            return (T)Enum.Parse(typeof(T), value, true);
        }

        public static T[] AddTail<T>(this T[] array, T item)
        {
            // Builds a new array on each call, so the original is unchanged, and a null array
            // gives a one-element array.
            return (array ?? new T[0]).Concat(new[] { item }).ToArray();
        }

        public static bool InArray(this string value, string[] array)
        {
            // A null array throws ArgumentNullException.
            return array.Contains(value);
        }

        public static void ForEach<T>(this IEnumerable<T> source, Action<T> action)
        {
            foreach (var item in source)
            {
                action(item);
            }
        }

        public static void BeginInvokeIfRequired(this Control control, Delegate method, params object[] args)
        {
            // From another thread the call is queued and returns at once, so its result and
            // exceptions never reach the caller; on the UI thread it runs at once, and
            // DynamicInvoke wraps any exception in TargetInvocationException.
            if (control.InvokeRequired)
            {
                control.BeginInvoke(method, args);
            }
            else
            {
                method.DynamicInvoke(args);
            }
        }

        public static object InvokeIfRequired(this Control control, Delegate method, params object[] args)
        {
            // Invoke blocks until the UI thread has run the delegate, then returns its result.
            return control.InvokeRequired ? control.Invoke(method, args) : method.DynamicInvoke(args);
        }

        public static void OpenUrl(this string url)
        {
            try
            {
                // Only web and mail links go to the shell, never a program or a file.
                Uri uri;
                if (Uri.TryCreate(url, UriKind.Absolute, out uri) && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps || uri.Scheme == Uri.UriSchemeMailto))
                {
                    Process.Start(url);
                }
            }
            catch (Exception ex)
            {
                // Shell failures, such as having no default browser, are logged as warnings, not
                // thrown.
                Log.W(ex);
            }
        }

        /// <summary>
        /// A new image of the size; Zoom keeps the aspect ratio and centres, others stretch.
        /// </summary>
        public static Image ScaleImage(this Image image, Size size, ImageLayout layout, InterpolationMode mode)
        {
            var bounds = new Rectangle(Point.Empty, size);
            if (layout == ImageLayout.Zoom)
            {
                // The smaller ratio fits both sides: a 400x200 image into 100x100 scales by 0.25
                // to 100x50 and is drawn at y 25.
                double ratio = Math.Min(size.Width * 1.0 / image.Width, size.Height * 1.0 / image.Height);
                var scaled = new Size((int)Math.Round(image.Width * ratio), (int)Math.Round(image.Height * ratio));
                bounds = new Rectangle((size.Width - scaled.Width) / 2, (size.Height - scaled.Height) / 2, scaled.Width, scaled.Height);
            }
            // A new bitmap that the caller owns and must dispose; any margins left by Zoom stay
            // transparent.
            var result = new Bitmap(size.Width, size.Height);
            using (var graphics = Graphics.FromImage(result))
            {
                graphics.InterpolationMode = mode;
                graphics.DrawImage(image, bounds);
            }
            return result;
        }

        /// <summary>
        /// A copy with its opacity set to alpha of 255.
        /// </summary>
        public static Image AlphaImage(this Image image, float alpha)
        {
            if (image == null)
            {
                return null;
            }
            var result = new Bitmap(image.Width, image.Height);
            using (var graphics = Graphics.FromImage(result))
            using (var attributes = new ImageAttributes())
            {
                // Matrix33 scales each pixel's alpha, so alpha 128 gives about half of the source
                // opacity.
                attributes.SetColorMatrix(new ColorMatrix { Matrix33 = alpha / 255f });
                graphics.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
            }
            return result;
        }

        public static int GetScaledValue(this int value)
        {
            // The horizontal DPI factor is used for both overloads, and the int result is
            // truncated, not rounded.
            return (int)DpiEx.GetScaledValue(value, DpiEx.ScaleXY.X);
        }

        public static float GetScaledValue(this float value)
        {
            return DpiEx.GetScaledValue(value, DpiEx.ScaleXY.X);
        }

        public static bool ApproxEquals(this float value, float other)
        {
            return MathUtils.ApproxEquals(value, other);
        }

        /// <summary>
        /// Weak keys let a closed form be collected along with its saved look; an entry exists only
        /// while the form is in full screen.
        /// </summary>
        private static readonly ConditionalWeakTable<Form, Tuple<FormBorderStyle, FormWindowState, Rectangle>> Restore =
            new ConditionalWeakTable<Form, Tuple<FormBorderStyle, FormWindowState, Rectangle>>();

        /// <summary>
        /// Fills the screen without a border, or with isRestore puts back the border, state and
        /// bounds it had before.
        /// </summary>
        public static void FullScreen(this Form form, bool isRestore)
        {
            Tuple<FormBorderStyle, FormWindowState, Rectangle> saved;
            if (isRestore)
            {
                if (Restore.TryGetValue(form, out saved))
                {
                    // Removed first, so a second restore does nothing.
                    Restore.Remove(form);
                    form.FormBorderStyle = saved.Item1;
                    form.WindowState = saved.Item2;
                    form.Bounds = saved.Item3;
                }
                return;
            }
            // Saved only on the first entry, so calling again while in full screen keeps the
            // original look rather than the borderless one.
            if (!Restore.TryGetValue(form, out saved))
            {
                Restore.Add(form, Tuple.Create(form.FormBorderStyle, form.WindowState, form.Bounds));
            }
            // Set to Normal first, since a maximized window does not take new bounds as its shown
            // size.
            form.WindowState = FormWindowState.Normal;
            form.FormBorderStyle = FormBorderStyle.None;
            // Covers the whole screen that holds most of the form, taskbar included, unlike
            // WorkingArea.
            form.Bounds = Screen.FromControl(form).Bounds;
        }
    }
}

namespace Zenvitor.Infrastructure.FastReflection
{
    using System.Reflection;

    public static class FastReflectionExtensions
    {
        /// <summary>
        /// Plain reflection GetValue; pass null as obj for a static member.
        /// </summary>
        public static object FastGetValue(this FieldInfo field, object obj)
        {
            return field.GetValue(obj);
        }

        public static object FastGetValue(this PropertyInfo property, object obj)
        {
            return property.GetValue(obj, null);
        }
    }
}
