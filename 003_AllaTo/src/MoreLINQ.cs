using System;
using System.Collections.Generic;
using System.Linq;

namespace AllaTo
{
    /// <summary>Sequence helpers that the part's list matching rests on.</summary>
    public static class MoreLINQ
    {
        /// <summary>The item at index, or the last item when the list is shorter (the default value when it is empty).</summary>
        public static T ElementAtOrLast<T>(this IEnumerable<T> source, int index)
        {
            var list = source as IList<T> ?? source.ToList();
            return list.Count == 0 ? default : list[Math.Min(Math.Max(index, 0), list.Count - 1)];
        }

        /// <summary>Drops items equal to the one before them.</summary>
        public static IEnumerable<T> ConsecutiveDistict<T>(this IEnumerable<T> source) => source.ConsecutiveDistictBy(x => x);

        public static IEnumerable<T> ConsecutiveDistictBy<T, TKey>(this IEnumerable<T> source, Func<T, TKey> key)
        {
            bool first = true;
            TKey last = default;
            foreach (var item in source)
            {
                var k = key(item);
                if (first || !EqualityComparer<TKey>.Default.Equals(k, last)) yield return item;
                first = false;
                last = k;
            }
        }
    }
}
