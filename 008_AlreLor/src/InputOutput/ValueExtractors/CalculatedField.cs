using System;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// A class that represents a value that is calculated from another object.
    /// </summary>
    public class CalculatedField : FieldBase
    {
        public Func<IValuesExtractor, object, object> Calculate { get; private set; }

        public CalculatedField(
            string name,
            Type ReturnT,
            Func<IValuesExtractor, object, Object> calc)
        {
            // The caption defaults to the name. Converter stays null and trimming stays at the
            // base defaults.
            this.FieldName = name;
            this.Calculate = calc;
            this.FieldName = name;
            this.FieldType = ReturnT;
            this.FieldCaption = name;
        }
    }
}
