/*
 * Declares NFCeItens as an NFSaidaItens subtype that adds no members.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Cupom;
using EvveTia.Classes.Validacoes;
using DalviZa.Db;
using MaximusModel;
using MaximusModel.Complementos;
using MaximusModel.Nfe.Produto;
using Newtonsoft.Json;

namespace EvveTia.Classes.Notas
{
    public class NFCeItens : NFSaidaItens
    {
    }
}
