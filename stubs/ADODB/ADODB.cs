// Stands in for the ADODB COM interop (ADO Recordset): an in-memory record set with the members that
// the callers use.
using System;
using System.Collections.Generic;

namespace ADODB
{
    public enum DataTypeEnum { adVarChar = 200, adInteger = 3, adDouble = 5 }
    public enum FieldAttributeEnum { adFldUnspecified = -1 }
    public enum CursorTypeEnum { adOpenUnspecified = -1 }
    public enum LockTypeEnum { adLockUnspecified = -1 }

    public class Field
    {
        internal Field(Recordset rs, string name) { this.rs = rs; Name = name; }
        private readonly Recordset rs;
        public string Name { get; }
        public object Value
        {
            get => rs.Atual[rs.Fields.IndexOf(this)];
            set => rs.Atual[rs.Fields.IndexOf(this)] = value;
        }
    }

    public class Fields : List<Field>
    {
        private readonly Recordset rs;
        internal Fields(Recordset rs) { this.rs = rs; }
        /// <summary>
        /// Type, size and attributes are dropped here, while ADO keeps them on the field.
        /// </summary>
        public void Append(string name, DataTypeEnum type, int definedSize, FieldAttributeEnum attrib, object fieldValue) => Add(new Field(rs, name));
    }

    public class Recordset
    {
        private readonly List<object[]> linhas = new List<object[]>();
        private int posicao = -1;
        public Recordset() { Fields = new Fields(this); }
        public Fields Fields { get; }
        internal object[] Atual => linhas[posicao];
        /// <summary>
        /// Open ignores its arguments, unlike ADO, which fills the recordset from its source.
        /// </summary>
        public void Open(object source, object activeConnection, CursorTypeEnum cursorType, LockTypeEnum lockType, int options) { }
        public void AddNew(object fieldList, object values) { linhas.Add(new object[Fields.Count]); posicao = linhas.Count - 1; }
    }
}
