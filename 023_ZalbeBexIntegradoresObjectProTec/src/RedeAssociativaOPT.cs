/*
 * Keeps the configuration of every associated network and hands one entry to each service call.
 * GetRedeAssociativaOpts builds the full table. GetRedeAssociada picks the entry whose Associativa
 * matches and, if the ObjectProTec.Url setting is present, points it at that address.
 */
using System.Collections.Generic;
using System.Linq;

namespace ZalbeBex.Integradores.ObjectProTecnologia
{
	public class RedeAssociativaOPT
	{
        public string Nome { get; set; }
        public string Url { get; set; }
        /// <summary>
        /// No entry in GetRedeAssociativaOpts sets a token, so all five share this initial value.
        /// </summary>
        public string TokenAutorizacao { get; set; } = "YOUR_AUTHORIZATION_TOKEN";
        public RedeAssociativa Associativa { get; set; }


        /// <summary>
        /// Builds new objects on every call, so a changed Url or token on one returned entry never
        /// reaches later lookups.
        /// </summary>
        public static List<RedeAssociativaOPT> GetRedeAssociativaOpts()
        {
            return new List<RedeAssociativaOPT>()
            {
                new RedeAssociativaOPT
                {
                    Associativa = RedeAssociativa.RedeSomaDrogarias,
                    Nome = "Rede Soma Drogarias",
                    Url = "http://soma.clienteshow.com.br",
                },
                new RedeAssociativaOPT
                {
                    Associativa = RedeAssociativa.RedeOmega,
                    Nome = "Rede Omega",
                    Url = "http://omega.clienteshow.com.br",
                },
                new RedeAssociativaOPT
                {
                    Associativa = RedeAssociativa.GrupoMultifarma,
                    Nome = "Grupo Multifarma",
                    Url = "http://multifarma.clienteshow.com.br",
                },
                new RedeAssociativaOPT
                {
                    Associativa = RedeAssociativa.RedeSmallFarmaDrogaris,
                    Nome = "Rede SmallFarma Drogaris",
                    Url = "http://smallfarma.clienteshow.com.br",
                },
                new RedeAssociativaOPT
                {
                    Associativa = RedeAssociativa.RedeUsifarma,
                    Nome = "Rede Usifarma",
                    Url = "http://usifarma.clienteshow.com.br",
                },
            };
        }

        /// <summary>
        /// When set, every network is reached at this address instead of its own host (app setting
        /// "ObjectProTec.Url", e.g. a stand-in on http://127.0.0.1:PORT).
        /// </summary>
        public static string UrlServidor { get; } = System.Configuration.ConfigurationManager.AppSettings["ObjectProTec.Url"];

        public static RedeAssociativaOPT GetRedeAssociada(RedeAssociativa redeAssociativa)
        {
            // A value without an entry, such as (RedeAssociativa)7, gives null, and every
            // OPTMetodos method then throws NullReferenceException reading rede.Url.
            var rede = GetRedeAssociativaOpts().FirstOrDefault(o => o.Associativa == redeAssociativa);
            // The setting is read once when the type initializes; an empty or missing value keeps
            // each network's own host.
            if (rede != null && !string.IsNullOrEmpty(UrlServidor)) rede.Url = UrlServidor;
            return rede;
        }
    }
}
