using System;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>Presents one record (set by SetObject) as a row of typed fields.</summary>
    public interface IValuesExtractor
    {
        void Init();
        void SetObject(object o);
        int GetFieldCount();
        int GetFieldIndex(string name);
        string GetFieldCaption(int index);
        Type GetFieldType(int index);
        object GetValue(int index);
    }
}
