using System;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// A helper class for storing intermediate values during reads.
    /// </summary>
    public class FieldWithValueExtractor : FieldBase
    {
        public IValuesExtractor ValueExtractor { get; private set; }
        public int Index { get; private set; }
        public FieldBase Field { get; private set; }
        /// <summary>
        /// The wrapped field is kept by reference, not copied. This instance's own FieldBase
        /// settings stay at their defaults.
        /// </summary>
        public FieldWithValueExtractor(FieldBase fld, IValuesExtractor ve, int index)
        {
            this.ValueExtractor = ve;
            this.Index = index;
            this.Field = fld;
        }
    }
}
