/*
 * Sells a mobile or TV top-up from the till. On load it checks that the store has a UF configured,
 * reloads the product catalogue when the stored last-load string differs from today's, and enables
 * the operator buttons for operators that serve that UF. Choosing an operator builds numbered
 * value buttons. The user enters DDD, phone and value, and confirm calls a Recarga sale method
 * chosen by cmbTipo (0 online, 1 PIN, 2 counter). A non-null result waits in grpConfirm until it
 * is confirmed or cancelled, which prints a receipt and calls Limpar. When another form opened
 * this one (FrmChamou), printing and the close notice go to that form through reflection.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Config;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Recarga;
using DalviZa.Db;
using DalviZa.Util;
using EvveTia.Properties;
using System.Text;
using System.Linq;

namespace EvveTia.Forms.CAIXA
{
    public partial class FrmRecargaCelular : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Static flag shared across instances. It is set true when the form is hidden by
        /// BtnSairVisibilitade and false in FormClosing.
        /// </summary>
        public static bool TelaRecargaAberta;
        /// <summary>
        /// True when the chosen operator is a TV type. In that case txtFone carries the subscriber
        /// code instead of a phone number, and the DDD box is hidden.
        /// </summary>
        private bool _operadoraTV = false;

        /// <summary>
        /// Product code of the chosen value. An empty string means nothing is selected yet, and
        /// BtnConfirmarPrincipal_Click then falls back to txtValRec.
        /// </summary>
        private string CodProdSel { get; set; }
        private double ValorSel { get; set; }
        /// <summary>
        /// True when the value came from the free-value box txtValRec. Only then does VendaOnline
        /// receive ValorSel as its variable amount; otherwise it receives 0.
        /// </summary>
        private bool ValorVar { get; set; }
        private string Operadora { get; set; }
        /// <summary>
        /// NumTerminal and CodOperador are set only by the three-argument constructor, so they stay
        /// 0 for the parameterless one.
        /// </summary>
        private int NumTerminal { get; set; }
        private int CodOperador { get; set; }
        /// <summary>
        /// Written as a header line on the online and PIN receipts; the opener is expected to set
        /// it.
        /// </summary>
        public string NomeEmpresa { get; set; }

        /// <summary>
        /// Load reads Uf, DDD, TipoOper and DadosProdutos from this instance, and it is replaced
        /// after a fresh catalogue load.
        /// </summary>
        private EvveTia.Classes.Recarga.Recarga Rec = new EvveTia.Classes.Recarga.Recarga();

        /// <summary>
        /// DDD-to-UF table from Enumeradores.Buscar(19): CodEnum is matched against the typed DDD,
        /// and Descricao is used as the UF in operator lookups.
        /// </summary>
        List<Enumeradores> DDDUfs = new List<Enumeradores>();
        /// <summary>
        /// Null when the form is opened standalone. A non-null value changes counter-mode behaviour
        /// and routes printing to the caller's ImprimirRel or CupomRecarga methods and the close
        /// notice to its FechouTelaCarga.
        /// </summary>
        private object FrmChamou = null;
        /// <summary>
        /// When true, receipts for a caller form go to its CupomRecarga method together with the
        /// value, instead of ImprimirRel.
        /// </summary>
        private bool CupomRecarga { get; set; }

        /// <summary>
        /// Receipt copies; only a value above 1 triggers the second print.
        /// </summary>
        int ViasRecarga = 1;

        public FrmRecargaCelular()
        {
            InitializeComponent();
        }

        public FrmRecargaCelular(object Frm,int NumTer,int NumOp)
        {
            InitializeComponent();
            FrmChamou = Frm;
            CodOperador = NumOp;
            NumTerminal = NumTer;
        }

        private void FrmRecargaCelular_Load(object sender, EventArgs e)
        {
            // An empty Uf means the store is not set up, so the whole main panel is disabled and
            // nothing else is loaded.
            if (string.IsNullOrEmpty(Rec.Uf))
            {
                Geral.Message.Show("Função não configurada para essa loja, solicite informações pelo suporte!");
                pngeral.Enabled =false;
            }
            else
            {
                var UltCarga = ConfiguracaoGeral.W_ULTCARGARECARGA;
                // The "0" prefix makes an empty setting parse as 0 instead of throwing; for
                // example "" becomes "0" → 0, and "2" becomes "02" → 2.
                ViasRecarga = Convert.ToInt32("0" + ConfiguracaoGeral.W_VIASRECARGA);

                if (UltCarga != DateTime.Now.ToString("dd/MM/yyyy"))
                {
                    RealizaCarga();
                    // Rec is replaced by a new instance after the load, so the Uf, DDD and product
                    // data read below come from an instance created after Carga.
                    Rec = new EvveTia.Classes.Recarga.Recarga();
                }


                // TipoOper is used as an index into the three cmbTipo items; setting it fires
                // cmbTipo_SelectedIndexChanged, which shows or hides pnfone.
                cmbTipo.SelectedIndex = Rec.TipoOper;

                DDDUfs = Enumeradores.Buscar(19);
                CarregarOperadoras(Rec.Uf);

                txtDDD.Text = Rec.DDD;
                // Standalone counter mode starts from a purchase code: the operator and value
                // panels are locked, and txtCodCompra_KeyPress fills the operator, DDD and value
                // from the stored purchase.
                if (cmbTipo.SelectedIndex == 2 && FrmChamou == null)
                {
                    pnOperadoras.Enabled = false;
                    pnValGeral.Enabled = false;

                    pnCodCompra.Visible = true;
                    pnfone.Visible = false;

                    Limpar();
                }else if (cmbTipo.SelectedIndex == 2)
                {
                    // Counter mode inside a caller form sells without a phone; VendaBalcao
                    // receives only the DDD.
                    txtFone.Enabled = false;
                }
            }

            // Read outside the else, so it is set even when the store is not configured.
            CupomRecarga = ConfiguracaoGeral.W_CUPOMREGARGA == "1";
        }

        /// <summary>
        /// Shows a wait form while Rec.Carga runs, then stores today's string under
        /// W_UltCargaRecarga so a later load on the same day skips the reload. If Carga throws,
        /// WaitStop and the date write do not run.
        /// </summary>
        private void RealizaCarga()
        {
            var wait = new WaitForm();
            wait.WaitStart();
            wait.Title = "Realizando Carga...";
            Rec.Carga();
            wait.WaitStop();
            DataBaseExtensoes.GravarConfigGeral("W_UltCargaRecarga", DateTime.Now.ToString("dd/MM/yyyy"));
        }

        #region [ Atribuição / Set Operadoras ]

        /// <summary>
        /// A fixed button is enabled only when an operator with that name (compared
        /// case-insensitively) lists Uf among its states. Uf is the store's UF, or the UF of a
        /// typed DDD when called from txtDDD_KeyDown.
        /// </summary>
        private void CarregarOperadoras(string Uf)
        {
            //Verifica se os botões devem estar habilitados para a operadora no estado do DDD
            btnClaro.Enabled = Rec.DadosProdutos.operadoras.operadora.FindIndex((i) => i.nomeOperadora.ToUpper() == "CLARO" && i.estadosAtuantes.estadoOperadora.Contains(Uf)) >= 0;
            btnTIM.Enabled = Rec.DadosProdutos.operadoras.operadora.FindIndex((i) => i.nomeOperadora.ToUpper() == "TIM" && i.estadosAtuantes.estadoOperadora.Contains(Uf)) >= 0;
            btnVivo.Enabled = Rec.DadosProdutos.operadoras.operadora.FindIndex((i) => i.nomeOperadora.ToUpper() == "VIVO" && i.estadosAtuantes.estadoOperadora.Contains(Uf)) >= 0;
            btnOI.Enabled = Rec.DadosProdutos.operadoras.operadora.FindIndex((i) => i.nomeOperadora.ToUpper() == "OI" && i.estadosAtuantes.estadoOperadora.Contains(Uf)) >= 0;

            //Verifica se existe as operadoras diferentes
            cmbOutras.DataSource = Rec.DadosProdutos.operadoras.operadora.FindAll((i) => !i.nomeOperadora.IN("CLARO", "TIM", "VIVO", "OI") && (i.estadosAtuantes.estadoOperadora.Count == 0 || i.estadosAtuantes.estadoOperadora.Contains(Uf)));
            // Setting DataSource can raise SelectedIndexChanged; cmbOutras_SelectedIndexChanged
            // ignores it while the combo is hidden.
            cmbOutras.ValueMember = "codigoOperadora";
            cmbOutras.DisplayMember = "nomeOperadora";

            //Mostra o X na operadora caso ela não esteja disponivel
            btnClaro.Text = btnClaro.Enabled ? "" : "X";
            btnTIM.Text = btnTIM.Enabled ? "" : "X";
            btnVivo.Text = btnVivo.Enabled ? "" : "X";
            btnOI.Text = btnOI.Enabled ? "" : "X";
        }

        /// <summary>
        /// Resets the selection state, value buttons, confirm group and phone fields, and reloads
        /// the buttons for the store UF. DoEvents first lets pending window messages run. In
        /// standalone counter mode it switches back to purchase-code entry.
        /// </summary>
        private void Limpar()
        {
           System.Windows.Forms.Application.DoEvents();

            Operadora = "";
            ValorSel = 0;
            ValorVar = false;
            CodProdSel = "";

            pnvalores.Controls.Clear();
            grpConfirm.Visible = false;
            grpConfirm.Tag = null;

            pngeral.Enabled = true;

            txtDDD.Text = "";
            txtFone.Text = "";

            lblOper.Text = "";

            txtValRec.Visible = false;
            txtValRec.Text = "";
            txtValRec.Tag = null;

            // Hidden before CarregarOperadoras rebinds the combo, so the rebinding does not build
            // values for whichever operator ends up selected.
            cmbOutras.Visible = false;

            CarregarOperadoras(Rec.Uf);
            txtDDD.Text = Rec.DDD;

            txtSelValor.Text = "";
            txtOperadora.Text = "";

            txtOperadora.Focus();

            txtCodCompra.Text = "";
            pnCodCompra.Visible = false;
            pnfone.Visible = true;

            TrocarInfoControles(true);

            if (cmbTipo.SelectedIndex == 2 && FrmChamou == null)
            {
                BtnConfirmarPrincipal.Visible = false;
                BtnLimpar.Visible = false;

                pnCodCompra.Visible = true;
                BtnConfirmarPrincipal.Visible = true;
                BtnLimpar.Visible = true;

                txtCodCompra.Focus();

                pnfone.Visible = false;
            }
        }

        /// <summary>
        /// AccessibleName holds the operator name as it appears in nomeOperadora, and it is the
        /// lookup key used by CriarValores.
        /// </summary>
        private void btnOperadora_Click(object sender, EventArgs e)
        {
           CriarValores(((Button)sender).AccessibleName, Rec.Uf);
        }

        /// <summary>
        /// Records the operator, switches between phone and subscriber-code mode, and finds the
        /// operator serving UF. It then keeps the products whose model matches cmbTipo, creating a
        /// numbered label and button for each fixed-price product and a label plus txtValRec for a
        /// variable-price one.
        /// </summary>
        private void CriarValores(string NomeOperadora, string UF)
        {
            Operadora = NomeOperadora;
            lblOper.Text = NomeOperadora;
            txtValRec.Visible = false;
            // Reset first so a previous TV choice does not carry over to a phone operator.
            _operadoraTV = false;
            // Operadoras de TV usam o código do cliente (12 dígitos) no lugar do telefone
            if (NomeOperadora.Contains("TV") || NomeOperadora.Contains("SKY"))
            {
                TrocarInfoControles(false);
                _operadoraTV = true;
            }
            else
            {
                TrocarInfoControles();
            }

            // Unlike CarregarOperadoras, an empty state list here counts as serving every UF. When
            // no match is found, the old value buttons and the confirm button state are left as
            // they were.
            int Index = Rec.DadosProdutos.operadoras.operadora.FindIndex((i) => i.nomeOperadora.ToUpper() == NomeOperadora.ToUpper() && (i.estadosAtuantes.estadoOperadora.Contains(UF) || i.estadosAtuantes.estadoOperadora.Count == 0));
            if (Index >= 0)
            {
                //Seleciona os produtos da operadora conforme o tipo de recarga
                List<cellcardOperadorasOperadoraProdutosProduto> Produtos = Rec.DadosProdutos.operadoras.operadora[Index].produtos.produto;
                // Only index 1 (PIN) uses PIN products; indexes 0 and 2 both use ONLINE products.
                if (cmbTipo.SelectedIndex == 1) //PIN
                {
                    Produtos = Produtos.FindAll((i) => i.modeloRecarga == "PIN");
                    if (Produtos.Count == 0)
                    {
                        pnvalores.Controls.Clear();
                        BtnConfirmarPrincipal.Enabled = false;

                        Geral.Message.Show("Verifique se essa opção está disponível no modo de recarga ONLINE.", TipoMensagem.Information);
                        return;
                    }
                }
                else //Outros
                {
                    Produtos = Produtos.FindAll((i) => i.modeloRecarga == "ONLINE");

                    if (Produtos.Count == 0)
                    {
                        pnvalores.Controls.Clear();
                        BtnConfirmarPrincipal.Enabled = false;
                        Geral.Message.Show("Verifique se essa opção está disponível no modo de recarga PIN.", TipoMensagem.Information);
                        return;
                    }
                }

                BtnConfirmarPrincipal.Enabled = true;
                pnvalores.Controls.Clear();

                // Buttons sit 110 px apart, six per row, on rows at Top 13, 53, 93, 133 and 173.
                // For example, item 5 is placed at Left 570, then Left becomes 680 and is reset to
                // 20 on Top 53 for item 6. From item 24 onward everything stays on the Top 173 row
                // and extends right, reachable through pnvalores' AutoScroll.
                int Num = 0;
                int Left = 20;
                int Top = 13;

                foreach (var item in Produtos)
                {
                    if (item.precoVariavelProduto == 0)
                    {
                        //LABEL | Percorre todos os valores e cria os labels
                        Label lbl = new Label() { Name = "lblVal" + Num.ToString(), Text = (Num + 1).ToString(), Font = label10.Font, ForeColor = label10.ForeColor, Location = new Point(Left - 20, Top), AutoSize = true };
                        pnvalores.Controls.Add(lbl);

                        //BUTTON | Percorre todos os valores e criar o botões
                        Button btn = new Button() { Name = "btnVal" + Num.ToString(), Tag = item.codigoProduto, Text = item.precovendaProduto.ToString("0.00"), Size = new Size(80, 33), Location = new Point(Left, Top), FlatStyle = FlatStyle.Flat };
                        btn.FlatAppearance.BorderSize = 0;
                        // Buttons whose product name contains PROM start green, but btnValor_Click
                        // repaints every button DodgerBlue.
                        btn.BackColor = item.nomeProduto.ToUpper().Contains("PROM") ? Color.LimeGreen : Color.DodgerBlue;
                        btn.ForeColor = Color.White;
                        btn.Font = btnAmostra.Font;
                        btn.Click += btnValor_Click;

                        Left += 110;
                        if (Num == 5) { Left = 20; Top = 53; }
                        if (Num == 11) { Left = 20; Top = 93; }
                        if (Num == 17) { Left = 20; Top = 133; }
                        if (Num == 23) { Left = 20; Top = 173; }
                       


                        // Num counts only fixed-price products, so button names and label numbers
                        // stay contiguous.
                        Num++;
                        pnvalores.Controls.Add(btn);
                    }
                    else
                    {
                        //OUTRO VALOR
                        Label lb = new Label() { Name = "lblValO" + Num.ToString(), Tag = item.codigoProduto, Text = "Outro Valor Min. R$ " + item.valorMinimoProduto.ToString("0.00"), AutoSize = true, Location = new Point(Left, Top), Font = lblAmostra.Font };
                        pnvalores.Controls.Add(lb);

                        // txtValRec is a single shared box; with several variable-price products,
                        // the last one's code ends up in Tag.
                        txtValRec.Visible = true;
                        // txtValRec belongs to pngeral, not pnvalores, so Y is shifted by 210
                        // (about pnValGeral's 175 plus pnvalores' 37) to line it up with the
                        // label.
                        txtValRec.Location = new Point(Left + lb.Width + 20, 210 + lb.Location.Y);
                        txtValRec.Tag = item.codigoProduto;
                    }
                }
            }

            // Runs whether or not the operator was found, refilling the DDD with the store's DDD
            // and focusing it.
            txtDDD.SelectAll();
            txtDDD.Text = Rec.DDD;
            txtDDD.Focus();
        }

        /// <summary>
        /// Normal mode means a 9-character phone with the DDD shown; otherwise a 12-character
        /// client code with the DDD hidden. Both text boxes are cleared in either case.
        /// </summary>
        private void TrocarInfoControles(bool normal = true)
        {
            if (normal)
            {
                lblTelefone.Text = "Informe o Telefone:";
                txtFone.MaxLength = 9;
            }
            else
            {
                lblTelefone.Text = "Informe o cód. do cliente:";
                txtFone.MaxLength = 12;
            }
            txtDDD.Text = string.Empty;
            txtFone.Text = string.Empty;
            lblDDD.Visible = normal;
            txtDDD.Visible = normal;
        }

        /// <summary>
        /// Only reveals the combo; picking an entry then runs CriarValores through
        /// cmbOutras_SelectedIndexChanged.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            cmbOutras.Visible = true;
            cmbOutras.Focus();
        }

        /// <summary>
        /// Every button is repainted before the pressed one turns red, so only one is highlighted.
        /// The price is parsed back from the button text, and ValorVar false marks it as a fixed
        /// price.
        /// </summary>
        private void btnValor_Click(object sender, EventArgs e)
        {
            foreach (Control ctrl in pnvalores.Controls)
            {
                if (ctrl is Button)
                    ctrl.BackColor = Color.DodgerBlue;
            }

            CodProdSel = Convert.ToString(((Button)sender).Tag);
            ValorSel = Convert.ToDouble(((Button)sender).Text);
            ValorVar = false;
            ((Button)sender).BackColor = Color.Red;
        }

        #endregion

        #region BOTÕES

        private void btnConfirma_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Builds the online receipt text with the inline tags passed through as-is. It prints the
        /// subscriber code instead of the phone when fone is empty. A caller form receives one or
        /// two ImprimirRel calls, or a single CupomRecarga call with ValorSel; standalone uses
        /// Geral.ImprimirGerenciais.
        /// </summary>
        private void MontarCupomVincOnline(cellcard re)
        {

            StringBuilder Cup = new StringBuilder();
            Cup.AppendLine("<ce><n>RECARGA ONLINE</n></ce> ");
            Cup.AppendLine("DATA/HORA .: " + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"));
            Cup.AppendLine(NomeEmpresa);

            Cup.AppendLine("CÓD. COMPRA (no sistema da RV) =" + re.cod_online);

            Cup.AppendLine("<ce><n>" + Operadora + "</n></ce>");
            Cup.AppendLine("<n>VALOR RECARGA .: " + re.face.ToString("0.00") + "</n>");
            
            if(String.IsNullOrEmpty(re.fone))
            Cup.AppendLine("CÓD. ASSINANTE.: " + re.codigoAssinante);
            else
            Cup.AppendLine("FONE .: " + re.ddd + " " + re.fone);

            Cup.AppendLine("NSU .: " + re.nsu.ToString());

            Cup.AppendLine("<n>" + re.mensagem + "</n>");

            if (FrmChamou != null)
            {
                if (!CupomRecarga)
                {
                    // GetMethod by name finds public methods only, so the caller must expose a
                    // public ImprimirRel taking one string.
                    FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new Object[] { Cup.ToString() });
                    try
                    {
                        // Only the second copy is wrapped in try/catch, so an exception there is
                        // swallowed; the first call's exception propagates.
                        if (ViasRecarga > 1)
                            FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new Object[] { Cup.ToString() });
                    }
                    catch { }
                }
                else
                    FrmChamou.GetType().GetMethod("CupomRecarga").Invoke(FrmChamou, new Object[] { Cup.ToString(),ValorSel});
            }
            else
            {
                
                Geral.ImprimirGerenciais(Cup.ToString());
                if (ViasRecarga > 1)
                    Geral.ImprimirGerenciais(Cup.ToString());
            }
            // DoEvents lets the print finish repainting before focus returns to this form.
            System.Windows.Forms.Application.DoEvents();
            Focus();
        }
        /// <summary>
        /// Same routing as the online receipt but with PIN, lot and series lines; it prints a
        /// single copy and has no CupomRecarga branch.
        /// </summary>
        private void MontarCupomVincPIN(cellcard re)
        {
            StringBuilder Cup = new StringBuilder();
            Cup.AppendLine("<ce><n>PIN</n></ce> ");
            Cup.AppendLine("DATA/HORA .: " + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"));
            Cup.AppendLine(NomeEmpresa);

            Cup.AppendLine("CÓD. COMPRA =" + re.cod_online);

            Cup.AppendLine("<ce><n>" + Operadora + "</n></ce>");
            Cup.AppendLine("<n>VALOR RECARGA .: " + re.face.ToString("0.00") + "</n>");
            Cup.AppendLine("<n>PIN .: " + re.pin + "</n>");
            Cup.AppendLine("Lote/Serie .: " + re.lote + " / " + re.serie);

            Cup.AppendLine("<n>" + re.mensagem + "</n>");

            if (FrmChamou != null)
            {
                FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new Object[] { Cup.ToString() });
                
            }
            else
            {
                Geral.ImprimirGerenciais(Cup.ToString());
            }
            System.Windows.Forms.Application.DoEvents();
            Focus();
        }
        private void btnDesfazer_Click(object sender, EventArgs e)
        {
            // The Tag holds the cellcard stored by BtnConfirmarPrincipal_Click. Flag 1 cancels the
            // sale here and 0 confirms it in btnAutorizar_Click. Limpar runs whatever ConfirmCanc
            // returns.
            cellcard re = (cellcard)grpConfirm.Tag;
            if (Rec.ConfirmCanc(re.codigo.ToString(), 1))
            {
                Geral.Message.Show("Recarga cancelada com sucesso!");
            }
            
            Limpar();
        }

        private void btnAutorizar_Click(object sender, EventArgs e)
        {
            cellcard re = (cellcard)grpConfirm.Tag;
            if (Rec.ConfirmCanc(re.codigo.ToString(), 0))
            {
                // A receipt prints only after ConfirmCanc succeeds. Counter mode (2) uses the
                // online receipt as well.
                if (cmbTipo.SelectedIndex != 1)
                {
                    MontarCupomVincOnline(re);
                    Geral.Message.Show("Recarga confirmada com sucesso!");
                }
                else
                {
                    MontarCupomVincPIN(re);
                    Geral.Message.Show("PIN emitido com sucesso!");
                }

            }
            Limpar();

        }

        /// <summary>
        /// On Enter or Tab, an unknown DDD is rejected with the key suppressed. Otherwise, if the
        /// current operator does not serve that DDD's UF, the buttons are reloaded for that UF. If
        /// it does serve it and the UF differs from the store's, the values are rebuilt for that
        /// UF.
        /// </summary>
        private void txtDDD_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab)
            {
                int Index = DDDUfs.FindIndex((i) => i.CodEnum == txtDDD.Text);
                if (Index < 0)
                {
                    Geral.Message.Show("DDD inválido");
                    e.SuppressKeyPress = true;
                    return;
                }

                // Operadora stays null until an operator is chosen or Limpar runs. An empty name
                // matches no operator, so with nothing chosen the code takes the reload branch.
                if (Operadora == null) Operadora = "";

                if (Rec.DadosProdutos.operadoras.operadora.FindIndex((i) => i.nomeOperadora.ToUpper() == Operadora.ToUpper() && (i.estadosAtuantes.estadoOperadora.Contains(DDDUfs[Index].Descricao) || i.estadosAtuantes.estadoOperadora.Count == 0)) < 0)
                {
                    Geral.Message.Show("A operadora selecionada não trabalha nesse DDD, selecione outra.");
                    CarregarOperadoras(DDDUfs[Index].Descricao);
                }
                else
                {
                    if (Rec.Uf != DDDUfs[Index].Descricao)
                    {
                        CriarValores(Operadora, DDDUfs[Index].Descricao);
                        // CriarValores clears txtDDD and refills it with the store DDD, so the
                        // typed DDD is written back afterwards.
                        txtDDD.Text = DDDUfs[Index].CodEnum;
                        txtFone.Focus();
                    }

                    // Counter mode inside a caller form has the phone disabled, so focus skips
                    // straight to value entry.
                    if(cmbTipo.SelectedIndex == 2 && FrmChamou != null)
                    {
                        txtSelValor.Focus();
                        return;
                    }

                    txtFone.Focus();

                }
            }
        }

        private void cmbOutras_SelectedIndexChanged(object sender, EventArgs e)
        {
            // DataSource binding fires this event too; the Visible check keeps it from building
            // values before the user opens the list.
            if (cmbOutras.Visible)
            {
                CriarValores(cmbOutras.Text, Rec.Uf);
            }
        }

        private void cmbTipo_SelectedIndexChanged(object sender, EventArgs e)
        {
            //Apenas para PIN o telefone é desabilitado
            pnfone.Visible = cmbTipo.SelectedIndex != 1;
        }

        private void button1_Click_1(object sender, EventArgs e)
        {
            Rec.ConsultaLimite();
        }

        private void txtOperadora_Enter(object sender, EventArgs e)
        {
        }

        private void txtOperadora_KeyDown(object sender, KeyEventArgs e)
        {
            // Keys 1 to 4 follow the number labels beside the fixed buttons, 5 opens the
            // other-operator list, and any other text does nothing.
            if (e.KeyCode == Keys.Enter)
            {
                switch (txtOperadora.Text)
                {
                    case "1":
                        btnOperadora_Click(btnClaro, null);
                        break;
                    case "2":
                        btnOperadora_Click(btnOI, null);
                        break;
                    case "3":
                        btnOperadora_Click(btnVivo, null);
                        break;
                    case "4":
                        btnOperadora_Click(btnTIM, null);
                        break;
                    case "5":
                        button2_Click(button2, null);
                        break;
                }
            }
        }

        private void txtSelValor_Enter(object sender, EventArgs e)
        {
            lblSelOp.ForeColor = Color.Gray;
        }

        private void txtSelValor_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                if (string.IsNullOrEmpty(txtSelValor.Text))
                    return;
                // The typed number is one-based while button names are zero-based; for example,
                // "3" finds "btnVal2". A number with no matching button moves focus to the
                // free-value box when it is shown.
                Control[] Ctrl = pnvalores.Controls.Find("btnVal" + (Convert.ToInt32(txtSelValor.Text) - 1).ToString(), true);

                if (Ctrl.Length > 0)
                {
                    btnValor_Click(Ctrl[0], null);
                    BtnConfirmarPrincipal.Focus();
                }
                else
                {
                    if (txtValRec.Visible)
                    {
                        txtValRec.Focus();
                    }
                }
            }
        }

        private void txtFone_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                // Counter mode takes no value step after the phone, so focus goes to the confirm
                // button.
                if (cmbTipo.SelectedIndex == 2)
                {
                    BtnConfirmarPrincipal.Focus();
                    btnConfirma_Click(BtnConfirmarPrincipal, null);
                }
                else
                    txtSelValor.Focus();

            }
        }

        private void txtCodCompra_KeyPress(object sender, KeyPressEventArgs e)
        {
            // KeyChar 13 is Enter. The purchase is looked up by id and store number, and only
            // status "A" proceeds; "B" is reported as concluded and any other status as cancelled.
            if (Convert.ToInt32(e.KeyChar) == 13)
            {
                int IdCompra;
                if (!int.TryParse(txtCodCompra.Text, out IdCompra))
                {
                    Geral.Message.Show("Compra não encontrada!", TipoMensagem.Information);
                    return;
                }

                IDataReader dt = DAL.GetDataReader(CommandSql.Select("select nroOperador,Operadora,Valor,id,tipo,status,ddd from caixa..recargas Where id=" + IdCompra.ToString() + " and CodEmpresa = "+Geral.NumeroLoja.ToString()));
                if (dt.Read())
                {
                    string Status = Convert.ToString(dt.GetValue(5));
                    double Valor = Convert.ToDouble(dt.GetValue(2));
                    // This local shadows the Operadora property, which CriarValores then sets from
                    // it.
                    string Operadora = Convert.ToString(dt.GetValue(1));
                    string DD = Convert.ToString(dt.GetValue(6));

                    if (Status != "A")
                    {
                        Geral.Message.Show("A compra atual ja foi " + (Status == "B" ? " Concluida " : " Cancelada "), TipoMensagem.Information);
                        return;
                    }

                    // The stored DDD picks the UF for building the values, and the simulated Enter
                    // runs the same DDD and operator checks as typing. The value button whose text
                    // equals Valor.ToString("F") is then selected.
                    CriarValores(Operadora, DDDUfs.Find((i) => i.CodEnum == DD).Descricao);
                    txtDDD.Text = DD;
                    //Codigo de area
                    txtDDD_KeyDown(txtDDD, new KeyEventArgs(Keys.Enter));

                    foreach (Control ctl in pnvalores.Controls)
                    {
                        if (ctl is Button)
                        {
                            if (ctl.Text == Valor.ToString("F"))
                            {
                                btnValor_Click(ctl, null);
                            }
                        }
                    }

                    pnfone.Visible = true;
                    txtFone.Focus();
                }
                else
                {
                    Geral.Message.Show("Compra não encontrada!", TipoMensagem.Information);
                }
            }
        }
        private void FrmRecargaCelular_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Tells the caller form the screen closed by passing 1 to its public FechouTelaCarga
            // method.
            if (FrmChamou != null)
                FrmChamou.GetType().GetMethod("FechouTelaCarga").Invoke(FrmChamou, new Object[] { 1 });
            TelaRecargaAberta = false;
        }

        /// <summary>
        /// Resolves the value from the selected button or from txtValRec, then calls the sale
        /// method for cmbTipo. A non-null result is shown in grpConfirm with the cellcard in its
        /// Tag, and the main panel stays disabled until Autorizar or Desfazer runs. A null result
        /// resets the form.
        /// </summary>
        private void BtnConfirmarPrincipal_Click(object sender, EventArgs e)
        {


            if (_operadoraTV == true)
            {
                // The subscriber code is required only in online mode (index 0).
                if (String.IsNullOrEmpty(txtFone.Text) && cmbTipo.SelectedIndex == 0)
                {
                    MessageBox.Show("DIGITE O CÓDIGO DO ASSINANTE", "ATENÇÃO", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    txtFone.Focus();
                    return;
                }
                if (string.IsNullOrEmpty(CodProdSel))
                {
                    if (txtValRec.Visible)
                    {
                        if (!string.IsNullOrEmpty(txtValRec.Text))
                        {
                            CodProdSel = Convert.ToString(txtValRec.Tag);
                            ValorSel = Convert.ToDouble(txtValRec.Text);
                            ValorVar = true;

                        }
                    }
                    else
                    {
                        MessageBox.Show("SELECIONE ALGUM VALOR", "ATENÇÃO", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        txtSelValor.Focus();
                        return;

                    }
                }

            }

            if (string.IsNullOrEmpty(CodProdSel))
            {
                if (txtValRec.Visible)
                {
                    if (!string.IsNullOrEmpty(txtValRec.Text))
                    {
                        // A free value takes the product code from txtValRec.Tag and the amount
                        // from its text, and marks ValorVar so the amount is sent as variable.
                        CodProdSel = Convert.ToString(txtValRec.Tag);
                        ValorSel = Convert.ToDouble(txtValRec.Text);
                        ValorVar = true;

                    }
                    else
                    {
                        Geral.Message.Show("Selecione algum valor");
                        return;
                    }
                }
                else
                {
                    Geral.Message.Show("Selecione algum valor");
                    return;
                }
            }

            cellcard re = new cellcard();
            if (cmbTipo.SelectedIndex == 0)
            {

                if (string.IsNullOrEmpty(txtFone.Text))
                {
                    
                    if (!Geral.IsNumeric(txtFone.Text))
                    {
                        Geral.Message.Show("Número de telefone ou Cód. Assinante inválido");
                        txtFone.Focus();
                        txtFone.SelectAll();
                        return;
                    }
                }

                // For TV operators the phone argument is empty and the subscriber code goes in the
                // last argument; the variable amount is sent only when ValorVar is true, else 0.
                re = Rec.VendaOnline(Operadora, CodProdSel, NumTerminal, CodOperador, ValorSel, txtDDD.Text, (_operadoraTV == true ? "": txtFone.Text), ValorVar ? ValorSel : 0 ,(_operadoraTV == true ? txtFone.Text: ""));
            }
            else if (cmbTipo.SelectedIndex == 1)
                re = Rec.VendaPin(Operadora, CodProdSel, NumTerminal, CodOperador, ValorSel);
            else
            {
                // Standalone counter mode completes the purchase whose number was typed into
                // txtCodCompra.
                if (FrmChamou == null)
                    re = Rec.VendaOnlineBalcao(Convert.ToInt32(txtCodCompra.Text), Operadora, CodProdSel, NumTerminal, CodOperador, ValorSel, txtDDD.Text, txtFone.Text, ValorVar ? ValorSel : 0);
                else
                {
                    // Counter mode inside a caller form registers a counter sale, and a positive
                    // return is printed as the purchase code.
                    int Ret = Rec.VendaBalcao(Operadora, CodProdSel, NumTerminal, CodOperador, ValorSel, txtDDD.Text);
                    if (Ret > 0)
                    {
                        StringBuilder Cup = new StringBuilder();
                        Cup.AppendLine("<ce><n>RECARGA BALCÃO</n></ce> ");
                        Cup.AppendLine("DATA/HORA .: " + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"));
                        Cup.AppendLine("COD COMPRA" );
                        Cup.AppendLine("<e> "+Ret.ToString() + "</e> ");
                        Cup.AppendLine("<ce><n>" + Operadora + "</n></ce>");
                        Cup.AppendLine("<n>VALOR RECARGA .: " + ValorSel.ToString("0.00") + "</n>");
                        if (FrmChamou != null)
                        {
                            if(!CupomRecarga)
                            FrmChamou.GetType().GetMethod("ImprimirRel").Invoke(FrmChamou, new Object[] { Cup.ToString() });
                            else
                            FrmChamou.GetType().GetMethod("CupomRecarga").Invoke(FrmChamou, new Object[] { Cup.ToString(), ValorSel });
                        }

                    }
                    // Null skips the confirm group, so the form is reset below.
                    re = null;
                }
            }

            if (re != null)
            {
                grpConfirm.Visible = true;
                
                lblCOper.Text = Operadora;
                // TV sales show the subscriber code in the title and hide the phone label.
                lblTituloCFone.Text = (_operadoraTV == true?"Cód. Assinante: "+re.codigoAssinante:"Fone");
                lblCFone.Visible = (_operadoraTV == false);
                lblCFone.Text = "(" + re.ddd + ") " + re.fone;
                lblCValor.Text = re.face.ToString("0.00");

                grpConfirm.Tag = re;
                // grpConfirm sits on the form, outside pngeral, so its buttons stay usable while
                // the rest is locked.
                pngeral.Enabled = false;
            }
            else
            {
                Limpar();
                System.Windows.Forms.Application.DoEvents();
                Focus();
            }
        }

        private void BtnLimpar_Click(object sender, EventArgs e)
        {
            Limpar();
        }

        private void BtnSairVisibilitade_Click(object sender, EventArgs e)
        {
            // Hides the form without closing it, so FormClosing and its caller notice do not run,
            // and the static flag records that the screen is still open.
            Limpar();
            TelaRecargaAberta = true;
            this.Visible = false;
        }

        #endregion

    }
}
