/*
 * Computes PIS and COFINS for a CST code and amount, using fixed rates of 1.65% and 7.6%. Every
 * public method first checks the CST against one list of non-taxed or zero-rated codes and returns
 * 0 for those. CstTributaveis derives the taxable codes as the enum values not in that list.
 */
using System.Collections.Generic;
using System.Linq;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Notas
{
    public class TabelaPisCofins
    {
        /// <summary>
        /// For CST "01" and 123.45, this gives 123.45 × 0.0165 = 2.036925, rounded to 2.04.
        /// </summary>
        public decimal ValorPis(string cst, decimal valor)
        {
            return CalcularValor(cst, valor, _aliquotaBasePis);
        }

        /// <summary>
        /// For CST "01" and 123.45, this gives 123.45 × 0.076 = 9.3822, rounded to 9.38.
        /// </summary>
        public decimal ValorCofins(string cst, decimal valor)
        {
            return CalcularValor(cst, valor, _aliquotaBaseCofins);
        }

        public decimal AliquotaPis(string cst)
        {
            // The rate is returned as a percentage, so a taxable code gives 1.65.
            return _cstNaoTributaveisOuZerados.Contains(cst) ? 0 : _aliquotaBasePis * 100;
        }

        public decimal AliquotaCofins(string cst)
        {
            return _cstNaoTributaveisOuZerados.Contains(cst) ? 0 : _aliquotaBaseCofins * 100;
        }

        public decimal BaseCalculoPisCofins(string cst, decimal valor)
        {
            return _cstNaoTributaveisOuZerados.Contains(cst) ? 0 : valor;
        }

        decimal CalcularValor(string cst, decimal valor, decimal aliquota)
        {
            return _cstNaoTributaveisOuZerados.Contains(cst) ? 0 : (valor * aliquota).RoundDecimal(2);
        }

        /// <summary>
        /// Returns the same list instance the calculations use, not a copy.
        /// </summary>
        public List<string> CstNaoTributaveisOuZerados()
        {
            return _cstNaoTributaveisOuZerados;
        }

        public List<string> CstTributaveis()
        {
            // Each enum value is formatted as two digits, so 1 becomes "01" before it is compared
            // with the list.
            return (from object x in System.Enum.GetValues(typeof(EnumCstPisCofins))
                    where !_cstNaoTributaveisOuZerados.Exists(y => y == ((int)x).ToString("00"))
                    select ((int)x).ToString("00")).ToList();
        }

        readonly decimal _aliquotaBasePis = 0.0165m;
        readonly decimal _aliquotaBaseCofins = 0.076m;

        readonly List<string> _cstNaoTributaveisOuZerados = new List<string>
        {
            "", "04", "06", "07", "08", "09", "70", "71", "72", "74", "99"
        };
    }
}
