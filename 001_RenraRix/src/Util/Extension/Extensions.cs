/*
 * Helpers that wrap a string in double quotes, optionally behind an Explorer-style "/select,"
 * prefix, and that cut a sequence into fixed-size arrays.
 */
using System.Collections.Generic;
using System.Linq;

namespace RenraRix.Util.Extension
{
    public static class Extensions
    {
        public static string ToQuotes(this string str)
        {
            return ToQuotes(str, false);
        }

        public static string ToQuotes(this string str, bool select)
        {
            // Example: ToQuotes(@"C:\a b", true) gives /select,"C:\a b".
            return string.Format("{2}{0}{1}{0}", '\"', str, select ? "/select," : string.Empty);
        }

        public static IEnumerable<TSource[]> GroupByEvery<TSource>(this IEnumerable<TSource> source, int count)
        {
            if (source == null)
                throw new System.ArgumentNullException("source");
            if (count <= 0)
                throw new System.ArgumentOutOfRangeException("count");

            int i = 0;
            // A fresh array is made after each yield, so callers may keep earlier groups; the last
            // partial group is trimmed, so five items by 2 give [a,b], [c,d], [e].
            TSource[] group = new TSource[count];

            foreach (TSource item in source)
            {
                group[i++] = item;
                if (i == count)
                {
                    yield return group;

                    i = 0;
                    group = new TSource[count];
                }
            }
            if (i > 0)
                yield return group.Take(i).ToArray();
        }
    }
}
