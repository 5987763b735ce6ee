/*
 * Looks up tax rules for one product on the iMendes service for the current store while a wait
 * form is shown. ConsultarIMendes loads the company and, for companies outside Simples Nacional,
 * may prompt for a bracket code and save it. ThreadConsultaImendes wraps the product in an Envio,
 * and CrieThreadDeEnvioDeProdutoParaImendes sends it on a worker thread while the UI thread pumps
 * messages. The reply's rules are then adjusted by regime before being returned. Exceptions raised
 * on the worker are logged and rethrown on the calling thread.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using EvveTia.Classes.iMendes.Envio;
using EvveTia.Classes.iMendes.Retorno;
using EvveTia.Forms;
using DalviZa.Util;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace EvveTia.Classes.iMendes
{
    public class ConsultaImendes
    {
        /// <summary>
        /// Looks up tax rules for one product for the current store. A missing company or a failed
        /// request throws; an empty reply returns null.
        /// </summary>
        public Retorno.Retorno ConsultarIMendes(produto produtoParaEnviar)
        {
            EmpresaNf empresa = EmpresaNf.GetFindEmpresa(Geral.Geral.NumeroLoja);
            // Passed by value, so whatever the helper finds does not come back here; it stays 0.
            int codFaixaImendes = 0;

            if (empresa == null)
            {
                throw new ValidacaoImendesException("Selecione uma empresa.");                
            }             

            // The company's TipoRegEmp text is compared with the enum member's name.
            if (empresa.TipoRegEmp != EnumSiglaRegimeTributario.SimplesNacional.ToString())
            {
                empresa = VerifiqueAtualizacaoCodFaixaEnquadramento(empresa, codFaixaImendes);
            }              

            if (empresa == null)
                return null;

            // The form is shown without blocking and is closed and disposed on both the success
            // and the error path.
            frmWait wait = new frmWait();
            wait.lblTexto.Text = "Consultando a IMendes, aguarde...";
            wait.Show();

            Retorno.Retorno retorno = null;
            try
            {
                retorno = ThreadConsultaImendes(empresa, produtoParaEnviar);
            }
            catch (Exception ex)
            {
                wait.Close();
                wait.Dispose();
                throw ex;
            }

            wait.Close();
            wait.Dispose();

            if (retorno == null)
                return null;

            return retorno;
        }

        /// <summary>
        /// Prompts for a bracket code only when the stored code is 0 and either the regime is above
        /// the ME/EPP value, or it equals ME/EPP and the Simples ICMS rate has no bracket in the
        /// table. A table match only suppresses the prompt; the matched code is not written to
        /// empresa. For example, code 0, ME/EPP and rate 5.47 finds bracket 2, so no prompt appears
        /// and CodFaixaImendes stays 0.
        /// </summary>
        private EmpresaNf VerifiqueAtualizacaoCodFaixaEnquadramento(EmpresaNf empresa, int codFaixaImendes)
        {
            if (empresa.CodFaixaImendes == 0 && (empresa.RegimeTrib > (int)EnumRegimeTrib.MicroEmpresaOuEmpresaDePequenoPorte || 
                (empresa.CodFaixaImendes == 0 && empresa.RegimeTrib == (int)EnumRegimeTrib.MicroEmpresaOuEmpresaDePequenoPorte && 
                    !ObterCodFaixaSimplesNacional(empresa.AliquotaICMSSN, out codFaixaImendes))))
            {
                FrmInput input = new FrmInput();
                input.SetarMensagem("Informe a Faixa de Enquadramento:");
                input.ShowDialog();

                if (!input.Retorno.IsNumeric())
                {
                    throw new ValidacaoImendesException("O Código da Faixa de Enquadramento está incorreto.");
                }

                // Convert.ToInt16 throws on numeric text outside the short range, such as 40000.
                empresa.CodFaixaImendes = Convert.ToInt16(input.Retorno);

                // When the prompt is reached, codFaixaImendes is 0: either the regime test
                // short-circuited and the value passed in (0) remains, or the table lookup failed
                // and set it to 0. Entering 7 saves 7; entering 0 saves nothing.
                if (codFaixaImendes != empresa.CodFaixaImendes)
                    AtualizarFaixaEnquadramento(empresa.CodEmpresa, empresa.CodFaixaImendes);
            }

            return empresa;
        }

        /// <summary>
        /// Writes the bracket code to the company row. The scalar result is ignored.
        /// </summary>
        private void AtualizarFaixaEnquadramento(int codEmpresa, int codFaixaImendes)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append($"UPDATE soldarenNew..EmpresaNf SET CodFaixaImendes = {codFaixaImendes} WHERE CodEmpresa = {codEmpresa};");
            DAL.ExecuteScalar(CommandSql.Select(sql.ToString()));
        }

        /// <summary>
        /// Builds an Envio for the company holding the single product and returns the worker's
        /// result.
        /// </summary>
        private Retorno.Retorno ThreadConsultaImendes(EmpresaNf empresa, produto produtoParaEnvio)
        {            
            try
            {
                Retorno.Retorno retornoDaConsulta = null;
                Envio.Envio envio = new Envio.Envio(empresa);
                envio.AdicioneProdutoNaListaDeConsultas(produtoParaEnvio);
                retornoDaConsulta = CrieThreadDeEnvioDeProdutoParaImendes(envio);
                return retornoDaConsulta;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Returns null at once when the Envio holds no products. Otherwise the worker writes the
        /// captured retornoDaConsulta and erroThread, and they are read only after the thread has
        /// ended.
        /// </summary>
        public Retorno.Retorno CrieThreadDeEnvioDeProdutoParaImendes(Envio.Envio envio)
        {
            Retorno.Retorno retornoDaConsulta = null;
            Exception erroThread = null;
            
            if (envio.ObtenhaTotalDeProdutosParaEnvio() == 0)
            {
                return retornoDaConsulta;
            }

            Thread thread = new Thread(() =>
            {
                try
                {
                    retornoDaConsulta = ObtenhaProdutoNaImendes(envio);
                    // A null reply skips both regime adjustments and is returned as null.
                    if (retornoDaConsulta == null)
                        return;

                    // The regime letter comes from the Envio header. "S" and "P" select the two
                    // adjustments, and any other letter leaves the rules as received.
                    if (EhRegimeSimplesNacional(envio))
                    {
                        AplicarRegraParaSimplesNacional(retornoDaConsulta);
                    }

                    if (EhRegimeLucroPresumido(envio))
                    {
                        AplicarRegraParaLucroPresumido(retornoDaConsulta);
                    }
                }
                catch (Exception ex)
                {
                    Log.GerarLog(ex, "FrmProdAltGlobal", "Consulta iMendes");
                    // The exception is kept and rethrown on the calling thread after the worker ends.
                    erroThread = ex;
                }
            });

            thread.Start();
            // DoEvents keeps the window responsive while the worker runs, so other UI events can
            // be handled during the wait.
            while (thread.IsAlive)
                Application.DoEvents();

            if (erroThread != null)
                throw erroThread;


            return retornoDaConsulta;
        }        
        private bool EhRegimeLucroPresumido(Envio.Envio envio)
        {
            return envio.cabecalho.regimeTrib == "P";
        }  
        private bool EhRegimeSimplesNacional(Envio.Envio envio)
        {
            return envio.cabecalho.regimeTrib == "S";
        }        
        private void AplicarRegraParaSimplesNacional(Retorno.Retorno retorno)
        {
            // For Simples Nacional, every rule in every group takes its CSOSN as its CST.
            retorno.grupo.ForEach(g => g.regra.ForEach(r => r.cst = r.csosn));
        }

        private void AplicarRegraParaLucroPresumido(Retorno.Retorno retorno)
        {
            foreach (var grupo in retorno.grupo)
            {
                foreach (var regra in grupo.regra)
                {
                    // Under Lucro Presumido, only CST "050" is rewritten, to "070"; other codes
                    // pass through.
                    if (regra.cst == "050")
                    {
                        regra.cst = "070";
                    }
                }
            }
        }
        /// <summary>
        /// Sends the Envio as JSON and returns the deserialized reply, which can be null.
        /// </summary>
        public Retorno.Retorno ObtenhaProdutoNaImendes(Envio.Envio envio)
        {
            EnvioDeJsonParaIMendes envioDeJson =  new EnvioDeJsonParaIMendes();
            Retorno.Retorno retorno = envioDeJson.EnviarJsonParaIMendes<Retorno.Retorno>(envio);
            return retorno;
        }

        /// <summary>
        /// Matches the rate by exact float equality and takes the first hit. For example, 7.60
        /// gives code 5 and true, while 7.61 gives 0 and false.
        /// </summary>
        private bool ObterCodFaixaSimplesNacional(float aliquotaICMSSN, out int codFaixa)
        {
            var faixas = ObterFaixasSimplesNacional();
            var retorno = faixas.Where(x => x.aliquotaIcms == aliquotaICMSSN).Select(x => new { x.codFaixa }).FirstOrDefault();

            if (retorno != null)
            {
                codFaixa = retorno.codFaixa;
                return true;
            }
            else
            {
                codFaixa = 0;
                return false;
            }
        }

        /// <summary>
        /// A fixed table of 20 brackets, rebuilt on every call. crt is left at 0.
        /// </summary>
        private List<Faixa> ObterFaixasSimplesNacional()
        {
            List<Faixa> faixas = new List<Faixa>();
            faixas.Add(new Faixa { codFaixa = 1, aliquotaIcms = 4 });
            faixas.Add(new Faixa { codFaixa = 2, aliquotaIcms = 5.47f });
            faixas.Add(new Faixa { codFaixa = 3, aliquotaIcms = 6.84f });
            faixas.Add(new Faixa { codFaixa = 4, aliquotaIcms = 7.54f });
            faixas.Add(new Faixa { codFaixa = 5, aliquotaIcms = 7.60f });
            faixas.Add(new Faixa { codFaixa = 6, aliquotaIcms = 8.28f });
            faixas.Add(new Faixa { codFaixa = 7, aliquotaIcms = 8.36f });
            faixas.Add(new Faixa { codFaixa = 8, aliquotaIcms = 8.45f });
            faixas.Add(new Faixa { codFaixa = 9, aliquotaIcms = 9.03f });
            faixas.Add(new Faixa { codFaixa = 10, aliquotaIcms = 9.12f });
            faixas.Add(new Faixa { codFaixa = 11, aliquotaIcms = 9.95f });
            faixas.Add(new Faixa { codFaixa = 12, aliquotaIcms = 10.04f });
            faixas.Add(new Faixa { codFaixa = 13, aliquotaIcms = 10.13f });
            faixas.Add(new Faixa { codFaixa = 14, aliquotaIcms = 10.23f });
            faixas.Add(new Faixa { codFaixa = 15, aliquotaIcms = 10.32f });
            faixas.Add(new Faixa { codFaixa = 16, aliquotaIcms = 11.23f });
            faixas.Add(new Faixa { codFaixa = 17, aliquotaIcms = 11.32f });
            faixas.Add(new Faixa { codFaixa = 18, aliquotaIcms = 11.42f });
            faixas.Add(new Faixa { codFaixa = 19, aliquotaIcms = 11.51f });
            faixas.Add(new Faixa { codFaixa = 20, aliquotaIcms = 11.61f });

            return faixas;
        }

    }
}
