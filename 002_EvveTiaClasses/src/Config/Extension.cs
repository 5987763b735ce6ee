/*
 * Extension methods that turn loosely typed values such as database fields into numbers, booleans
 * and dates, and that reshape or validate text. Every numeric conversion funnels through ToDecimal
 * and then narrows, so they all share its parsing and culture rules. The text helpers pad, cut,
 * strip accents or keep digits, and several calculate check digits for EAN, CPF and CNPJ numbers.
 * Some members only forward to Function, Geral, DbHelper or Gerenciador.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using DalviZa.Db;

namespace EvveTia.Classes.Config
{
    /// <summary>
    /// Conversions and text helpers used across the part. Conversions read null, DBNull and text that
    /// is not a number as 0 (strings in the current culture).
    /// </summary>
    public static class Extension
    {
        /// <summary>
        /// Whitespace-only strings count as empty too, so "  " becomes 0, false or
        /// DateTime.MinValue without reaching a parser.
        /// </summary>
        private static bool Vazio(object v) => v == null || v == DBNull.Value || (v is string s && string.IsNullOrWhiteSpace(s));

        public static decimal ToDecimal(this object valor)
        {
            if (Vazio(valor)) return 0m;
            // NumberStyles.Any accepts currency symbols, group separators and parentheses, so
            // under a comma-decimal culture "1.234,5" gives 1234.5.
            if (valor is string s) return decimal.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out var d) ? d : 0m;
            // Non-string values go through Convert. A double beyond decimal range, such as
            // double.MaxValue, raises OverflowException and also gives 0, while any other
            // exception type still propagates.
            try { return Convert.ToDecimal(valor, CultureInfo.CurrentCulture); } catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException) { return 0m; }
        }
        /// <summary>
        /// The value passes through decimal first, so its precision and range are limited to what
        /// ToDecimal kept.
        /// </summary>
        public static double ToDouble(this object valor) => (double)ToDecimal(valor);
        public static float ToFloat(this object valor) => (float)ToDecimal(valor);
        /// <summary>
        /// Truncation drops the fraction toward zero, so 2.9 gives 2 and -2.9 gives -2. A decimal
        /// beyond int range, such as 3000000000, makes the cast throw OverflowException instead of
        /// returning 0.
        /// </summary>
        public static int ToInt32(this object valor) => (int)Math.Truncate(ToDecimal(valor));
        public static int ToInt(this object valor) => ToInt32(valor);
        /// <summary>
        /// The int is cast on to short, and without overflow checking only the low 16 bits survive,
        /// so 40000 becomes -25536.
        /// </summary>
        public static short ToInt16(this object valor) => (short)ToInt32(valor);
        public static long ToInt64(this object valor) => (long)Math.Truncate(ToDecimal(valor));
        public static long ToObjectInt64(this object valor) => ToInt64(valor);
        public static bool ToBool(this object valor)
        {
            if (Vazio(valor)) return false;
            if (valor is bool b) return b;
            var s = valor.ToString().Trim();
            // After trimming, only "1", "true" in any case and "S" or "s" count as true. "0", "N",
            // "yes" and the number 2 all give false.
            return s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) || s.Equals("S", StringComparison.OrdinalIgnoreCase);
        }
        public static DateTime ToDateTime(this object valor)
        {
            // DateTime.MinValue marks a missing or unreadable date, so callers compare against it
            // rather than null.
            if (Vazio(valor)) return DateTime.MinValue;
            if (valor is DateTime d) return d;
            // Text is parsed in the current culture, so a value like "03/04" is read day first or
            // month first depending on that culture.
            return DateTime.TryParse(valor.ToString(), CultureInfo.CurrentCulture, DateTimeStyles.None, out d) ? d : DateTime.MinValue;
        }
        /// <summary>
        /// Only empty input gets padrao. Text that fails to parse still returns DateTime.MinValue.
        /// </summary>
        public static DateTime ToDate(this object valor, DateTime padrao) => Vazio(valor) ? padrao : ToDateTime(valor);
        /// <summary>The date part only.</summary>
        public static DateTime ToDate(this object valor) => ToDateTime(valor).Date;
        /// <summary>
        /// Unlike ToDecimal, no exception is caught here, so converting "abc" to int throws
        /// FormatException.
        /// </summary>
        public static T ConvertTo<T>(this object valor) => Vazio(valor) ? default(T) : (T)Convert.ChangeType(valor, typeof(T), CultureInfo.CurrentCulture);

        /// <summary>
        /// AwayFromZero turns 2.345 into 2.35 and -2.345 into -2.35, where the default banker's
        /// rounding would give 2.34.
        /// </summary>
        public static decimal RoundDecimal(this decimal valor, int casas = 2) => Math.Round(valor, casas, MidpointRounding.AwayFromZero);
        public static float RoundFloat(this float valor, int casas = 2) => (float)Math.Round((decimal)valor, casas, MidpointRounding.AwayFromZero);
        /// <summary>Rounds to two places, cutting off the rest (towards zero).</summary>
        public static float RoundFloatLow(this float valor) => (float)(Math.Truncate((decimal)valor * 100m) / 100m);

        /// <summary>
        /// Equality uses the default comparer for T. A null lista gives false instead of throwing,
        /// and 3.IN(1, 2, 3) is true.
        /// </summary>
        public static bool IN<T>(this T valor, params T[] lista) => lista != null && lista.Contains(valor);

        /// <summary>
        /// A negative tamanho fails the length test and makes Substring throw.
        /// </summary>
        public static string Right(this string texto, int tamanho) => texto == null ? "" : texto.Length <= tamanho ? texto : texto.Substring(texto.Length - tamanho);
        /// <summary>True for a GTIN-8/12/13/14 whose last digit is its check digit.</summary>
        public static bool ValidadeCodeEan(this string codigo)
        {
            codigo = codigo ?? "";
            if (!(codigo.Length == 8 || codigo.Length == 12 || codigo.Length == 13 || codigo.Length == 14) || !codigo.All(char.IsDigit)) return false;
            int soma = 0;
            // Weights alternate 3, 1, 3 starting from the digit just left of the check digit. For
            // 4006381333931 the weighted sum is 89, and (10 - 9) % 10 = 1 matches the last digit.
            for (int i = codigo.Length - 2, peso = 3; i >= 0; i--, peso = peso == 3 ? 1 : 3) soma += (codigo[i] - '0') * peso;
            return (10 - soma % 10) % 10 == codigo[codigo.Length - 1] - '0';
        }
        public static string Left(this string texto, int tamanho) => texto == null ? "" : texto.Length <= tamanho ? texto : texto.Substring(0, tamanho);
        /// <summary>
        /// The text is padded and then cut, so the result is exactly tamanho long. ("ABC", 5, '0')
        /// gives "ABC00" and ("ABCDEF", 3, ' ') gives "ABC".
        /// </summary>
        public static string PadRightT(this string texto, int tamanho, char c) => (texto ?? "").PadRight(tamanho, c).Substring(0, tamanho);
        public static string PadLeftT(this string texto, int tamanho, char c)
        {
            var t = (texto ?? "").PadLeft(tamanho, c);
            // Only the rightmost tamanho characters are kept, so ("12345", 3, '0') gives "345".
            return t.Substring(t.Length - tamanho);
        }
        public static string ValuesNumeric(this string texto) => new string((texto ?? "").Where(char.IsDigit).ToArray());
        public static string ApenasNumeros(this string texto) => ValuesNumeric(texto);
        public static string ApenasLetrasNumeros(this string texto) => new string((texto ?? "").Where(char.IsLetterOrDigit).ToArray());
        /// <summary>
        /// Uses the same parse rules as ToDecimal. Null and whitespace give false.
        /// </summary>
        public static bool IsNumeric(this string texto) => decimal.TryParse(texto, NumberStyles.Any, CultureInfo.CurrentCulture, out _);
        public static string RemoverAcentos(this string texto)
        {
            if (string.IsNullOrEmpty(texto)) return texto ?? "";
            var sb = new StringBuilder();
            // FormD splits accented letters into a base letter plus combining marks, which are
            // dropped, so "ação" becomes "acao". Letters such as ß have no decomposition and stay
            // as they are.
            foreach (var c in texto.Normalize(NormalizationForm.FormD))
                if (CharUnicodeInfo.GetUnicodeCategory(c) != UnicodeCategory.NonSpacingMark) sb.Append(c);
            return sb.ToString().Normalize(NormalizationForm.FormC);
        }
        /// <summary>Without accents, line breaks, quotes and doubled spaces (and, when asked, keeping only letters, digits and spaces).</summary>
        public static string LimparTexto(this string texto, bool somenteLetrasNumeros = false)
        {
            var t = RemoverAcentos(texto);
            if (somenteLetrasNumeros) t = new string(t.Where(c => char.IsLetterOrDigit(c) || c == ' ').ToArray());
            t = t.Replace("\r", " ").Replace("\n", " ").Replace("'", "").Replace("\"", "").Trim();
            while (t.Contains("  ")) t = t.Replace("  ", " ");
            return t;
        }
        /// <summary>
        /// Doubles single quotes for use inside an SQL string literal, so d'agua becomes d''agua.
        /// The surrounding quotes are not added.
        /// </summary>
        public static string TrataStringSql(this string texto) => (texto ?? "").Replace("'", "''");
        public static string LimparCaracteres(this string texto) => Function.LimparCaracteres(texto);
        public static bool IsDate(this string texto) => Function.IsDate(texto);
        public static string LimpaPrecoSql(this string texto) => Geral.LimpaPrecoSql(texto);
        public static string FormatarPrecoSQL(this decimal valor) => Geral.FormatarPrecoSQL(valor);
        /// <summary>The digits of the text left-padded with zeros to tamanho.</summary>
        public static string FormatNumeric(this string texto, int tamanho) => ValuesNumeric(texto).PadLeft(tamanho, '0');
        /// <summary>The 44-digit access key of an NF-e taken from text such as "NFe3519...".</summary>
        public static string ChaveNfe(this string texto) => Left(ValuesNumeric(texto), 44);
        /// <summary>Modulo 10 check digit (weights 2 and 1 from the right).</summary>
        public static int DigitoModule10(this string numero)
        {
            int soma = 0, peso = 2;
            foreach (var c in ValuesNumeric(numero).Reverse())
            {
                int p = (c - '0') * peso;
                // A product above 9 is replaced by the sum of its digits, so 7×2 = 14 counts as 5.
                soma += p > 9 ? p / 10 + p % 10 : p;
                peso = peso == 2 ? 1 : 2;
            }
            int resto = soma % 10;
            // For "123", the digits 3, 2 and 1 get weights 2, 1 and 2, which gives 6+2+2 = 10. The
            // remainder is 0, so the check digit is 0.
            return resto == 0 ? 0 : 10 - resto;
        }

        /// <summary>
        /// DaysInMonth yields 28 or 29 for February depending on the year, and the time of day
        /// becomes midnight.
        /// </summary>
        public static DateTime UltimoDiaMes(this DateTime data) => new DateTime(data.Year, data.Month, DateTime.DaysInMonth(data.Year, data.Month));

        /// <summary>The numbers as an SQL IN list ("1,2,3"), "0" when empty.</summary>
        public static string ToStringIn(this IEnumerable<int> lista) => lista == null || !lista.Any() ? "0" : string.Join(",", lista);

        /// <summary>Page number pagina (counted from 1) of tamanhoPagina items.</summary>
        public static List<T> PaginacaoLista<T>(this List<T> lista, int tamanhoPagina, int pagina) => lista.Skip(tamanhoPagina * (pagina - 1)).Take(tamanhoPagina).ToList();
        /// <summary>
        /// Ceiling division, so 25 items in pages of 10 give (25+9)/10 = 3. An empty list gives 0,
        /// and a tamanhoPagina of 0 throws DivideByZeroException.
        /// </summary>
        public static int NumeroPaginaLista<T>(this List<T> lista, int tamanhoPagina) => (lista.Count + tamanhoPagina - 1) / tamanhoPagina;
        public static List<T> PagesListT<T>(this List<T> lista, int tamanhoPagina, int pagina) => PaginacaoLista(lista, tamanhoPagina, pagina);
        public static int NumberPagesListT<T>(this List<T> lista, int tamanhoPagina) => NumeroPaginaLista(lista, tamanhoPagina);
        public static void UpdateAll<T>(this List<T> lista, Func<T, bool> condicao, Action<T> acao)
        {
            // acao must not add or remove items of lista, because Where enumerates the list lazily
            // and List throws if it changes during enumeration.
            foreach (var item in lista.Where(condicao)) acao(item);
        }

        /// <summary>Pads (0: text left-aligned) or left-pads (other: right-aligned) with spaces, cutting to tamanho.</summary>
        public static string FormatString(this string texto, int tamanho, int direcao) => Function.FormatString(texto, tamanho, direcao);

        /// <summary>The highest value of the column in the object's table (0 when empty).</summary>
        public static object MaxValue<T>(this T obj, string campo) => EvveTia.Gerenciador.MaxValue(obj, campo);

        /// <summary>Sets the named property to valor, or to its type's default when valor is null.</summary>
        public static void SetValueObject<T>(this T obj, string propriedade, object valor = null)
        {
            // The property is looked up on the compile-time type T, so one declared only on a
            // subclass is not found through a base-typed variable.
            var info = typeof(T).GetProperty(propriedade);
            info.SetValue(obj, valor ?? (info.PropertyType.IsValueType ? Activator.CreateInstance(info.PropertyType) : null), null);
        }

        /// <summary>A shallow copy (same property values) of the object.</summary>
        public static T Clone<T>(this T obj) where T : class =>
            (T)typeof(object).GetMethod("MemberwiseClone", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(obj, null);
        /// <summary>
        /// Reference-typed properties such as lists stay shared between the copy and the original.
        /// </summary>
        public static T CloneObject<T>(this T obj) where T : class => Clone(obj);

        public static IDataReader GetDataReader(this IDbCommand comando, bool transaction = false) => new DbHelper().GetDataReader(comando, transaction);

        public static string GetEnumDescription(Enum valor)
        {
            var campo = valor.GetType().GetField(valor.ToString());
            var d = campo?.GetCustomAttributes(typeof(DescriptionAttribute), false).OfType<DescriptionAttribute>().FirstOrDefault();
            // Falls back to the member name when there is no Description attribute. A combined
            // flags value finds no field and returns its "A, B" text.
            return d?.Description ?? valor.ToString();
        }

        public static bool ValidadeCpf(string cpf)
        {
            // Formatting is stripped first, so "123.456.789-09" is checked as 12345678909.
            cpf = ValuesNumeric(cpf);
            // Repeated digits such as 11111111111 satisfy the check-digit arithmetic, so they are
            // rejected here.
            if (cpf.Length != 11 || cpf.Distinct().Count() == 1) return false;
            // Weights run from n+1 down to 2, which is 10 to 2 for the first check digit and 11 to
            // 2 for the second. A remainder below 2 gives digit 0.
            int Dig(int n) { int s = 0; for (int i = 0; i < n; i++) s += (cpf[i] - '0') * (n + 1 - i); int r = s % 11; return r < 2 ? 0 : 11 - r; }
            return Dig(9) == cpf[9] - '0' && Dig(10) == cpf[10] - '0';
        }

        public static bool ValidadeCnpj(string cnpj)
        {
            cnpj = ValuesNumeric(cnpj);
            if (cnpj.Length != 14 || cnpj.Distinct().Count() == 1) return false;
            // The first check digit uses 12 weights and the second uses 13, which also cover the
            // first check digit. Remainders 0 and 1 give digit 0.
            int Dig(int n) { int[] p = n == 12 ? new[] { 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2 } : new[] { 6, 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2 }; int s = 0; for (int i = 0; i < n; i++) s += (cnpj[i] - '0') * p[i]; int r = s % 11; return r < 2 ? 0 : 11 - r; }
            return Dig(12) == cnpj[12] - '0' && Dig(13) == cnpj[13] - '0';
        }
    }
}
