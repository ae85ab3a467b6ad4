using System;
using System.Collections.Generic;
using System.Linq;

namespace Unme.Common
{
    public static class SequenceUtility
    {
        /// <summary>
        /// The size elements of source that start at startIndex.
        /// </summary>
        public static IEnumerable<T> Slice<T>(this IEnumerable<T> source, int startIndex, int size)
        {
            return source.Skip(startIndex).Take(size);
        }
    }

    public static class DisposableUtility
    {
        /// <summary>
        /// Disposes item, if any, and sets it to null.
        /// </summary>
        public static void Dispose<T>(ref T item) where T : class, IDisposable
        {
            if (item != null)
            {
                item.Dispose();
                item = null;
            }
        }
    }
}
