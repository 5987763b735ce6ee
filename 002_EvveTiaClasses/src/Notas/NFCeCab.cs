/*
 * Declares NFCeCab as an NFSaidaCab subtype with no members of its own, so it carries whatever
 * NFSaidaCab defines, and CorrecaoNfceNaoEnviada builds on it.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.ControleImpressoras;
using EvveTia.Classes.Cupom;
using EvveTia.Classes.ObjetosBalcao.CFe;
using EvveTia.Classes.ObjetosBalcao.CFe.Util;
using EvveTia.Classes.Perifericos;
using EvveTia.Classes.Perifericos.Impressoras;
using EvveTia.Classes.Validacoes;
using EvveTia.Controles.Caixa;
using DalviZa.Db;
using DalviZa.Extensoes;
using DalviZa.Logs;
using MaximusModel;

namespace EvveTia.Classes.Notas
{
    public class NFCeCab : NFSaidaCab
    {
    }
}
