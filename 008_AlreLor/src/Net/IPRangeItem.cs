/*
 * Pairs a range of two BigInteger bounds with an AddressFamily and gives the pair value equality.
 * Two items match only when they have the same runtime type, the same family and equal ranges, and
 * the == and != operators follow that same rule.
 */
using System;
using System.Net.Sockets;
using System.Numerics;
using AlreLor.DataStructures;

namespace AlreLor.Net
{
    public class IPRangeItem : IRangeProvider<BigInteger>
    {
        public IPRangeItem(BigInteger a,BigInteger b, AddressFamily AddressFamily)
        {
            Range = new Range<BigInteger>(a, b);
            this.AddressFamily = AddressFamily;
        }

        public AddressFamily AddressFamily { get; set; }
        public Range<BigInteger> Range { get; set; }

        public override string ToString()
        {
            // The "G" format writes the family as its enum name, so the output looks like
            // "InterNetwork (10 - 20)".
            return string.Format("{0} ({1} - {2})", AddressFamily.ToString("G"), Range.From, Range.To);
        }

        protected bool Equals(IPRangeItem other)
        {
            return AddressFamily.Equals(other.AddressFamily) && Range.Equals(other.Range);
        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            // An exact runtime type check stops an instance of a subclass from comparing equal to
            // a base instance.
            if (obj.GetType() != this.GetType()) return false;
            return Equals((IPRangeItem) obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                // The family's hash is multiplied by 397 and XORed with the range's hash, and
                // unchecked lets the multiplication wrap instead of throwing.
                return (AddressFamily.GetHashCode()*397) ^ Range.GetHashCode();
            }
        }

        public static bool operator ==(IPRangeItem left, IPRangeItem right)
        {
            // The static object.Equals returns true when both sides are null and false when only
            // one is. Otherwise it calls the override above.
            return Equals(left, right);
        }

        public static bool operator !=(IPRangeItem left, IPRangeItem right)
        {
            return !Equals(left, right);
        }
    }
}
