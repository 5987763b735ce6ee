/*
 * Runs a public method, named by string, on a given object in a background thread while this
 * borderless form stays on screen. Load starts the thread, and the worker only sets blnFim and
 * blnErro. The designer's 500 ms timer polls those flags on the UI thread and closes the form,
 * setting DialogResult to Abort on failure. AtualizarMensagem lets the running method change the
 * label from any thread.
 */
using EvveTia.Classes.Geral;
using System;
using System.Threading;
using System.Windows.Forms;

namespace EvveTia
{
    public partial class FrmMensProg : Form
    {
        #region Atributos
        Thread trd;
        AtualizarLabel Atl;
        bool blnFim;
        bool blnErro;
        object Refer;
        string Metodo;
        object[] Parametros;
        #endregion

        #region Propriedades
        public int TpAtuali { get; set; }

        #endregion

        #region Metodos
        /// <summary>
        /// Cria Form de Mensagem de Progresso
        /// </summary>
        public FrmMensProg(object Referencia, string Metodo)
        {
            Refer = Referencia;
            this.Metodo = Metodo;
            InitializeComponent();

            Atl = AtualizarMensagem;
        }
        /// <summary>
        /// Parametros goes straight to MethodInfo.Invoke, so it must match the target method's
        /// parameters; the other constructor leaves it null, which suits a parameterless method.
        /// </summary>
        public FrmMensProg(object Referencia, string Metodo, object[] Parametros)
        {
            Refer = Referencia;
            this.Metodo = Metodo;
            this.Parametros = Parametros;
            InitializeComponent();

            Atl = AtualizarMensagem;
        }

        public string Mensagem
        {
            set
            {
                AtualizarMensagem(value);
            }
        }

        /// <summary>
        /// Chama Ao Carregar o Formularios
        /// </summary>
        private void FrmCalcItem_Load(object sender, EventArgs e)
        {
            trd = new Thread(Processa);
            trd.Start();
        }

        private void Processa()
        {
            try
            {
                // GetMethod finds only public methods; a missing name or ambiguous overloads fail
                // here and are caught below.
                Refer.GetType().GetMethod(Metodo).Invoke(Refer, Parametros);
                blnFim = true;
            }
            catch(Exception e)
            {
                // Reflection wraps the target's exception in TargetInvocationException, so the
                // inner one is shown to give the real message.
                Exception erro = e is System.Reflection.TargetInvocationException && e.InnerException != null ? e.InnerException : e;
                Geral.Message.Show(erro.Message);
                blnErro = true;
                blnFim = true;
            }
        }

        private delegate void AtualizarLabel(string Texto);
        public void AtualizarMensagem(string Mensagem)
        {
            // When called from the worker thread, it re-enters itself on the UI thread through
            // Invoke, which waits until the label is updated.
            if (lblMensagem.InvokeRequired)
            {
                AtualizarLabel TmpM = AtualizarMensagem;
                Invoke(TmpM, Mensagem);
            }
            else
            {
                lblMensagem.Text = Mensagem;
            }
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
            if (blnFim)
            {
                if (blnErro)
                {
                    DialogResult = DialogResult.Abort;
                }
                Close();
            }
        }

        /// <summary>
        /// Chama ao Fechar o Form
        /// </summary>
        private void FrmCalcItem_FormClosing(object sender, FormClosingEventArgs e)
        {
            GC.Collect();            
        }
        #endregion
    }
}
