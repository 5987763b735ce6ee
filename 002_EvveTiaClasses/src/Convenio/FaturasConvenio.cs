/*
 * Maps one row of the DETNEW FaturasConvenio invoice table and runs invoice operations on the
 * purchase rows in Historico..ComprasConvenio. Purchases move through status letters: FecharFatura
 * turns 'A' into 'F' and then into 'P' with an invoice number and due date, CancelarFatura turns
 * 'P' back into 'A', and the settling methods set 'B'. An invoice is linked to its entries in
 * DETNEW..ContasAReceber by the key "invoice;agreement" with CentroCusto 4, and every method that
 * touches those entries builds the same key. A shortfall is carried forward as a new invoice
 * (BaixarFatura) or as new 'A' purchase rows, one per store, with Terminal 99 and one installment.
 * The per-member methods finish with ComprasConvenio.AtualizaSaldoConveniado, and failures in the
 * interest and receivable steps are caught and ignored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using System.Data;
using EvveTia.Classes.Config;
using DalviZa.Db;
using DalviZa.Util;
using DalviZa;
using System.Data.SqlClient;


namespace EvveTia.Classes.Convenio
{
    [DataBase(NOME = "DETNEW..")]
    public class FaturasConvenio
    {
        /// <summary>
        /// CodFatura is marked as the key column; Gravar fills it before insert.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodFatura { get; set; }
        public int CodConvenio { get; set; }
        public int CodPessoa { get; set; }
        public double Valor { get; set; }
        public string Descricao { get; set; }
        public string Status { get; set; }
        public DateTime Data { get; set; }

        /// <summary>
        /// The next code is the current maximum plus one: a maximum of 41 gives 42. The code is
        /// also written into the passed object, so the caller's instance now carries the new key.
        /// BaixarFatura relies on this when it reuses its object.
        /// </summary>
        private int Gravar(FaturasConvenio Fat)
        {
            
             int Codigo = Convert.ToInt32(Gerenciador.MaxValue(Fat, "CodFatura")) + 1;

             Fat.CodFatura = Codigo;

             DbHelper db = new DbHelper();
             db.ExecuteNonQueryObjeto(Fat, eTipoPersistencia.INSERIR);

            return Codigo;
        }
        /// <summary>
        /// The invoice is loaded before anything is deleted because its CodConvenio is needed
        /// afterwards to build the receivable key. The order is: purchases 'P' back to 'A', then
        /// the invoice row is deleted, then the receivable entry is deleted.
        /// </summary>
        public void CancelarFatura(int Codigo)
        {
            DataBaseHelper dbhelper = new DataBaseHelper();
            dbhelper.LimparParametros();
            FaturasConvenio Fat = new FaturasConvenio();
            List<object> Valores = new List<object>() { Codigo };

            Fat = Gerenciador.Find<FaturasConvenio>(new StringBuilder("SELECT cast( CodFatura as int) as CodFatura,CodConvenio,CodPessoa,Descricao,Valor,Status,Data FROM FaturasConvenio "), new StringBuilder("CodFatura "), Valores);



            // Only purchases still in 'P' are reopened; items on this invoice that are already
            // settled ('B') keep their status and invoice number.
            dbhelper.ExecuteNonQuery("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='A' WHERE Fatura ='" + Codigo.ToString() + "' AND Status='P'");
            dbhelper.ExecuteNonQuery("DELETE FROM FaturasConvenio WHere CodFatura =" + Codigo.ToString());

            try
            {
                // The key "invoice;agreement" matches the value FecharFatura writes into ChaveNfe.
                // An error here is swallowed after the purchase update and invoice delete have
                // already run.
                dbhelper.ExecuteNonQuery("DELETE FROM DETNEW..ContasAReceber Where CentroCusto ='4' and ChaveNfe ='" + Fat.CodFatura.ToString() + ";" + Fat.CodConvenio.ToString() + "'");
            }
            catch
            {

            }
        }
        /// <summary>
        /// Marks every purchase on the invoice settled, whatever its status, and updates the
        /// invoice row to the amount paid. Any difference becomes a new pending invoice. Example:
        /// invoice 500, paid 350 gives the row 350 with status 'B' and a new invoice of 150. The
        /// method returns the invoice's purchase rows, with the installment shown as "2 de 3".
        /// </summary>
        public DataTable BaixarFatura(int Codigo, double Valor)
        {
            DbHelper helper = new DbHelper();
            FaturasConvenio Fat = new FaturasConvenio();
            List<object> Valores = new List<object>() { Codigo };

            Fat = Gerenciador.Find<FaturasConvenio>(new StringBuilder("SELECT cast( CodFatura as int) as CodFatura,CodConvenio,CodPessoa,Descricao,Valor,Status,Data FROM FaturasConvenio "), new StringBuilder("CodFatura "), Valores);


            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='B',DataBaixa = getdate() WHERE Fatura ='" + Codigo.ToString() + "' "));

            // The invoice row is overwritten with the paid amount and marked settled; the value it
            // had before is kept in ValorFatura.
            double ValorFatura = Fat.Valor;
            Fat.Valor = Valor;
            Fat.Status = "B";
            helper.ExecuteNonQueryObjeto(Fat, eTipoPersistencia.ATUALIZAR);

            // The invoice's earlier value is compared with the paid amount, and any unpaid
            // difference is written as a new invoice.
            if (ValorFatura != Valor)
            {
                // Fat is reused for the difference invoice; Gravar overwrites its CodFatura with a
                // new code, while CodConvenio stays the same.
                Fat.Status = "P";
                Fat.Descricao = "Diferença Fat. " + Codigo.ToString();
                Fat.Valor = (ValorFatura - Valor);
                Gravar(Fat);
            }


            try
            {
                // The receivable key is built from Codigo, the invoice that was settled, not from
                // the difference invoice just written; Fat.CodConvenio is still the original
                // agreement.
                helper.ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..ContasAReceber Set Status ='B' Where CentroCusto ='4' and ChaveNfe ='" + Codigo.ToString() + ";" + Fat.CodConvenio.ToString() + "'"));

            }
            catch
            {
            }
            return new DbHelper().GetDataTable(DbHelper.CriarComando(String.Format("Select CodPessoa,CodEmpresa,Terminal,Registro,autorizacao,data,CAST(parcela as varchar) + ' de '+ cast(TotParc as varchar) as parcela, valor,status from Historico..ComprasConvenio where Fatura ='{0}'", Codigo)));
        }
        /// <summary>
        /// Closes the open purchases of an agreement's members up to the end of DataFechar into one
        /// new invoice. It then creates one receivable entry per store and returns the pending
        /// items. The steps depend on their order: mark 'F', sum 'F', write the invoice, then move
        /// 'F' to 'P' with the new number and due date.
        /// </summary>
        public IDataReader FecharFatura(int Empresa, DateTime DataFechar)
        {
            DataBaseHelper dbhelper = new DataBaseHelper();
            dbhelper.LimparParametros();
            FaturasConvenio Fat = new FaturasConvenio();

            // The time 23:59:59, read under DATEFORMAT dmy, includes every purchase made on the
            // closing day itself.
            dbhelper.ExecuteNonQuery("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='F' WHERE CodPessoa IN(SELECT CodPessoa From detnew..Conveniados Where CodConvenio =" + Empresa.ToString() + ") AND Status In ('A') And Data <= '" + DataFechar.ToString("dd/MM/yyyy 23:59:59") + "'");
            Fat.CodConvenio = Empresa;
            Fat.CodPessoa = 999;
            Fat.Status = "P";
            Fat.Data = DateTime.Now;
            // The total takes every 'F' row of the agreement's members, without a date filter.
            // COALESCE gives 0 when nothing was closed, and the invoice is still written with that
            // value.
            Fat.Valor = Convert.ToDouble(DAL.ExecuteScalar(AcessoDados.CommandSql.Select("SET DATEFORMAT dmy;Select COALESCE(SUM(valor),0) from Historico..ComprasConvenio where CodPessoa IN(SELECT CodPessoa From Conveniados Where CodConvenio =" + Empresa.ToString() + ") AND Status ='F' ")));

            Fat.CodFatura = Gravar(Fat);

            DateTime vencimento = Convenio.GetDataProximoVencimento(Empresa);
            // Only rows still in 'F' are attached, the same rows that were summed above, so the
            // invoice value equals the sum of its items.
            dbhelper.ExecuteNonQuery("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='P',Fatura ='" + Fat.CodFatura.ToString() + "',DataVencimento='" + vencimento.ToString("dd/MM/yyyy") + "' WHERE CodPessoa IN(SELECT CodPessoa From Conveniados Where CodConvenio =" + Empresa.ToString() + ") AND Status ='F' ");
            Convenio.Atualizar(Convert.ToString(Empresa));
            try
            {
                // The agreement's own person code becomes CodFornecedor on each receivable entry.
                int ClientePrinc = Convert.ToInt32(EvveTia.Classes.AcessoDados.DAL.ExecuteScalar(EvveTia.Classes.AcessoDados.CommandSql.Select("Select CodPessoa from DETNEW..Convenio where CodConvenio =" + Empresa.ToString())));

                // Groups the new invoice's items by store. If store 1 holds 300 and store 2 holds
                // 200, two receivable entries of 300 and 200 follow.
                IDataReader Reder = EvveTia.Classes.AcessoDados.DAL.GetDataReader(EvveTia.Classes.AcessoDados.CommandSql.Select("select CodEmpresa as Loja,sum(valor) as Valor from historico..comprasconvenio where fatura =" + Fat.CodFatura.ToString()
                    + " AND CodPessoa in( SELECT CODPESSOA FROM DETNEW..Conveniados WHERE Conveniados.CodConvenio = " + Empresa.ToString() + ") "
                    + " group by CodEmpresa "));

                while (Reder.Read())
                {
                    int LojaEmpresa = Convert.ToInt32(Reder.GetValue(0));
                    double Valor = Convert.ToDouble(Reder.GetValue(1));
                    // Each store gets NumeroLanc equal to its own maximum plus one, status 'A',
                    // CentroCusto 4, and "invoice;agreement" in both NumeroDuplicata and ChaveNfe;
                    // CancelarFatura and BaixarFatura look the entry up by that key.
                    dbhelper.ExecuteNonQuery("SET DATEFORMAT DMY;insert into DETNEW..ContasAReceber(NumeroLanc,CodEmpresa,CodFornecedor,DataLancamento,DataVencimento, ValorTotal,Desconto,ValorLiquido,Status,NumParc,CentroCusto,Compensada,NumeroDuplicata,ChaveNfe) "
                                                                 + " values((select COALESCE(MAX(numerolanc),0)+1 from DETNEW..ContasAReceber where CodEmpresa = " + LojaEmpresa.ToString() + ")," + LojaEmpresa.ToString() + "," + ClientePrinc.ToString() + ",'" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + "','" + vencimento.ToString("dd/MM/yyyy 00:00:00") + "', " + EvveTia.Classes.Geral.Geral.FormatarPrecoSQL(Valor) + ",0," + EvveTia.Classes.Geral.Geral.FormatarPrecoSQL(Valor) + ",'A',1,4,0,'" + Fat.CodFatura.ToString() + ";" + Empresa.ToString() + "','" + Fat.CodFatura.ToString() + ";" + Empresa.ToString() + "') ");
                                                                 
                }
            }
            catch
            {
            }

            // The filter is status 'P' and the date, not this invoice number, so items still
            // pending from earlier invoices of the agreement are listed too, ordered by store and
            // member.
            return  EvveTia.Classes.AcessoDados.DAL.GetDataReader(EvveTia.Classes.AcessoDados.CommandSql.Select("Select CodPessoa,CodEmpresa,Terminal,Registro,autorizacao,data,CAST(parcela as varchar) + ' de '+ cast(TotParc as varchar) as parcela, valor,'Pendente' as status from Historico..ComprasConvenio where CodPessoa IN(SELECT CodPessoa From Conveniados Where CodConvenio =" + Empresa.ToString()
                                                                       + ") AND Status ='P' And Data <= '" + DataFechar.ToString("dd/MM/yyyy 23:59:59") + "' order by codempresa,codpessoa"));
        }
        /// <summary>
        /// Lists, for one agreement, each member's total of 'A' or 'P' items on the given invoice.
        /// Members whose total is zero are dropped by the outer Valor&gt;0 filter, and the result
        /// is sorted by name.
        /// </summary>
        public DataTable BuscaFatCliente(int Empresa, int CodFatura)
        {
            return new DbHelper().GetDataTable(DbHelper.CriarComando("SELECT * FROM (select Pessoa.CodPessoa,Pessoa.Nome,( Select COALESCE(sum(Valor),0)as Valor from Historico..ComprasConvenio "
                                                                 + " where Status in('A','P') and ComprasConvenio.CodPessoa= Pessoa.CodPessoa and Fatura =" + CodFatura.ToString() + ") as Valor "
                                                                 + "  from Conveniados "
                                                                 + "   inner join Pessoa  "
                                                                 + "  on Pessoa.CodPessoa = Conveniados.CodPessoa "
                                                                 + "   where CodConvenio =" + Empresa.ToString()
                                                                 + ") as Res Where Valor>0  "
                                                                 + "  order by Nome" ));
        }
        /// <summary>
        /// Settles a chosen set of one member's items and books any unpaid remainder as a new open
        /// purchase. Autorizacoes is a comma list of quoted keys. If it contains "|" followed by
        /// the member code, each key is matched as invoice|person. Otherwise each key is matched as
        /// authorization|installment. Example: for member 57, "'120|57'" selects the items of
        /// invoice 120, while "'9001|1','9001|2'" selects two installments of authorization 9001.
        /// </summary>
        public DataTable FecharFaturaAvulsa(int CodiConv, string Autorizacoes, double Valor, bool CalculaJuro = true, double ValorComJuro = 0)
        {
            DbHelper db = new DbHelper();
            FaturasConvenio Fat = new FaturasConvenio();
            double Juros = 0;
            DateTime Datafecha = DateTime.Now;
             // When this setting is "1", a remainder purchase is dated and due at the latest
             // purchase date among the selected items instead of now.
             bool GravaData = ConfiguracaoGeral.W_AUTORIZACAO_DATA_COMPRA == "1";

             bool UsaAutorizacao = Autorizacoes.Contains("|" + CodiConv.ToString());

             List<string> ValoresAut = ListaAutorizacoes(Autorizacoes);
             // Builds placeholder names in list order, "@Aut0,@Aut1" for two keys; ComAutorizacoes
             // must later add the values from the same list.
             string ParamAut = String.Join(",", ValoresAut.Select((v, i) => "@Aut" + i.ToString()));

            #region Pega o saldo Devedor

            try
            {
                // Interest per item is value × days overdue × (rate/30/100): 100 with 10 days at a
                // rate of 3 gives 100 × 10 × 0.001 = 1.00. A failed query leaves it at 0.
                Juros = Convert.ToDouble(new DbHelper().ExecuteScalar(ComAutorizacoes(DbHelper.CriarComando("SET DATEFORMAT DMY;Select CAST(SUM(valor *( DATEDIFF(day,datavencimento,'" + System.DateTime.Now.ToString("dd/MM/yyyy") + "') * CAST(((COALESCE(taxajuros,0)/30)/100)as numeric(18,8)))) as numeric(18,2)) from Historico..ComprasConvenio "
                                                                                         + " inner join DETNEW..Conveniados on Conveniados.CodPessoa = ComprasConvenio.CodPessoa "
                                                                                         + " inner join DETNEW..Convenio on Convenio.CodConvenio = Conveniados.CodConvenio "
                                                                                         + " WHERE ComprasConvenio.CodPessoa =" + CodiConv.ToString() + " AND ComprasConvenio.Status IN('A','P') "
                                                                                         + " And " + (UsaAutorizacao ? " cast(Fatura as varchar)+'|' + cast(ComprasConvenio.CodPessoa as varchar) " : " cast(autorizacao as varchar)+'|' + cast(parcela as varchar) ") + " IN(" + ParamAut + ")"), ValoresAut)));
            }
            catch
            {

            }

            // The balance is read while the items are still 'A' or 'P'; after the update below it
            // would sum to 0.
            double SaldoDevedor = Convert.ToDouble(new DbHelper().ExecuteScalar(ComAutorizacoes(DbHelper.CriarComando("SELECT COALESCE(SUM(Valor),0) FROM Historico..ComprasConvenio WHERE CodPessoa =" + CodiConv.ToString() + " AND Status IN('A','P') And " + (UsaAutorizacao ? " cast(Fatura as varchar)+'|' + cast(CodPessoa as varchar) " : " cast(autorizacao as varchar)+'|' + cast(parcela as varchar) ") + " IN(" + ParamAut + ")"), ValoresAut)));

            #endregion

            db.ExecuteNonQuery(ComAutorizacoes(DbHelper.CriarComando("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='B',DataBaixa = getdate() WHERE CodPessoa =" + CodiConv.ToString() + " AND Status IN('A','P') And " + (UsaAutorizacao ? " cast(Fatura as varchar)+'|' + cast(CodPessoa as varchar) " : " cast(autorizacao as varchar)+'|' + cast(parcela as varchar) ") + "IN(" + ParamAut + ")"), ValoresAut));

            // A positive ValorComJuro replaces the computed balance, so the comparison below uses
            // the caller's total.
            if (ValorComJuro > 0)
                SaldoDevedor = ValorComJuro;

            // Read after the update, so it returns the selected rows now in 'B'; selected rows
            // that were already 'B' before are included too.
            DataTable Dt = new DbHelper().GetDataTable(ComAutorizacoes(DbHelper.CriarComando("SET DATEFORMAT dmy;Select CodPessoa,CodEmpresa,Terminal,Registro,autorizacao,data,CAST(parcela as varchar) + ' de '+ cast(TotParc as varchar) as parcela, valor,status from Historico..ComprasConvenio where CodPessoa =" + CodiConv.ToString() + " AND Status ='B' And " + (UsaAutorizacao ? " cast(Fatura as varchar)+'|' + cast(CodPessoa as varchar) " : " cast(autorizacao as varchar)+'|' + cast(parcela as varchar) ") + " IN(" + ParamAut + ")"), ValoresAut));

            // Both amounts are formatted to two decimals before comparing, so 99.999 and 100.00
            // count as equal and create no remainder.
            if (Extension.ToDouble(Valor.ToString("F")) != Extension.ToDouble(SaldoDevedor.ToString("F")))
            {
                // The member's agreement is needed for its due-date rule.
                String CodCConveniado = Convert.ToString(new DbHelper().ExecuteScalar(DbHelper.CriarComando("select Conveniados.CodConvenio from DETNEW..Conveniados "
                                                                                                        + " Where Conveniados.CodPessoa =" + CodiConv.ToString())));

                Double TaxaJuros = Convert.ToDouble(new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select coalesce(taxajuros,0.00) from DETNEW..Convenio WHERE CodConvenio =" + CodCConveniado)));
                if (!CalculaJuro)
                    TaxaJuros = 0;

                // A positive difference is the unpaid part: a balance of 250 with 200 paid gives
                // 50, written as a new 'A' purchase. A negative difference writes nothing.
                Double Dif = SaldoDevedor - Valor;
                DateTime venc = DateTime.Now;
                try
                {
                    venc = Convenio.GetDataProximoVencimento(Convert.ToInt32(CodCConveniado));

                    // The latest-date lookup matches keys as authorization|installment, whichever
                    // matching form was used above.
                    if (GravaData)
                    {
                        venc = Convert.ToDateTime(db.ExecuteScalar(
                            ComAutorizacoes(DbHelper.CriarComando("select MAX(coalesce(Data, getdate() )) from Historico..comprasconvenio "
                                                 + " where cast(autorizacao as varchar)+'|' + cast(parcela as varchar) in ( " + ParamAut + " )"), ValoresAut)));
                    }
                    


                }
                catch
                {
                    // A failure in either the due-date or the latest-date lookup falls back to the
                    // current time.
                    venc = DateTime.Now;
                }
                if (Dif > 0)
                {


                    // The remainder is booked under the store number that the DALConvenio
                    // constructor placed in GerenciadorStatico, with its value rounded through
                    // two-decimal text.
                    ComprasConvenio Compra = new ComprasConvenio()
                    {
                        Autorizacao = ComprasConvenio.ProxAutorizacao(),
                        Data = GravaData ? venc : System.DateTime.Now,
                        DataVencimento = venc,
                        CodPessoa = CodiConv,
                        CodEmpresa = GerenciadorStatico.NumeroLoja,
                        Terminal = 99,
                        Parcela = 1,
                        TotParc = 1,
                        Status = "A",
                        Valor = Convert.ToDecimal(Dif.ToString("F"))
                    };
                    Compra.Loja = Compra.CodEmpresa;

                    

                    db.ExecuteNonQueryObjeto(Compra, eTipoPersistencia.INSERIR);


                  } 
                }

            // Runs whether or not a remainder was written, so the member balance reflects the
            // settled items.
            ComprasConvenio.AtualizaSaldoConveniado(CodiConv);
            return Dt;

         
        }
        /// <summary>
        /// Splits the list on commas, trims each key, strips one pair of surrounding single quotes
        /// and turns doubled quotes into one. Empty keys are skipped: " '12|1' , '13|2' ," gives
        /// ["12|1", "13|2"].
        /// </summary>
        private static List<string> ListaAutorizacoes(string Autorizacoes)
        {
            List<string> Valores = new List<string>();
            foreach (string Item in Autorizacoes.Split(','))
            {
                string Valor = Item.Trim();
                if (Valor.Length >= 2 && Valor.StartsWith("'") && Valor.EndsWith("'"))
                    Valor = Valor.Substring(1, Valor.Length - 2).Replace("''", "'");
                if (Valor.Length > 0)
                    Valores.Add(Valor);
            }
            return Valores;
        }
        private static T ComAutorizacoes<T>(T Comando, List<string> Valores) where T : IDbCommand
        {
            for (int i = 0; i < Valores.Count; i++)
            {
                var Parametro = Comando.CreateParameter();
                Parametro.ParameterName = "@Aut" + i.ToString();
                Parametro.Value = Valores[i];
                Comando.Parameters.Add(Parametro);
            }
            return Comando;
        }
        /// <summary>
        /// Settles one member's open and pending items on an invoice. If the amount paid differs
        /// from ValorAtul, the remainder plus one period of the agreement's rate is split across
        /// stores. Example: ValorAtul 200, paid 150, rate 2 gives 50 × 1.02 = 51. A store holding
        /// 120 (60.00%) gets 30.60 and a store holding 80 (40.00%) gets 20.40.
        /// </summary>
        public void FecharFaturaCliente(int CodiConv, int CodFatura, double ValorAtul, double Valor, DateTime DataFecha)
        {
            DbHelper db = new DbHelper();

            double Juros = 0;

            try
            {
                // Interest here is measured up to DataFecha instead of today; a failed query
                // leaves it at 0.
                Juros = Convert.ToDouble(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SET DATEFORMAT DMY;Select CAST(SUM(valor *( DATEDIFF(day,datavencimento,'" + DataFecha.ToString("dd/MM/yyyy") + "') * CAST(((COALESCE(taxajuros,0)/30)/100)as numeric(18,8)))) as numeric(18,2)) from Historico..ComprasConvenio "
                                                                                         + " inner join DETNEW..Conveniados on Conveniados.CodPessoa = ComprasConvenio.CodPessoa "
                                                                                         + " inner join DETNEW..Convenio on Convenio.CodConvenio = Conveniados.CodConvenio "
                                                                                         + " WHERE ComprasConvenio.CodPessoa =" + CodiConv.ToString() + " AND ComprasConvenio.Status IN('A','P') "
                                                                                         + " And Fatura =" + CodFatura.ToString())));

            }
            catch
            {

            }

            db.ExecuteNonQuery(DbHelper.CriarComando("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='B' WHERE CodPessoa =" + CodiConv.ToString() + " AND Status IN('A','P') And Fatura =" + CodFatura.ToString()));

            if (Valor != ValorAtul)
            {
                String CodCConveniado = Convert.ToString(new DbHelper().ExecuteScalar(DbHelper.CriarComando("select Conveniados.CodConvenio from DETNEW..Conveniados "
                                                                                                       + " Where Conveniados.CodPessoa =" + CodiConv.ToString())));

                Double TaxaJuros = Convert.ToDouble(new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select coalesce(taxajuros,0.00) from DETNEW..Convenio WHERE CodConvenio =" + CodCConveniado)));



                // Runs after the settle, so each store's share covers all of the member's items on
                // the invoice whatever their status. ValorAtul is written with a dot decimal so
                // SQL reads it as a number.
                IDataReader Rr = new DbHelper().GetDataReader(DbHelper.CriarComando("SET DATEFORMAT dmy;select CodEmpresa,SUM(Valor) as TotalLoja,cast(SUM((valor / " + ValorAtul.ToString("F").Replace(",", ".") + ")*100) as numeric(18,2)) as Perc from Historico..comprasconvenio WHERE CodPessoa =" + CodiConv.ToString() +
                                                                                     " And Fatura =" + CodFatura.ToString() + " group by CodEmpresa"));

                Double Dif = (ValorAtul - Valor) * (1 + (TaxaJuros / 100));

                Conveniados con = new Conveniados();
                // The member record supplies the agreement code for the due date.
                con = con.Buscar(CodiConv);

                DateTime venc = DateTime.Now;
                try
                {
                    venc = Convenio.GetDataProximoVencimento(con.CodConvenio);
                }
                catch
                {
                    venc = DateTime.Now;
                }

                while (Rr.Read())
                {
                    ComprasConvenio Compra = new ComprasConvenio()
                    {
                        Autorizacao = ComprasConvenio.ProxAutorizacao(),
                        Data = DataFecha,
                        DataVencimento = venc,
                        CodPessoa = CodiConv,
                        CodEmpresa = Convert.ToInt32(Rr.GetValue(0)),
                        Status = "A",
                        Terminal = 99,
                        Parcela = 1,
                        TotParc = 1,
                        Valor = Convert.ToDecimal(((Dif) * (Convert.ToDouble(Rr.GetValue(2)) / 100)).ToString("F"))
                    };
                    // Loja mirrors CodEmpresa, as in FecharFaturaAvulsa.
                    Compra.Loja = Compra.CodEmpresa;

                    db.ExecuteNonQueryObjeto(Compra, eTipoPersistencia.INSERIR);
                }
            }
            ComprasConvenio.AtualizaSaldoConveniado(CodiConv);
        }
        /// <summary>
        /// Reopens one member's items on an invoice and replaces them with fresh open purchases,
        /// one per store, carrying the total plus a flat charge at the agreement rate. Example: 300
        /// open at a rate of 2 gives 6, so 306 is split by each store's share.
        /// </summary>
        public void ReabrirFaturaCliente(int CodiConv, int CodFatura, DateTime Data)
        {
            DbHelper db = new DbHelper();

            double Juros = 0;

            try
            {
                // This charge is value × rate/100, with no day count, unlike the closing methods.
                Juros = Convert.ToDouble(new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select CAST(SUM(valor * (COALESCE(taxajuros,0)/100)) as numeric(18,8)) from Historico..ComprasConvenio "
                                                                                         + " inner join DETNEW..Conveniados on Conveniados.CodPessoa = ComprasConvenio.CodPessoa "
                                                                                         + " inner join DETNEW..Convenio on Convenio.CodConvenio = Conveniados.CodConvenio "
                                                                                         + " WHERE ComprasConvenio.CodPessoa =" + CodiConv.ToString() + " AND ComprasConvenio.Status IN('A','P') "
                                                                                         + " And Fatura =" + CodFatura.ToString())));

            }
            catch
            {

            }

            // Pending items become open, so the sum below counts both kinds.
            db.ExecuteNonQuery(DbHelper.CriarComando("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='A' WHERE CodPessoa =" + CodiConv.ToString() + " AND Status IN('A','P') And Fatura =" + CodFatura.ToString()));

            Double Valor = Convert.ToDouble(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE(SUM(Valor),0) FROM Historico..ComprasConvenio WHERE CodPessoa =" + CodiConv.ToString() + " AND Status ='A' And Fatura =" + CodFatura.ToString())));
            // Each store's share is taken from the reopened items only, read before they are
            // settled; when none were reopened no rows are returned.
            IDataReader Rr = new DbHelper().GetDataTable(DbHelper.CriarComando("SET DATEFORMAT dmy;select CodEmpresa,SUM(Valor) as TotalLoja,cast(SUM((valor / " + Valor.ToString("F").Replace(",", ".") + ")*100) as numeric(18,2)) as Perc from Historico..comprasconvenio WHERE CodPessoa =" + CodiConv.ToString()
                                                                                                         + " AND Status ='A' And Fatura =" + CodFatura.ToString() + " group by CodEmpresa")).CreateDataReader();
            // The share rows are already held in memory by the DataTable, so this settle does not
            // change what the loop below reads.
            db.ExecuteNonQuery(DbHelper.CriarComando("SET DATEFORMAT dmy;UPDATE Historico..ComprasConvenio SET Status ='B' WHERE CodPessoa =" + CodiConv.ToString() + " AND Status IN('A','P') And Fatura =" + CodFatura.ToString()));
            double Dif = Valor + Juros;

            Conveniados con = new Conveniados();
            con = con.Buscar(CodiConv);

            DateTime venc = DateTime.Now;
            try
            {
                venc = Convenio.GetDataProximoVencimento(con.CodConvenio);
            }
            catch
            {
                venc = DateTime.Now;
            }

            while (Rr.Read())
            {


                // Loja is set to 0 here, while the closing methods copy the store number into it.
                ComprasConvenio Compra = new ComprasConvenio()
                {
                    Autorizacao = ComprasConvenio.ProxAutorizacao(),
                    Data = Data,
                    DataVencimento = venc,
                    CodPessoa = CodiConv,
                    CodEmpresa = Convert.ToInt32(Rr.GetValue(0)),
                    Loja = 0,
                    Status = "A",
                    Terminal = 99,
                    Parcela = 1,

                    TotParc = 1,
                    Valor = Convert.ToDecimal((Dif * (Convert.ToDouble(Rr.GetValue(2)) / 100)).ToString("F"))
                };

                db.ExecuteNonQueryObjeto(Compra, eTipoPersistencia.INSERIR);
            }
            ComprasConvenio.AtualizaSaldoConveniado(CodiConv);
        }

        /// <summary>
        /// Returns an agreement's invoices that are not yet settled ('B'), oldest first.
        /// </summary>
        public IDataReader Buscar(int CodEmpresa)
        {
            return new DbHelper().GetDataReader(DbHelper.CriarComando("Select CodFatura,CodConvenio,CodPessoa,Descricao,Valor,Status,Data "
                                                                    + " FROM FaturasConvenio where CodConvenio =" + CodEmpresa.ToString() + " AND Status <>'B' order by Data "));
        }
        /// <summary>
        /// Per-store totals of one invoice within an agreement, grouped the same way FecharFatura
        /// groups them when it creates receivable entries. A null CodFat is sent as DBNull.
        /// </summary>
        public IDataReader FaturaLoja(int CodEmpresa, String CodFat)
        {
            var Comando = DbHelper.CriarComando("select CodEmpresa as Loja,sum(valor) as Valor from historico..comprasconvenio where fatura = @CodFat"
                + " AND CodPessoa in( SELECT CODPESSOA FROM DETNEW..Conveniados WHERE Conveniados.CodConvenio = " + CodEmpresa.ToString() + ") "
                + " group by CodEmpresa ");
            var Parametro = Comando.CreateParameter();
            Parametro.ParameterName = "@CodFat";
            Parametro.Value = (object)CodFat ?? DBNull.Value;
            Comando.Parameters.Add(Parametro);
            return new DbHelper().GetDataReader(Comando);
        }

    }

  
}
