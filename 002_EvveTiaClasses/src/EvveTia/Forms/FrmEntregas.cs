/*
 * Manages delivery records: it lists them with their cupom items and payments, moves checked ones
 * through the status codes that RetornaDescStatus names, and prints receipts and per-operator
 * totals. Atualizar reloads dgEntregas from the status combo, the two date pickers and, in
 * operator mode, CodOperador. AtualizarGrids then fills the detail grids and labels for the
 * current row. Every bulk action walks the grid rows and acts only on those whose checkbox column
 * (index 10) is set, addressing each delivery by store number plus the Numero column (index 0),
 * and usually calls Atualizar afterwards. Printed text goes either to the calling form's
 * ImprimirRel method, found by reflection, or into the CAIXA..Impressoes table. The second
 * constructor's CodOperador and FrmChamou decide which of the two is used.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using EvveTia.Classes;
using System.Reflection;
using EvveTia.Classes.AcessoDados;
using Caixa = EvveTia.Classes.Caixa;
using EvveTia.Classes.Config;

namespace EvveTia.Forms
{
    public partial class FrmEntregas : DevComponents.DotNetBar.OfficeForm
    {
        /// <summary>
        /// Zero means no operator filter. A value above zero comes from the operator constructor;
        /// it restricts Atualizar to that operator, routes printing to FrmChamou and becomes the
        /// origin operator of a transfer.
        /// </summary>
        int CodOperador=0;
        int StatusExtra = 0;
        /// <summary>
        /// The form that opened this one. It must expose a public method named ImprimirRel that
        /// takes one string, because every print path looks the method up by that name and invokes
        /// it with the report text.
        /// </summary>
        object FrmChamou = null;
        public FrmEntregas()
        {
            InitializeComponent();
            // DropDownItems index 4 is Transferir in the designer order (Despachar, Receber,
            // Negar, Agrupar, Transferir). It is hidden here and shown only in the operator
            // constructor, which supplies the origin operator.
            tolAcao.DropDownItems[4].Visible = false;
        }
        /// <summary>
        /// Operator-bound mode. Adding deliveries and the operator totals are disabled, Transferir
        /// is shown, and the list shows only this operator's deliveries.
        /// </summary>
        public FrmEntregas(int Operador, object FrmAtu)
        {
            InitializeComponent();
            CodOperador = Operador;
            tolAdd.Enabled = false;
            tolTotOperador.Enabled = false;
            tolAcao.DropDownItems[4].Visible = true;
            FrmChamou = FrmAtu;
        }
        /// <summary>
        /// Inserts a manually created delivery with status 1 (AGUARDANDO ENVIO), a blank ECF, cupom
        /// 0, operator 0 and today's date. Single quotes are doubled in the three typed fields. The
        /// grid is not reloaded here.
        /// </summary>
        private void GravaEntrega()
        {
            // The next number is the highest existing one plus one, taken across the whole table.
            // COALESCE makes an empty table yield 1, and a maximum of 41 yields 42.
            long Numero = Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT coalesce(MAX(Numero_ent),0)+1 from CAIXA..Entregas ")));
            // SET DATEFORMAT DMY makes the server read the dd/MM/yyyy literal day-first, so 03/04
            // is stored as 3 April, not 4 March.
            string sql = 
                "SET DATEFORMAT DMY;INSERT INTO CAIXA..ENTREGAS" +
                "(Numero_ent,CodEmpresa_ent,NroECF_ent,NumCupom_ent,CodOperador_ent,Data_ent,Status_ent,Contato_ent,Telefone_ent,Endereco_ent) " +
                " VALUES(" + Numero + "," + Geral.NumeroLoja + ",'',0,0,'" + DateTime.Now.ToString("dd/MM/yyyy") + "',1,'" + txtContato.Text.Replace("'", "''") + "','" + txtTelefone.Text.Replace("'", "''") + "','" + txtEndereco.Text.Replace("'", "''") + "')";

            DAL.ExecuteNonQuery(CommandSql.Select(sql));
        }
        private void FrmTransferencia_Load(object sender, EventArgs e)
        {
            string Msg = "";
            // On a failed permission check, Close is queued with BeginInvoke so that it runs after
            // the Load handler has returned.
            if (!ConfigPermissao.Validar("ENTREGAS", "ENTRAR", out Msg))
                this.BeginInvoke((MethodInvoker)this.Close);
            else
            {
                // Only the designer columns, bound by DataPropertyName, are kept. The fixed column
                // indices used throughout this class (2, 9, 10, 16 and others) depend on that.
                dgEntregas.AutoGenerateColumns = false;
                dgItens.AutoGenerateColumns = false;
                dgFormaPagto.AutoGenerateColumns = false;
                // Assigning a different value raises ValueChanged, which runs Atualizar and gives
                // the first load of the list.
                dtData.Value = DateTime.Now;
            }
            
        }

        /// <summary>
        /// Rebuilds the delivery list. The inner query Res takes each delivery's customer code and
        /// prevenda from the first cupomfiscal row with the same ECF and cupom. Those values join
        /// Pessoa for Bairro and Prevenda for the sale time, and Total sums the cupom's payment
        /// rows, giving 0 when there are none.
        /// </summary>
        private void Atualizar()
        { 
            // The grid is unbound before the new table arrives, so CurrentCellChanged and the
            // detail reload also run against an empty grid.
            dgEntregas.DataSource = null;
            DataTable dt = new DataTable();

            dt = DAL.GetDataTable(CommandSql.Select("SET DATEFORMAT DMY; SELECT *,Pessoa.Bairro,Prevenda.Data as DataHoraVenda,(" +
                " SELECT COALESCE(SUM(VALOR_Cfp),0) FROM CAIXA..CUPOMFORMAPAGTO  WHERE NroCupom_cfp =NumCupom_ent AND NroECF_cfp =NroECF_ent)" +
                " as Total FROM " +
                "(SELECT distinct codempresa_ent,CodOperador_ent, Numero_Ent,NumCupom_ent,Entregador_ent,Status_ent,Contato_ent as Nome,NroEcf_ent,Endereco_ent,Data_ent,Telefone_ent" +
                ",DataDesp_ent,DataRec_ent,(select top 1 cliente_cf from CAIXA..cupomfiscal where NroECF_cf = NroECF_ent  and NroCupom_cf= NumCupom_ent) as CodPessoa,(select top 1 Prevenda_cf from CAIXA..cupomfiscal where NroECF_cf = NroECF_ent  and NroCupom_cf= NumCupom_ent) as prevenda_ent" +
                 " FROM CAIXA..ENTREGAS " +
                ") as Res " +
                " LEFT JOIN DETNEW..PEssoa on Pessoa.CodPessoa = Res.CodPessoa "+
                " LEFT JOIN DETNEW..Prevenda On Prevenda.CodEmpresa =codempresa_ent and Prevenda.NumPrevenda = Prevenda_ent " +
                " WHERE " + (cmbStatus.SelectedIndex <= 0 ? " Status_ent <3" : " Status_ent =" + (cmbStatus.SelectedIndex))
                + (CodOperador > 0 ? " AND CodOperador_ent =" + CodOperador : " ")
                + "  AND Data_ent between '" + dtDataIni.Value.ToString("dd/MM/yyyy 00:00:00") + "' and '" + dtData.Value.ToString("dd/MM/yyyy 23:59:59") + "' "));


            dgEntregas.DataSource = dt;


        }
        /// <summary>
        /// Fills the items and payment grids and the four detail labels from the current delivery
        /// row. It uses the cupom number (cell 2) and the ECF (cell 9). With no current row both
        /// grids stay empty, but the labels keep their previous text.
        /// </summary>
        private void AtualizarGrids()
        {
            dgItens.DataSource = null;
            dgFormaPagto.DataSource = null;

            if (dgEntregas.CurrentRow == null)
                return;

            // The cupom number is concatenated as a bare number and the ECF as a quoted string
            // with its quotes doubled. Both must match one cupom for its items to appear.
            dgItens.DataSource = DAL.GetDataTable(CommandSql.Select("select codproduto_cf,"+
                "DescricaoProduto as descricao_prod,quantidade_cf,precoUnitario_cf,desconto_cf from CAIXA..cupomfiscal left join DETNEW..Produto on CodProduto = codproduto_cf " +
                " WHERE NroCupom_cf =" + dgEntregas.CurrentRow.Cells[2].Value + " AND NroECF_cf ='" + Convert.ToString(dgEntregas.CurrentRow.Cells[9].Value).Replace("'", "''") + "'"));


            dgFormaPagto.DataSource = DAL.GetDataTable(CommandSql.Select("select descricao_fp,Valor_cfp from CAIXA..cupomformapagto " +
                " left join CAIXA..formapagto  on codigo_fp = codFPagto_cfp " +
                " WHERE NroCupom_cfp =" + dgEntregas.CurrentRow.Cells[2].Value + " AND NroECF_cfp ='" + Convert.ToString(dgEntregas.CurrentRow.Cells[9].Value).Replace("'", "''") + "'"));

            // Dates the database leaves empty arrive as DBNull and are shown as a blank label.
            // Other values are formatted with seconds.
            lblDataDesp.Text = dgEntregas.CurrentRow.Cells["DataDesp_ent"].Value.GetType() == typeof(DBNull)
                ? ""
                : Convert.ToDateTime(dgEntregas.CurrentRow.Cells["DataDesp_ent"].Value).ToString("dd/MM/yyyy HH:mm:ss");
            lblDataRec.Text = dgEntregas.CurrentRow.Cells["DataRec_ent"].Value.GetType() == typeof(DBNull)
                ? ""
                : Convert.ToDateTime(dgEntregas.CurrentRow.Cells["DataRec_ent"].Value).ToString("dd/MM/yyyy HH:mm:ss");
            lblEndereco.Text = Convert.ToString(dgEntregas.CurrentRow.Cells["Endereco"].Value);
            lblBairro.Text = Convert.ToString(dgEntregas.CurrentRow.Cells["Bairro"].Value);

        }
        /// <summary>
        /// Maps Status_ent to display text. GravaEntrega writes 1, btnConfirma_Click writes 2,
        /// tolReceber_Click writes 3 and tolNegar_Click writes 4. Any code outside 0 to 4 shows as
        /// an empty string.
        /// </summary>
        private string RetornaDescStatus(int Status)
        {
            switch (Status)
            {
                case 0:
                    return "AGUARDANDO ANALISE";
                case 1:
                    return "AGUARDANDO ENVIO";
                case 2:
                    return "EM TRANSITO";
                case 3:
                    return "FINALIZADO";
                case 4:
                    return "CANCELADO";
                default:
                    return "";
            }
        }

        private void btnCancela_Click(object sender, EventArgs e)
        {
            gbExtra.Visible = false;
        }

        /// <summary>
        /// Despatches every checked row. Each gets status 2, the courier name from txtEntregador
        /// and the current time as DataDesp_ent. It then reloads and hides the panel. An empty
        /// courier field stops it with a message before any update is made.
        /// </summary>
        private void btnConfirma_Click(object sender, EventArgs e)
        {
            if (String.IsNullOrEmpty(txtEntregador.Text))
            Geral.Message.Show("Selecione um entregador!");
            else
            {
                for (int i = 0; i < dgEntregas.Rows.Count; i++)
                {
                    // An unchecked box holds null, and Convert.ToBoolean(null) returns false, so
                    // untouched rows are skipped.
                    if (Convert.ToBoolean(dgEntregas.Rows[i].Cells[10].Value))
                    {
                        DAL.ExecuteNonQuery(CommandSql.Select("SET DATEFORMAT DMY;" + 
                            "UPDATE CAIXA..Entregas Set Status_ent =2,Entregador_ent ='" + txtEntregador.Text.Replace("'", "''") + "',DataDesp_ent='" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") +
                            "' where CodEmpresa_ent =" + Geral.NumeroLoja + " AND Numero_ent =" + dgEntregas.Rows[i].Cells[0].Value));
                    }
                }
                Atualizar();
                txtEntregador.Text = "";
                gbExtra.Visible = false;
            }
        }
        /// <summary>
        /// Builds a delivery receipt for the current row: customer (cell 4), address (cell 11) and
        /// courier (cell 5), followed by the payment lines and two signature lines. The payment
        /// lines are read from dgFormaPagto, so they reflect whatever AtualizarGrids last loaded
        /// for that row.
        /// </summary>
        private void MontaCupomEntregar()
        {
            if (dgEntregas.CurrentRow == null)
                return;

            StringBuilder cp = new StringBuilder();
            cp.AppendLine("<n><ce> COMPROVANTE DE ENTREGA </ce></n>");
            cp.AppendLine();
            cp.AppendLine("-------------CLIENTE--------------------");
            cp.AppendLine();
            cp.AppendLine("Nome:" + dgEntregas.CurrentRow.Cells[4].Value);
            cp.AppendLine();
            cp.AppendLine("End:" + dgEntregas.CurrentRow.Cells[11].Value);
            cp.AppendLine();
            cp.AppendLine("Entregador.:" + dgEntregas.CurrentRow.Cells[5].Value);
            cp.AppendLine();
            cp.AppendLine("-------------PAGAMENTO-----------------");
            cp.AppendLine("-FORMA--------------------------VALOR-");
            for (int i = 0; i < dgFormaPagto.Rows.Count; i++)
            {
                // Each payment line is 40 characters: the description padded right to 25 and the
                // value padded left to 15. For example, DINHEIRO is followed by 17 spaces and then
                // 50,00 right-aligned in 15.
                cp.AppendLine(Convert.ToString(dgFormaPagto.Rows[i].Cells[0].Value).PadRight(25) + Convert.ToString(dgFormaPagto.Rows[i].Cells[1].Value).PadLeft(15));
            }
            cp.AppendLine();
            cp.AppendLine();
            cp.AppendLine();
            cp.AppendLine("-----------------------------------------");
            cp.AppendLine("<ce>" + dgEntregas.CurrentRow.Cells[4].Value + "</ce>");
            cp.AppendLine();
            cp.AppendLine();
            cp.AppendLine("-----------------------------------------");
            cp.AppendLine("<ce>" + dgEntregas.CurrentRow.Cells[5].Value + "</ce>");
            cp.AppendLine();
            cp.AppendLine();

            // Operator mode with a caller hands the text straight to the caller's ImprimirRel.
            // Otherwise the text is queued as a row in Impressoes with Status 0 and the current
            // time.
            if (CodOperador > 0 && FrmChamou != null)
            {
                FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new object[] { cp.ToString() });
            }
            else
            {

                DAL.ExecuteNonQuerySR(CommandSql.Select("SET DATEFORMAT DMY;INSERT INTO CAIXA..Impressoes(Relatorio,Status,Data) VALUES('" + cp.ToString().Replace("'", "''") + "',0,'" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + "')"));
            }
        }
        /// <summary>
        /// Despatching is only offered while the combo shows AGUARDANDO ENVIO (index 1). The
        /// courier is then chosen in gbExtra through btnLoginEntr_Click, which ends in
        /// btnConfirma_Click.
        /// </summary>
        private void tolDespachar_Click(object sender, EventArgs e)
        {
            if (cmbStatus.SelectedIndex == 1)
            {
                StatusExtra = 1;
                txtEntregador.Text = "";
                gbExtra.Visible = true;
            }
            else
                Geral.Message.Show("Selecione um unico status");
        }

        /// <summary>
        /// Receiving is only allowed while the combo shows EM TRANSITO (index 2). Each checked row
        /// gets status 3 and the current time as DataRec_ent.
        /// </summary>
        private void tolReceber_Click(object sender, EventArgs e)
        {
            if (cmbStatus.SelectedIndex == 2)
            {
                for (int i = 0; i < dgEntregas.Rows.Count; i++)
                {
                    if (Convert.ToBoolean(dgEntregas.Rows[i].Cells[10].Value))
                    {
                        DAL.ExecuteNonQuery(CommandSql.Select("SET DATEFORMAT DMY;" + 
                            "UPDATE CAIXA..Entregas Set Status_ent =3,DataRec_ent='" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") +
                            "' where CodEmpresa_ent =" + Geral.NumeroLoja + " AND Numero_ent =" + dgEntregas.Rows[i].Cells[0].Value));
                    }
                }
                Atualizar();
            }
            else
                Geral.Message.Show("Selecione um unico status");

            
        }

        /// <summary>
        /// This handler does not check the combo itself, and it is also reached from tolNegar2 in
        /// the context menu. Status 4 falls outside the Status_ent &lt; 3 filter and no combo index
        /// selects it, so denied deliveries drop out of the list.
        /// </summary>
        private void tolNegar_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < dgEntregas.Rows.Count; i++)
            {
                if (Convert.ToBoolean(dgEntregas.Rows[i].Cells[10].Value))
                {
                    DAL.ExecuteNonQuery(CommandSql.Select("SET DATEFORMAT DMY;" + 
                        "UPDATE CAIXA..Entregas Set Status_ent =4 where CodEmpresa_ent =" + Geral.NumeroLoja + " AND Numero_ent =" + dgEntregas.Rows[i].Cells[0].Value));

                }
            }

            Atualizar();
        }

        private void tolAtualizar_Click(object sender, EventArgs e)
        {
            Atualizar();
        }

        private void dgEntregas_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            
        }

        /// <summary>
        /// Fills the unbound Status column (6) with text for the hidden numeric St column (7) each
        /// time a cell of the row is formatted. Header rows have index -1 and are skipped.
        /// </summary>
        private void dgEntregas_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0)
                return;
            dgEntregas.Rows[e.RowIndex].Cells[6].Value = RetornaDescStatus(Convert.ToInt32(dgEntregas.Rows[e.RowIndex].Cells[7].Value));
        }

        private void dgEntregas_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            
        }

        /// <summary>
        /// Runs on every change of current cell, including the ones caused by rebinding in
        /// Atualizar, so the detail grids follow the selection.
        /// </summary>
        private void dgEntregas_CurrentCellChanged(object sender, EventArgs e)
        {
            AtualizarGrids();
        }

        private void cmbStatus_SelectedIndexChanged(object sender, EventArgs e)
        {
            StatusExtra = cmbStatus.SelectedIndex;
            Atualizar();
        }

        /// <summary>
        /// Checked rows are painted orange with blue text. The style is only set, never reset here,
        /// and rows rebuilt by Atualizar start with the default colors.
        /// </summary>
        private void dgEntregas_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
            if (Convert.ToBoolean(dgEntregas.Rows[e.RowIndex].Cells[10].Value))
            {
                dgEntregas.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.DarkOrange;
                dgEntregas.Rows[e.RowIndex].DefaultCellStyle.ForeColor = Color.Blue;
            }
        }

        /// <summary>
        /// Both the start and end pickers use this handler, so changing either end of the period
        /// reloads the list.
        /// </summary>
        private void dtData_ValueChanged(object sender, EventArgs e)
        {
            Atualizar();
        }

        private void TolImprimir_Click(object sender, EventArgs e)
        {
            MontaCupomEntregar();
        }

        /// <summary>
        /// Opens FrmLogin for the courier. A valid login of type E is written into txtEntregador
        /// and despatch is run at once through btnConfirma_Click. A valid login of any other type
        /// gets a refusal message, and a cancelled dialog does nothing.
        /// </summary>
        private void btnLoginEntr_Click(object sender, EventArgs e)
        {
            FrmLogin Frm = new FrmLogin ();
            Frm.ShowDialog();
            if (Frm.Valido)
            {
                if (Frm.Tipo != "E")
                {
                    Geral.Message.Show("Usuario sem permissão");
                }
                else
                {
                    txtEntregador.Text = Frm.Login;
                    btnConfirma_Click(btnConfirma, null);
                }
            }
        }

        /// <summary>
        /// Saves the new delivery and closes the panel without reloading. The new row, with status
        /// 1 and today's date, appears on the next Atualizar if today falls in the period.
        /// </summary>
        private void buttonX4_Click(object sender, EventArgs e)
        {
            GravaEntrega();
            grpNovaEntr.Visible = false;
        }

        private void buttonX3_Click(object sender, EventArgs e)
        {
            grpNovaEntr.Visible = false;
        }

        private void tolAdd_Click(object sender, EventArgs e)
        {
            grpNovaEntr.Visible = true;
        }

        private void btnCancTotOp_Click(object sender, EventArgs e)
        {
            pnTotOp.Visible = false;
        }

        /// <summary>
        /// Builds a per-operator totals report for the selected period and shows it in pnImprmir
        /// for review before printing. A non-numeric code, or an operator with no deliveries in the
        /// period, closes the panel with an error message.
        /// </summary>
        private void btnConfTotOp_Click(object sender, EventArgs e)
        {
            int CodOp;
            if (String.IsNullOrEmpty(txtTotOperador .Text) || !int.TryParse(txtTotOperador.Text, out CodOp))
            {
                Geral.Message.Show("Código de operador inválido", TipoMensagem.Erro);
                pnTotOp.Visible = false;
                return;
            }
            else
            {
                // COUNT always returns a number, so the "0" prefix only adds a leading zero: a
                // count of 5 becomes "05" and then 5. The count is not limited to the current
                // store.
                int Qtd = Convert.ToInt32("0"+DAL.ExecuteScalar(CommandSql.Select("SET DATEFORMAT DMY; SELECT COUNT(*) from CAIXA..Entregas where Data_ent between '" + dtDataIni.Value.ToString("dd/MM/yyyy 00:00:00") + "' and '" + dtData.Value.ToString("dd/MM/yyyy 23:59:59") + "' And CodOperador_ent =" + CodOp)));
                if (Qtd <=0 )
                {
                    Geral.Message.Show("Operador não tem entregas para esse periodo", TipoMensagem.Erro);
                    pnTotOp.Visible = false;
                    return;
                }
                else
                {

                    // Groups payments by date, operator, payment code, courier and description.
                    // Code -1 is labelled TROCO and its values are negated. Qtd counts distinct
                    // cupoms, and ordering by courier keeps each courier's lines together for the
                    // headers below.
                    IDataReader drFPagto = DAL.GetDataReader(CommandSql.Select("SET DATEFORMAT DMY; select Data_ent,CodOperador_ent,CodFPagto_cfp,case when CodFPagto_cfp =-1 THEN 'TROCO' ELSE Descricao_fp END,Entregador_ent,COALESCE(SUM(Valor_cfp * (case when CodFPagto_cfp =-1 THEN -1 ELSE 1 END)),0)AS Total,count(distinct nrocupom_cfp) as Qtd" +
                        " from CAIXA..entregas left join CAIXA..CupomFormaPagto on NroEcf_cfp = NroEcf_ent and NumCupom_ent = NroCupom_cfp" +
                        " left join CAIXA..FormaPagto on CodFPagto_cfp = Codigo_fp" +
                        " where Data_Ent between '" + dtDataIni.Value.ToString("dd/MM/yyyy 00:00:00") + "' and '" + dtData.Value.ToString("dd/MM/yyyy 23:59:59") + "' And CodOperador_ent =" + CodOp + " group by Data_ent,CodOperador_ent,CodFPagto_cfp,Entregador_ent,descricao_fp ORDER BY Entregador_ent,CodFPagto_cfp"));
                    // Worked example: cash 100 and card 20, with troco stored as 10 and returned
                    // as -10. TotVnd becomes 110 and TotTroco -10, so Tot. Venda prints 120.00 and
                    // Tot. Geral prints 110.00.
                    double TotVnd = 0;
                    double TotTroco = 0;
                    string Entregador = "";
                    StringBuilder cp = new StringBuilder();
                    cp.AppendLine("<n><ce> TOTAIS ENTREGA </ce></n>");
                    cp.AppendLine("Periodo:" + dtDataIni.Value.ToString("dd/MM/yyyy") + " a " + dtData.Value.ToString("dd/MM/yyyy"));
                    cp.AppendLine("Operador:" + txtTotOperador.Text);
                    cp.AppendLine();
                    cp.AppendLine("-------------TOTAIS-----------------");
                    cp.AppendLine("-FORMA--------------QTD------------VALOR-");
                    while (drFPagto.Read())
                    {
                        // A courier header is written whenever the courier changes between rows.
                        // Because Entregador starts as "", rows whose courier is empty or DBNull
                        // at the start get no header.
                        if (Entregador != Convert.ToString(drFPagto.GetValue(4)))
                        {
                            Entregador = Convert.ToString(drFPagto.GetValue(4));
                            cp.AppendLine(("Entregador.:" + drFPagto.GetValue(4)).PadRight(35));
                        }
                        // Each line is the form description padded to 25, the cupom count padded
                        // left to 5 and the total padded left to 15.
                        cp.AppendLine(Convert.ToString(drFPagto.GetValue(3)).PadRight(25) + Convert.ToString(drFPagto.GetValue(6)).PadLeft(5)+ Convert.ToString(drFPagto.GetValue(5)).PadLeft(15));

                        TotVnd += Convert.ToDouble(drFPagto.GetValue(5));
                        if (Convert.ToString(drFPagto.GetValue(3)) == "TROCO")
                        {
                            TotTroco += Convert.ToDouble(drFPagto.GetValue(5));
                        }
                    }
                    cp.AppendLine();
                    cp.AppendLine("<n>Tot. Venda : " + (TotVnd -TotTroco).ToString("F") + "</n>");
                    cp.AppendLine("<n>Tot. Geral : " + TotVnd.ToString("F") + "</n>");

                    txtImpressao.Text = cp.ToString();
                    pnImprmir.Visible = true;
                    pnTotOp.Visible = false;
                    return;
                }
            }

        }

        private void btnFecharImp_Click(object sender, EventArgs e)
        {
            pnImprmir.Visible = false;
        }

        /// <summary>
        /// Prints the text as it currently stands in txtImpressao, including any edits the user
        /// made in the review panel, using the same caller-or-Impressoes routing as the receipts.
        /// </summary>
        private void btnImprmirCA_Click(object sender, EventArgs e)
        {
            if (CodOperador > 0 && FrmChamou != null)
            {
                FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new object[] { txtImpressao.Text });
            }
            else
            {

                DAL.ExecuteNonQuerySR(CommandSql.Select("SET DATEFORMAT DMY;INSERT INTO CAIXA..Impressoes(Relatorio,Status,Data) VALUES('" + txtImpressao.Text.Replace("'", "''") + "',0,'" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + "')"));
            }
            pnImprmir.Visible = false;
        }

        private void tolTotOperador_Click(object sender, EventArgs e)
        {
            txtTotOperador.Focus();
            pnTotOp.Visible = true;
        }

        /// <summary>
        /// Gives every checked row one new group number: the store's highest Agrupador_ent plus
        /// one. With no groups yet, MAX returns null, which gives "0" and then 1; a maximum of 7
        /// gives "07", then 7, then 8. It then goes straight into despatch, which only opens when
        /// the combo is on index 1.
        /// </summary>
        private void tolAgrupar_Click(object sender, EventArgs e)
        {
            string Msg = "";
            if (ConfigPermissao.Validar("ENTREGA", "AGRUPAR", out Msg))
            {
                int Agrupador = Convert.ToInt32("0" + DAL.ExecuteScalar(CommandSql.Select("SELECT MAX(Agrupador_ent) FROM CAIXA..Entregas where CodEmpresa_ent =" + Geral.NumeroLoja))) + 1;

                for (int i = 0; i < dgEntregas.Rows.Count; i++)
                {
                    if (Convert.ToBoolean(dgEntregas.Rows[i].Cells[10].Value))
                    {
                        DAL.ExecuteNonQuery(CommandSql.Select("SET DATEFORMAT DMY;" +
                            "UPDATE CAIXA..Entregas Set Agrupador_ent ='" + Agrupador + "' where CodEmpresa_ent =" + Geral.NumeroLoja + " AND Numero_ent =" + dgEntregas.Rows[i].Cells[0].Value));
                    }
                }

                tolDespachar_Click(tolDespachar, null);
             }

        }

        /// <summary>
        /// Keeps the selected total in step with the checkboxes. A checkbox value counts as changed
        /// once its edit is committed, which is usually when the cell is left. Writes made by
        /// CellFormatting to the Status column can also land here.
        /// </summary>
        private void dgEntregas_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            AtualizarTotais();
        }
        /// <summary>
        /// Adds the hidden Total column (16) over the checked rows and shows the sum with two
        /// decimals. For example, checked totals of 35.5 and 12 show 47.50.
        /// </summary>
        private void AtualizarTotais()
        {
            double TotSel = 0;
            for (int i = 0; i < dgEntregas.Rows.Count; i++)
            {
                if (Convert.ToBoolean(dgEntregas.Rows[i].Cells[10].Value))
                {
                    TotSel += Convert.ToDouble(dgEntregas.Rows[i].Cells[16].Value);
                }
            }
            lblTotSel.Text = TotSel.ToString("F");
        }

        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Before the drop-down opens, it enables actions that match the single status shown. Index
        /// 1 enables Despachar, Negar, Agrupar and Transferir; index 2 enables Receber, Negar,
        /// Agrupar and Transferir; index 3 enables only Agrupar. The loop resets the first four
        /// items, and item 4 is enabled only for statuses 1 and 2.
        /// </summary>
        private void tolAcao_Click(object sender, EventArgs e)
        {
            if (cmbStatus.SelectedIndex <= 0)
            {
                Geral.Message.Show("Selecione um unico Status");
                return;
            }

            int Status = cmbStatus.SelectedIndex;
            for (int i = 0; i < 4; i++)
            {
                tolAcao.DropDownItems[i].Enabled = false;
            }

            if (Status == 1)
                tolAcao.DropDownItems[0].Enabled = true;

            if (Status == 2)
                tolAcao.DropDownItems[1].Enabled = true;

            if (Status < 3)
                tolAcao.DropDownItems[2].Enabled = true;


            tolAcao.DropDownItems[3].Enabled = true;
            if (Status == 1 || Status == 2) tolAcao.DropDownItems[4].Enabled = true;


        }

        /// <summary>
        /// Picks the destination operator through FrmLogin in the OperadorCAIXA function. Only a
        /// valid login of type O is accepted, and its login is later parsed as an integer operator
        /// code.
        /// </summary>
        private void btnPesqOpDest_Click(object sender, EventArgs e)
        {
            FrmLogin Frm = new FrmLogin();
            Frm.Funcao = "OperadorCAIXA";
            Frm.ShowDialog();
            if (Frm.Valido)
            {
                if (Frm.Tipo != "O")
                {
                    Geral.Message.Show("Usuario sem permissão");
                }
                else
                    txtOpDestino.Text = Frm.Login;
            }
        }

        /// <summary>
        /// Prepares a transfer of the checked deliveries from CodOperador to another operator. It
        /// only runs for the two statuses named in the else message. The checked Numero values are
        /// joined into an IN list, for example "12,15," trimmed to "12,15", and stored in
        /// pnTransf.Tag for btnConfTransf_Click.
        /// </summary>
        private void tolTransferir_Click(object sender, EventArgs e)
        {
            if (cmbStatus.SelectedIndex.IN(1, 2))
            {
                txtOpOrigem.Text = CodOperador.ToString();
                StringBuilder Entregas = new StringBuilder();
                for (int i = 0; i < dgEntregas.Rows.Count; i++)
                {
                    if (Convert.ToBoolean(dgEntregas.Rows[i].Cells[10].Value))
                    {
                        Entregas.Append(dgEntregas.Rows[i].Cells[0].Value + ",");
                    }
                }

                if (Entregas.Length <= 0)
                {
                    Geral.Message.Show("Selecione alguma entrega!");
                    return;
                }

                Entregas = Entregas.Remove(Entregas.Length - 1, 1);

                // Deliveries still awaiting despatch carry no change amount, so the panel opens
                // showing 0.00.
                if (cmbStatus.SelectedIndex == 1)
                {
                    pnTransf.Tag = Entregas.ToString();
                    pnTransf.Visible = true;
                    txtValorTrans.Text = "0.00";
                }
                // Deliveries in transit carry the negated sum of their TROCO payments (code -1),
                // counted only for cupoms that still belong to the origin operator. When no such
                // payment exists, SUM returns NULL, the conversion throws and the catch sets 0.
                if (cmbStatus.SelectedIndex == 2)
                {
                    double Trc = 0;
                    try
                    {
                        Trc = Convert.ToDouble(DAL.ExecuteScalar(CommandSql.Select("select sum(valor_cfp *-1) from caixa..cupomformapagto " +
                            "where nroecf_cfp +';' + cast(nrocupom_cfp as varchar) in( select nroecf_ent +';' + cast(numcupom_ent as varchar) from CAIXA..entregas where codempresa_ent = " + Geral.NumeroLoja + " and numero_ent in(" + Entregas.ToString() + ") and CodOperador_ent = " + txtOpOrigem.Text + " )" +
                            " and codempresa_cfp = " + Geral.NumeroLoja + " and codfpagto_cfp =-1 ")));
                    }
                    catch (Exception)
                    {
                        Trc = 0;
                    }

                    pnTransf.Tag = Entregas.ToString();
                    pnTransf.Visible = true;
                    txtValorTrans.Text = Trc.ToString("F");
                }
            }
            else
                Geral.Message.Show("Transferencia de entregas so pode ser realizada em entregas que estejam aguardando envio ou em transito");
        }

        /// <summary>
        /// Discards the pending transfer: it clears the Tag list, the amount and the destination so
        /// that the next opening starts empty.
        /// </summary>
        private void btnCancTransf_Click(object sender, EventArgs e)
        {
            pnTransf.Tag = null;
            pnTransf.Visible = false;
            txtValorTrans.Text = "0";
            txtOpDestino.Text = "";
        }
        /// <summary>
        /// Prints two copies of the same transfer, one labelled for the origin operator as a credit
        /// and one for the destination as a debit. Each ends with a signature line under the
        /// approver name returned by the permission check, and printing uses the same
        /// caller-or-Impressoes routing.
        /// </summary>
        private void MontaComprovanteTransf(string UsrAprovou)
        {
            StringBuilder cp = new StringBuilder();
            cp.AppendLine("<n><ce> COMPROVANTE DE TRANSFERENCIA </ce></n>");
            cp.AppendLine("<ce> Via Op. Origem </ce>");
            cp.AppendLine();         
            cp.AppendLine("Op. Origem:" + txtOpOrigem.Text);
            cp.AppendLine("Op. Destino:" + txtOpDestino.Text);
            cp.AppendLine();
            cp.AppendLine("Data:" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"));
            cp.AppendLine("<n>Valor Credito (Troco):" + txtValorTrans.Text + " </n>");
            cp.AppendLine();
            cp.AppendLine("   __________________________________________  ");
            cp.AppendLine("<n><ce> " + UsrAprovou + " </ce></n>");
            cp.AppendLine();

            cp.AppendLine("<n><ce> COMPROVANTE DE TRANSFERENCIA </ce></n>");
            cp.AppendLine("<ce> Via Op. Destino </ce>");
            cp.AppendLine();
            cp.AppendLine("Op. Origem:" + txtOpOrigem.Text);
            cp.AppendLine("Op. Destino:" + txtOpDestino.Text);
            cp.AppendLine();
            cp.AppendLine("Data:" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"));
            cp.AppendLine("<n>Valor Debito (Troco):" + txtValorTrans.Text + " </n>");
            cp.AppendLine();
            cp.AppendLine("   __________________________________________  ");
            cp.AppendLine("<n><ce> " + UsrAprovou + " </ce></n>");
            cp.AppendLine();
            if (CodOperador > 0 && FrmChamou != null)
            {
                FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new object[] { cp.ToString() });
            }
            else
            {

                DAL.ExecuteNonQuerySR(CommandSql.Select("SET DATEFORMAT DMY;INSERT INTO CAIXA..Impressoes(Relatorio,Status,Data) VALUES('" + cp.ToString().Replace("'", "''") + "',0,'" + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + "')"));
            }
        }
        /// <summary>
        /// Commits the transfer once a destination is set and the CAIXA/TRANSFERIRENTREGA
        /// permission passes, with Usr receiving the approver. Whether or not permission is
        /// granted, the panel is then reset and the list reloaded.
        /// </summary>
        private void btnConfTransf_Click(object sender, EventArgs e)
        {
            string Usr = "";
            if (String.IsNullOrEmpty(txtOpDestino.Text))
                Geral.Message.Show("Informe o operador de destino.");
            else
            {
                if (ConfigPermissao.Validar("CAIXA", "TRANSFERIRENTREGA", out Usr))
                {
                    string Entregas = Convert.ToString(pnTransf.Tag);
                    // The amount is parsed with the current culture, the same culture that
                    // formatted it with ToString("F") in tolTransferir_Click.
                    double Troco = Convert.ToDouble(txtValorTrans.Text);

                    // Only a positive change amount creates cash movements. Two records of the
                    // same value are written, code 9 for the origin operator and code 6 for the
                    // destination, each with its own Guid, and then the paired receipt is printed.
                    if (Troco > 0)
                    {
                        Caixa.Movimentacao objMovimento = new Caixa.Movimentacao();
                        objMovimento.Codigo = 9;
                        objMovimento.Data = DateTime.Now;
                        objMovimento.Operador = Convert.ToInt32(txtOpOrigem.Text);
                        objMovimento.Descricao = "Transferencia de troco de entrega para o Op. " + txtOpDestino.Text;
                        objMovimento.Valor = Troco;
                        objMovimento.Completa = 1;
                        objMovimento.Guid = System.Guid.NewGuid().ToString();
                        objMovimento.CentroCusto = 0;
                        Caixa.Movimentacao.Gravar(ref objMovimento);

                        objMovimento = new Caixa.Movimentacao();
                        objMovimento.Codigo = 6;
                        objMovimento.Data = DateTime.Now;
                        objMovimento.Operador = Convert.ToInt32(txtOpDestino.Text);
                        objMovimento.Descricao = "Transferencia de troco de entrega do Op. " + txtOpOrigem.Text;
                        objMovimento.Valor = Troco;
                        objMovimento.Completa = 1;
                        objMovimento.Guid = System.Guid.NewGuid().ToString();
                        objMovimento.CentroCusto = 0;
                        Caixa.Movimentacao.Gravar(ref objMovimento);
                        MontaComprovanteTransf(Usr);
                    }
                    // The cupoms must be reassigned before the deliveries. The subquery finds the
                    // cupoms through deliveries that still have CodOperador_ent equal to the
                    // origin, and after the next update it would match none.
                    DAL.ExecuteNonQuery(CommandSql.Select("Update caixa..cupomfiscal Set NroOperador_cf =" + Convert.ToInt32(txtOpDestino.Text) + " where nroecf_cf +';' + cast(nrocupom_cf as varchar) in( select nroecf_ent +';' + cast(numcupom_ent as varchar) from CAIXA..entregas where codempresa_ent = " + Geral.NumeroLoja + " and numero_ent in(" + Entregas + ") and CodOperador_ent = " + txtOpOrigem.Text + " ) and codempresa_cf = " + Geral.NumeroLoja + " and NroOperador_cf = " + txtOpOrigem.Text));

                    DAL.ExecuteNonQuery(CommandSql.Select("Update CAIXA..entregas set CodOperador_ent =" + Convert.ToInt32(txtOpDestino.Text) + "  where codempresa_ent = " + Geral.NumeroLoja + " and numero_ent in(" + Entregas + ") and CodOperador_ent = " + txtOpOrigem.Text + " "));


                    // In the log text the delivery list uses semicolons instead of commas and the
                    // amount uses a dot as its decimal separator.
                    LogSistema.GravaLog("TRANSFERIRENTREGA", Usr, this.Name, "Transferencia das entregas " + Entregas.Replace(",", ";") + " do Operador " + txtOpOrigem.Text + " para o Operador " + txtOpDestino.Text + ". Valor do Troco.:" + Troco.ToString("F").Replace(",", "."), 0);

                }
                pnTransf.Tag = null;
                pnTransf.Visible = false;
                txtValorTrans.Text = "0";
                txtOpDestino.Text = "";

                Atualizar();
            }
        }

    }
}
