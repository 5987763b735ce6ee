/*
 * Collects the company CNPJs from EmpresaNF and sends them to servicos.VerificarCliente, along
 * with the CNPJ of the current store. It saves the validation date and the returned messages,
 * encrypted, in the general configuration. It then asks VerificarSistema for a product code and
 * rewrites W_PRODUTODET only when that code differs from the one implied by the stored hash. Every
 * exception is swallowed, so a failed run leaves the configuration unchanged from that point on.
 */
using System.Collections.Generic;
using DalviZa.Db;
using System.Data;
using DalviZa;
using EvveTia.Classes.Config;
using System.Text;
using DalviZa.Util;
using SolraRex.WsMaximus;
using System;

namespace SolraRex.TarefasAgendada
{
    public class ValidarCliente : ITarefaInterna
    {
        public void ExecutarRotina(Servicos servicos = null)
        {
            try
            {
                List<string> lstCnpj = new List<string>();
                string cnpj = string.Empty;

                using (IDataReader _idr = _db.GetDataReader(DbHelper.CriarComando(@"SELECT CNPJ, CodEmpresa FROM soldarenNEW..EmpresaNF WHERE cnpj <> '11111111111111'")))
                {
                    while (_idr.Read())
                    {
                        lstCnpj.Add(Convert.ToString(_idr.GetValue(0)));

                        // A store number of 0 is treated as 1. If several rows match, the last one
                        // wins; if none match, cnpj stays empty.
                        if (Convert.ToInt32(_idr.GetValue(1)) == (GerenciadorStatico.NumeroLoja == 0 ? 1 : GerenciadorStatico.NumeroLoja))
                        {
                            cnpj = Convert.ToString(_idr.GetValue(0));
                        }
                    }
                }

                string[] resValidacao = null;

                try
                {
                    // A null servicos or a failing call leaves resValidacao null, so nothing at
                    // all is written below.
                    resValidacao = servicos.VerificarCliente(lstCnpj.ToArray(), cnpj);
                }
                catch { }

                if (resValidacao == null)
                    return;

                StringBuilder sbNerroNcritico = new StringBuilder();

                if (resValidacao.Length != 0)
                {
                    foreach (string t in resValidacao)
                    {
                        // Each message gets a leading '#': ["A","B"] gives "#A#B", and an empty
                        // array stores an empty string.
                        sbNerroNcritico.Append("#" + t);
                    }
                }

                DateTime dataAtual = DateTime.Today;

                DataBaseExtensoes.GravarConfigGeral("D_DATAULTVALIDACAO", Criptografia.EncryptPassword(dataAtual.ToString("dd/MM/yyyy")));
                DataBaseExtensoes.GravarConfigGeral("D_STATUSVALIDDET", Criptografia.EncryptPassword(sbNerroNcritico.ToString()));

                //Valida o produto.
                int resValidacaoProd = servicos.VerificarSistema(cnpj);
                string x = ConfiguracaoGeral.W_PRODUTODET;
                // A stored SHA1 of "DETGESTAO" maps to 1 and any other value maps to 2. Example: a
                // stored "DETFACIL" hash gives 2, and a service result of 1 then triggers the
                // rewrite.
                int y = (x != Criptografia.CriptografarSHA1("DETGESTAO")) ? 2 : 1;

                if (resValidacaoProd != y)
                {
                    // Any result other than 1 writes the "DETFACIL" hash.
                    DataBaseExtensoes.GravarConfigGeral("W_PRODUTODET", Criptografia.CriptografarSHA1(resValidacaoProd == 1 ? "DETGESTAO" : "DETFACIL"));
                }
            }
            catch
            {
                return;
            }
        }

        /// <summary>
        /// Used only for the EmpresaNF reader above.
        /// </summary>
        public DalviZa.Db.DbHelper _db = new DbHelper();
    }
}
