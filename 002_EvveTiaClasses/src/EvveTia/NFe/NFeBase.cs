/*
 * Holds the data used to build an NF-e (settings, issuer, recipient, header, transport, items,
 * referenced notes and payment) and two static database routines for received NF-e records.
 * GravarNFeDestinadas checks each incoming record against the table and queues parameterized
 * commands for the new ones. It then appends an update of the company's last NSU and hands the
 * whole list to DbHelper in a single call. ConsultaDestinadas reads the stored records back for a
 * company and emission period and turns the stored codes into display labels.
 */
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Notas.NFE;
using DalviZa.Db;
using NFeLib.NFE.BaseNF.Informacoes.Identificacao;
using NFeLib.NFE.BaseNF.Informacoes.PagCobranca;
using NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe;
using NFref = NFeLib.NFE.BaseNF.Informacoes.Identificacao.NFref;
using System;
using System.Collections.Generic;
using System.Text;

namespace EvveTia.NFe
{
    [Serializable]
    public class NFeBase
    {
        #region Propriedades
        public NFeConfig ConfigNFe { get; set; }
        public EmpresaNf Emitente { get; set; }
        public Pessoa Destinatario { get; set; }
        public NFBaseCab NFeCab { get; set; }
        public NFeTransporte NFeTransporte { get; set; }
        public Pessoa Transportadora { get; set; }
        public IEnumerable<NFBaseItens> NFeItens { get; set; }
        public string NfeFinalidade { get; set; }
        public List<NFref> NfRef { get; set; }
        public string HoraEmissao { get; set; }
        public string ModNF { get; set; }
        public string FormaPgto { get; set; }
        public pag Pagamento { get; set; }
        #endregion

        /// <summary>
        /// Sets default values for ModNF and FormaPgto; HoraEmissao and Pagamento start null, so
        /// callers must assign them before using them.
        /// </summary>
        public NFeBase()
        {
            HoraEmissao = null;
            this.ModNF = "55";
            this.FormaPgto = "0";
            this.Pagamento = null;
        }

        #region Metodos Estaticos
        /// <summary>
        /// Existence checks run immediately, one query per item, but deletes and inserts are only
        /// queued and run at the end. Two items in the same list with the same key therefore both
        /// pass the check, and if the list runs in order only the last insert for that key remains.
        /// </summary>
        public static void GravarNFeDestinadas(List<resConsDest> lstNFDest, int codEmpresa, string ultimoNSU)
        {
            //Declaração do Builder que receberá o Insert Into
            StringBuilder sqlInsert = new StringBuilder();
            sqlInsert.Append("Insert Into SoldarenNew..NFeDestinadas ");
            sqlInsert.Append("(CodEmpresa,NSU,chNFe,CNPJ,");
            sqlInsert.Append("xNome,IE,dEmi,tpNF,vNF, ");
            sqlInsert.Append("digVal,dhRecbto,cSitNFe,cSitConf) ");
            sqlInsert.Append("Values ");
            sqlInsert.Append("(");
            sqlInsert.Append("@CodEmpresa,@NSU,@chNFe,@CNPJ,");
            sqlInsert.Append("@xNome,@IE,@dEmi,@tpNF,@vNF, ");
            sqlInsert.Append("@digVal,@dhRecbto,@cSitNFe,@cSitConf ");
            sqlInsert.Append(")");

            // Counts rows matching company, access key and NSU together, so a record stored under
            // another NSU is not treated as already present.
            StringBuilder sqlVerificaCadastro = new StringBuilder();
            sqlVerificaCadastro.Append("Select Isnull(Count(*),0) ");
            sqlVerificaCadastro.Append("From SoldarenNew..NFeDestinadas ");
            sqlVerificaCadastro.Append("Where CodEmpresa = @codEmpresa ");
            sqlVerificaCadastro.Append("And chNFe = @chNFe ");
            sqlVerificaCadastro.Append("And NSU = @NSU ");

            //Lista dos comandos a executar
            List<System.Data.IDbCommand> lstCommands = new List<System.Data.IDbCommand>();

            //Foreach que irá gravar uma a uma as NF-e Destinadas
            foreach (resConsDest item in lstNFDest)
            {
                // Verifica existencia de registro
                System.Data.IDbCommand cmdVerifCadastro = DbHelper.CriarComando(sqlVerificaCadastro.ToString(), 120, System.Data.CommandType.Text);
                cmdVerifCadastro.AddParametros("@codEmpresa", codEmpresa);
                cmdVerifCadastro.AddParametros("@chNFe", item.chNFe);
                cmdVerifCadastro.AddParametros("@NSU", item.NSU);
                int existeCadastro = Convert.ToInt32(new DbHelper().ExecuteScalar(cmdVerifCadastro));
                // A nonzero count means this exact key and NSU pair is already stored, so nothing
                // is queued for the item.
                if (existeCadastro != 0) continue;

                // Removes every stored row for this company and key before the insert, so that at
                // most one row per key is kept when the same key arrives again with a new NSU.
                System.Data.IDbCommand cmdDelete = DbHelper.CriarComando("delete from SoldarenNew..NFeDestinadas where CodEmpresa = @CodEmpresa and chNFe = @chNFe", 120, System.Data.CommandType.Text);
                cmdDelete.AddParametros("@CodEmpresa", codEmpresa);
                cmdDelete.AddParametros("@chNFe", item.chNFe);
                lstCommands.Add(cmdDelete);
                //Comando que receberá o Insert
                System.Data.IDbCommand cmdInsert = DbHelper.CriarComando(sqlInsert.ToString(), 120, System.Data.CommandType.Text);
                cmdInsert.AddParametros("@CodEmpresa", codEmpresa);
                cmdInsert.AddParametros("@NSU", item.NSU);
                cmdInsert.AddParametros("@chNFe", item.chNFe);
                cmdInsert.AddParametros("@CNPJ", item.CNPJ);
                cmdInsert.AddParametros("@xNome", item.xNome);
                cmdInsert.AddParametros("@IE", item.IE);
                cmdInsert.AddParametros("@dEmi", item.dEmi);
                cmdInsert.AddParametros("@tpNF", item.tpNF);
                cmdInsert.AddParametros("@vNF", item.vNF);
                cmdInsert.AddParametros("@digVal", item.digVal);
                cmdInsert.AddParametros("@dhRecbto", item.dhRecbto);
                cmdInsert.AddParametros("@cSitNFe", item.cSitNFe);
                cmdInsert.AddParametros("@cSitConf", item.cSitConf);

                // The insert is queued only when the record has a CNPJ.
                if (!String.IsNullOrEmpty(item.CNPJ))
                {
                    lstCommands.Add(cmdInsert);
                }
            }

            // The last-NSU update is added after all item commands and is queued even when
            // lstNFDest is empty, in which case it is the only command run.
            lstCommands.Add(EmpresaNf.UpdateNFeDestUltNSU(codEmpresa, ultimoNSU));

            new DbHelper().ExecuteNonQueryListaComandos(lstCommands, eTipoReplicacao.Manual, new int[] { codEmpresa }, true);
        }

