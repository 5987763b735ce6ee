/*
 * Orders items by Range.CompareTo alone and never consults AddressFamily.
 */
using System.Collections.Generic;

namespace AlreLor.Net
{
    public class IPRangeItemComparer : IComparer<IPRangeItem>
    {
        public int Compare(IPRangeItem x, IPRangeItem y)
        {
            return x.Range.CompareTo(y.Range);
        }
    }
}
