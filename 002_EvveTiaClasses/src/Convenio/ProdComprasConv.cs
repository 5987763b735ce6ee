/*
 * Holds one product line of an agreement purchase: authorization, member, product, description,
 * unit price and quantity. The attribute gives the Historico.. database prefix for persistence,
 * and DataContract with DataMember on every property makes all of them part of the serialized
 * form.
 */
using DalviZa;
using DalviZa.Db;

namespace EvveTia.Classes.Convenio
{
        [DataBase(NOME = "Historico..")]
    
    [global::System.Runtime.Serialization.DataContractAttribute()]
        public class ProdComprasConv
        {
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public long Autorizacao { get; set; }
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public int CodPessoa { get; set; }
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public int CodProduto { get; set; }
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public string Descricao { get; set; }
            /// <summary>
            /// Float precision, unlike the decimal and double values used for purchase and invoice
            /// amounts.
            /// </summary>
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public float PrecoUnitario { get; set; }
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public int Quant { get; set; }
            [global::System.Runtime.Serialization.DataMemberAttribute()]
            public string AnteDuplicacao { get; set; }

            
            
        
        }
    
}
