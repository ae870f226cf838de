/*
 * Scales an image to the current display DPI and memoizes each result by source image and target
 * size, so repeated requests return the same scaled Image. A private value-type pair serves as the
 * dictionary key.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.Utility;

namespace RenraRix.Util.Extension
{
    internal static class ImageExt
    {
        private static readonly Dictionary<Tuple<Image, Size>, Image> ScaledImageCache =
            new Dictionary<Tuple<Image, Size>, Image>();

        /// <summary>
        /// Key equality compares both parts with their default comparers; the hash mixes them with
        /// 397 and XOR, and under unchecked any overflow wraps instead of throwing.
        /// </summary>
        private struct Tuple<T1, T2> : IEquatable<Tuple<T1, T2>>
        {
            public T1 Item1 { get; private set; }
            public T2 Item2 { get; private set; }

            public Tuple(T1 item1, T2 item2) : this()
            {
                Item1 = item1;
                Item2 = item2;
            }

            public bool Equals(Tuple<T1, T2> other)
            {
                return EqualityComparer<T1>.Default.Equals(Item1, other.Item1) &&
                       EqualityComparer<T2>.Default.Equals(Item2, other.Item2);
            }

            public override bool Equals(object obj)
            {
                if (ReferenceEquals(null, obj)) return false;
                return obj is Tuple<T1, T2> && Equals((Tuple<T1, T2>) obj);
            }

            public override int GetHashCode()
            {
                unchecked
                {
                    return (EqualityComparer<T1>.Default.GetHashCode(Item1) * 397) ^
                           EqualityComparer<T2>.Default.GetHashCode(Item2);
                }
            }

            public static bool operator ==(Tuple<T1, T2> left, Tuple<T1, T2> right)
            {
                return left.Equals(right);
            }

            public static bool operator !=(Tuple<T1, T2> left, Tuple<T1, T2> right)
            {
                return !left.Equals(right);
            }
        }

        /// <summary>
        /// Synchronized on a static method locks on the type, so concurrent callers cannot race on
        /// the shared cache.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public static Image GetScaledImage(this Image image, bool force = false)
        {
            // Without force, images are treated as drawn for a 2x scale, so they come back
            // unchanged when no scaling is active or both axes are already at 2.
            if (image == null
                || !force && (!DpiEx.Scaled || DpiEx.ScaleX.ApproxEquals(2) && DpiEx.ScaleY.ApproxEquals(2)))
            {
                return image;
            }

            // Example: a 100x100 image at ScaleX and ScaleY 1.5 becomes 75x75 unforced (100*1.5/2)
            // and 150x150 forced; fractions round up.
            var divisor = force ? 1 : 2;
            var size = Size.Ceiling(new SizeF(image.Width*DpiEx.ScaleX/divisor, image.Height*DpiEx.ScaleY/divisor));
            var key = new Tuple<Image, Size>(image, size);

            if (!ScaledImageCache.ContainsKey(key))
            {
                ScaledImageCache[key] = image.ScaleImage(size, ImageLayout.Zoom, InterpolationMode.HighQualityBicubic);
            }

            return ScaledImageCache[key];
        }
    }
}