        /// <summary>
        /// Between includes both dataInicial and dataFinal. StatusEntrada is filled only for tpNF
        /// '1': it reports whether an entry header with status 'F' exists for the same key. Because
        /// the status test is in the join condition, entries in any other status count as missing.
        /// NumNF takes the 9 characters starting at position 26 of the access key, positions 26 to
        /// 34, and casts them to bigint.
        /// </summary>
        public static System.Data.DataTable ConsultaDestinadas(int codEmpresa, DateTime dataInicial, DateTime dataFinal)
        {
            System.Data.IDbCommand cmCON = DbHelper.CriarComando(@"Select
	ND.chNFe
  , Upper(ND.xNome)xNome
  , ND.dEmi
  , ND.dhRecbto
  , ND.vNF
  , Case
		When ND.tpNF            = '1'
			And NC.Status is null
			then 'Não consta entrada'
		When ND.tpNF                = '1'
			And NC.Status is not null
			then 'Consta entrada'
			else ''
	End StatusEntrada
  , Case
		When ND.tpNF = '0'
			then 'Entrada'
			else 'Saída'
	End tpNF
  , Case
		When ND.cSitNFe = '1'
			Then 'Autorizada'
		When ND.cSitNFe = '2'
			Then 'Denegada'
		When ND.cSitNFe = '3'
			Then 'Cancelada'
	End cSitNFe
  , Case
		When ND.cSitConf = '0'
			Then 'Sem Manif.Dest'
		When ND.cSitConf = '1'
			Then 'Confirmada Operação'
		When ND.cSitConf = '2'
			Then 'Desconhecida'
		When ND.cSitConf = '3'
			Then 'Operação não Realizada'
		When ND.cSitConf = '4'
			Then 'Ciência'
	End cSitConf
  , Case
		When ND.tpNF = '1'
			then 'Venda'
			else 'Devolução'
	End                                 NatOperacao
  , cast(Substring(chNFe,26,9)as bigint)NumNF
 
From
	SoldarenNew..NFeDestinadas ND
	Left Join
		SoldarenNew..NFEntradaCab NC
		ON
			ND.CodEmpresa = NC.CodEmpresa
			And ND.chNFe  = NC.ChaveNFe
			And NC.Status = 'F'
Where
	ND.CodEmpresa = @codEmpresa
	And ND.dEmi Between @dataInicial And @dataFinal", 120, System.Data.CommandType.Text);

            cmCON.AddParametros("@codEmpresa", codEmpresa);
            cmCON.AddParametros("@dataInicial", dataInicial);
            cmCON.AddParametros("@dataFinal", dataFinal);

            return new DbHelper().GetDataTable(cmCON);
        }
        #endregion   
    }
}
