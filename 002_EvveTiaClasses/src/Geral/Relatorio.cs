/*
 * Builds a disconnected ADODB recordset with four text fields and one row of fixed values, meant
 * for report code that takes a Recordset, such as AbrirRel.
 */
using ADODB;
using System;

namespace EvveTia.Classes.Geral
{
    public static class Relatorio
    {
        public static void AbrirRel(Recordset DataSource)
        {
        }

        public static Recordset CriarRocordset()
        {
            var rs = new Recordset();
            rs.Fields.Append("Codigo", DataTypeEnum.adVarChar, 25, FieldAttributeEnum.adFldUnspecified, System.Type.Missing);
            rs.Fields.Append("DescricaoProduto", DataTypeEnum.adVarChar, 300, FieldAttributeEnum.adFldUnspecified, System.Type.Missing);
            rs.Fields.Append("DescApresentacao", DataTypeEnum.adVarChar, 25, FieldAttributeEnum.adFldUnspecified, System.Type.Missing);
            rs.Fields.Append("Preco", DataTypeEnum.adVarChar, 25, FieldAttributeEnum.adFldUnspecified, System.Type.Missing);
            // Opening with no source or connection creates an in-memory recordset. The fields have
            // to be appended before Open.
            rs.Open(System.Type.Missing, System.Type.Missing, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified, -1);
            rs.AddNew(System.Type.Missing, System.Type.Missing);
            // Fields are set by position in append order. Preco gets the text "0.1" because all
            // four columns are varchar.
            rs.Fields[0].Value = "123456";
            rs.Fields[1].Value = "TEste";
            rs.Fields[2].Value = "Teste";
            rs.Fields[3].Value = "0.1";
            return rs;
        }
    }
}
