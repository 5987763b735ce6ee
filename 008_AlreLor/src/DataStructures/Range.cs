using System;

namespace AlreLor.DataStructures
{
    /// <summary>An inclusive range [From, To].</summary>
    public class Range<T> : IComparable<Range<T>> where T : IComparable<T>
    {
        public Range(T from, T to) { From = from; To = to; }

        public T From { get; set; }
        public T To { get; set; }

        /// <summary>Orders by From, then by To.</summary>
        public int CompareTo(Range<T> other)
        {
            int c = From.CompareTo(other.From);
            return c != 0 ? c : To.CompareTo(other.To);
        }

        public override bool Equals(object obj) => obj is Range<T> r && CompareTo(r) == 0;

        public override int GetHashCode() => (From.GetHashCode() * 397) ^ To.GetHashCode();
    }

    /// <summary>An item that covers a range of T.</summary>
    public interface IRangeProvider<T> where T : IComparable<T>
    {
        Range<T> Range { get; }
    }
}
