/*
 * Stores and reads, through DAL, the destination notes kept per company in the NFeDestinadas
 * table. GravarNFeDestinadas queues an insert for each received note not yet stored, and then the
 * company's last-NSU update, in one command list. UpdateNFeDestinadas later rewrites only the
 * cSitNFe situation of notes matched by company, key and NSU. ConsultaNSU returns the NSUs of
 * recent notes, and Consulta builds a report table that joins each note with finished entry
 * invoices and with its latest event. Rows are identified by CodEmpresa, chNFe and NSU together,
 * and every value reaches SQL as a parameter.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using static EvveTia.Geral;


namespace EvveTia.Classes.Notas.NFE {
    /// <summary>
    /// Adds CodigoProduto to the resConsDest fields; the static methods take plain resConsDest
    /// lists, not this type.
    /// </summary>
    public class NFeDestinadas : resConsDest {
        public int CodigoProduto { get; set; }

        //Grava as notas destinadas (Nfes localizadas na Receita onde a empresa em questão é a destinatária)
        public static void GravarNFeDestinadas(List<resConsDest> lstNFDest, int codEmpresa, string ultimoNSU) {
            List<IDbCommand> lstCmd = new List<IDbCommand>();
            IDbCommand cmd = null;
            StringBuilder sb = new StringBuilder();
            // One placeholder per column; the parameter names added in the loop must match these
            // one for one.
            sb.Append(@"Insert Into SoldarenNew..NFeDestinadas ");
            sb.Append("(CodEmpresa,NSU,chNFe,CNPJ,");
            sb.Append("xNome,IE,dEmi,tpNF,vNF, ");
            sb.Append("digVal,dhRecbto,cSitNFe,cSitConf) ");

            sb.Append("Values ");
            sb.Append("(");
            sb.Append("@CodEmpresa,@NSU,@chNFe,@CNPJ,");
            sb.Append("@xNome,@IE,@dEmi,@tpNF,@vNF, ");
            sb.Append("@digVal,@dhRecbto,@cSitNFe,@cSitConf ");
            sb.Append(")");

            // Counts stored rows with the same company, key and NSU; a count above zero skips the
            // note, so running again over the same list adds nothing.
            StringBuilder sbVerificaNota = new StringBuilder();
            sbVerificaNota.Append("Select Isnull(Count(*),0) ");
            sbVerificaNota.Append("From SoldarenNew..NFeDestinadas ");
            sbVerificaNota.Append("Where CodEmpresa = @codEmpresa ");
            sbVerificaNota.Append("And chNFe = @chNFe ");
            sbVerificaNota.Append("And NSU = @NSU ");

            // The check sees only rows already in the table, because the queued inserts run after
            // the loop; two equal entries in one list both pass it.
            foreach (resConsDest dest in lstNFDest) {
                cmd = DAL.ObjectCommand(sbVerificaNota.ToString());
                cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
                cmd.Parameters.Add(DAL.ObjectParameter("@chNFe", dest.chNFe));
                cmd.Parameters.Add(DAL.ObjectParameter("@NSU", dest.NSU));
                int teste = Convert.ToInt32(DAL.ExecuteScalar(cmd));

                if (teste == 0) {
                    cmd = DAL.ObjectCommand(sb.ToString());
                    cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
                    cmd.Parameters.Add(DAL.ObjectParameter("@NSU", dest.NSU));
                    cmd.Parameters.Add(DAL.ObjectParameter("@chNFe", dest.chNFe));
                    cmd.Parameters.Add(DAL.ObjectParameter("@CNPJ", dest.CNPJ));
                    cmd.Parameters.Add(DAL.ObjectParameter("@xNome", dest.xNome));
                    cmd.Parameters.Add(DAL.ObjectParameter("@IE", dest.IE));
                    cmd.Parameters.Add(DAL.ObjectParameter("@dEmi", dest.dEmi));
                    cmd.Parameters.Add(DAL.ObjectParameter("@tpNF", dest.tpNF));
                    cmd.Parameters.Add(DAL.ObjectParameter("@vNF", dest.vNF));
                    cmd.Parameters.Add(DAL.ObjectParameter("@digVal", dest.digVal));
                    cmd.Parameters.Add(DAL.ObjectParameter("@dhRecbto", dest.dhRecbto));
                    cmd.Parameters.Add(DAL.ObjectParameter("@cSitNFe", dest.cSitNFe));
                    cmd.Parameters.Add(DAL.ObjectParameter("@cSitConf", dest.cSitConf));
                    // A note with a null or empty CNPJ is not inserted: its key goes to
                    // Message.Show and the built command is dropped.
                    if (string.IsNullOrEmpty(dest.CNPJ)) {
                      Message.Show(dest.chNFe);  
                    }
                    else {
                      lstCmd.Add(cmd);
                    }
                }
            }

            // Appended after all inserts and added even when none was queued, so the stored last
            // NSU is set to ultimoNSU on every call.
            lstCmd.Add(EmpresaNf.UpdateNFeDestUltNSU(codEmpresa, ultimoNSU));
            // Runs the inserts in list order, then the NSU update, in a single ExecuteListCommand
            // call.
            DAL.ExecuteListCommand(lstCmd, false);
        }

        //Atualiza a situação de uma nota consultada
        public static void UpdateNFeDestinadas(List<resConsDest> lstNFDest, int codEmpresa) {
            List<IDbCommand> lstCmd = new List<IDbCommand>();
            IDbCommand cmd = null;
            StringBuilder sb = new StringBuilder();
            // Only cSitNFe changes; cSitConf and the other columns keep their inserted values.
            sb.Append("Update SoldarenNew..NFeDestinadas Set ");
            sb.Append("cSitNFe = @cSitNFe ");
            sb.Append("Where CodEmpresa = @codEmpresa ");
            sb.Append("And chNFe = @chNFe ");
            sb.Append("And NSU = @NSU ");

            // One update per note; a note not yet stored matches no row and changes nothing.
            foreach (resConsDest dest in lstNFDest) {
                cmd = DAL.ObjectCommand(sb.ToString());
                cmd.Parameters.Add(DAL.ObjectParameter("@cSitNFe", dest.cSitNFe));
                cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
                cmd.Parameters.Add(DAL.ObjectParameter("@chNFe", dest.chNFe));
                cmd.Parameters.Add(DAL.ObjectParameter("@NSU", dest.NSU));
                lstCmd.Add(cmd);
            }

            DAL.ExecuteListCommand(lstCmd, false);
        }

        //Consulta as notas já salvas no banco de dados
        public static List<string> ConsultaNSU(int codEmpresa) {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select NSU ");
            sb.Append("From SoldarenNew..NFeDestinadas ");
            sb.Append("Where CodEmpresa = @codEmpresa ");
            // Keeps only notes emitted from one day before the database's current time onward.
            sb.Append("And dEmi >= DateAdd(day,-1,GetDate()) ");
            // NSU is read as text with GetString, so the cast gives numeric order: for 9 and 10,
            // text order descending puts 9 first, the cast puts 10 first.
            sb.Append("order by cast(NSU as bigint) desc ");

            IDbCommand cmd = DAL.ObjectCommand(sb.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));

            List<string> ret = new List<string>();
            using (IDataReader dr = DAL.GetDataReader(cmd)) {
                // A null reader leaves the list empty instead of failing on Read.
                if (dr != null) {
                    while (dr.Read()) {
                        ret.Add(dr.GetString(0));
                    }
                }
            }            

            return ret;
        }

      /// <summary>
      /// Returns one row per note of the company emitted in the range, with the stored codes turned
      /// into labels.
      /// </summary>
      public static DataTable Consulta(int codEmpresa, DateTime dataInicial, DateTime dataFinal) {
        StringBuilder sb = new StringBuilder();
        sb.Append("Select  ");
        sb.Append("ND.chNFe,Upper(ND.xNome)xNome,ND.dEmi,ND.dhRecbto,ND.vNF, ");
        sb.Append("Case ");
        // StatusEntrada is 'Sim' only when tpNF is '1' and a matching NFEntradaCab row with Status
        // 'F' exists, because that filter sits in the join; other tpNF values give an empty
        // string.
        sb.Append("  When ND.tpNF = '1' And NC.Status is null then 'Não' ");
        sb.Append("  When ND.tpNF = '1' And NC.Status is not null then 'Sim' ");
        sb.Append("  else '' ");
        sb.Append("End StatusEntrada, ");
        sb.Append("Case ");
        sb.Append("  When ND.tpNF = '0' then 'Entrada' ");
        sb.Append("  else 'Saída' ");
        sb.Append("End tpNF, ");
        // The listed codes have no Else, so any other cSitNFe or cSitConf value comes out null.
        sb.Append("Case ");
        sb.Append("  When ND.cSitNFe = '1' Then 'Autorizada' ");
        sb.Append("  When ND.cSitNFe = '2' Then 'Denegada' ");
        sb.Append("  When ND.cSitNFe = '3' Then 'Cancelada' ");
        sb.Append("End cSitNFe, ");
        sb.Append("Case ");
        sb.Append("  When ND.cSitConf = '0' Then 'Sem Manif.Dest' ");
        sb.Append("  When ND.cSitConf = '1' Then 'Confirmada Operação' ");
        sb.Append("  When ND.cSitConf = '2' Then 'Desconhecida' ");
        sb.Append("  When ND.cSitConf = '3' Then 'Operação não Realizada' ");
        sb.Append("  When ND.cSitConf = '4' Then 'Ciência' ");
        sb.Append("End cSitConf, ");
        sb.Append("Case ");
        sb.Append("  When ND.tpNF = '1' then 'Venda' ");
        sb.Append("  else 'Devolução' ");
        sb.Append("End NatOperacao, ");
        // SQL Substring is 1-based, so this takes characters 26 to 34 of the key; the bigint cast
        // drops leading zeros, turning '000001234' into 1234.
        sb.Append("cast(Substring(chNFe,26,9)as bigint)NumNF, ");
        sb.Append("Case ");
        sb.Append("  When EV.CodEvento is null Then 'Sem Manif.Dest' ");
        sb.Append("  When EV.CodEvento = 210200 Then 'Conf.Operação' ");
        sb.Append("  When EV.CodEvento = 210210 Then 'Ciência Operação' ");
        sb.Append("  When EV.CodEvento = 210220 Then 'Desconh.Operação' ");
        sb.Append("  When EV.CodEvento = 210240 Then 'Oper não Realizada' ");
        sb.Append("End ManifDest ");

        sb.Append("From SoldarenNew..NFeDestinadas ND ");

        sb.Append("Left Join SoldarenNew..NFEntradaCab NC "); 
        sb.Append("ON ND.CodEmpresa = NC.CodEmpresa ");
        sb.Append("And ND.chNFe = NC.ChaveNFe ");
        sb.Append("And NC.Status = 'F' ");

        // For each ChaveNFe the inner query finds the latest DataHoraRecEvento and joins back to
        // get that event's CodEvento; a note with no event shows 'Sem Manif.Dest'. Two events that
        // share the latest time both match, giving one report row each.
        sb.Append("Left Join ");
        sb.Append("( ");
        sb.Append("  select ");
        sb.Append("  Tmp.DataEvento, ");
        sb.Append("  Tmp.ChaveNFe, ");
        sb.Append("  EV.CodEvento ");
        sb.Append("  From ");
        sb.Append("  (  ");
        sb.Append("      Select ");
        sb.Append("      Max(DataHoraRecEvento)DataEvento,  ");
        sb.Append("      ChaveNFe ");
        sb.Append("      from NFeEventos EV ");
        sb.Append("      Group By ChaveNFe ");
        sb.Append("  )Tmp ");
        sb.Append("  Inner Join NFeEventos EV ");
        sb.Append("  On Tmp.ChaveNFe = EV.ChaveNFe ");
        sb.Append("  And Tmp.DataEvento = EV.DataHoraRecEvento ");
        sb.Append(")EV ");
        sb.Append("On ND.chNFe = EV.ChaveNFe ");

        sb.Append("Where ND.CodEmpresa = @codEmpresa ");
        // Between includes both ends, so a dataFinal at midnight leaves out notes emitted later
        // that day.
        sb.Append("And ND.dEmi Between @dataInicial And @dataFinal ");

        IDbCommand cmd = DAL.ObjectCommand(sb.ToString());
        cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
        cmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
        cmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

        return DAL.GetDataTable(cmd);
      }
    }
}
