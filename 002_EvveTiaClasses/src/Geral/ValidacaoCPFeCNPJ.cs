/*
 * Checks CPF and CNPJ numbers by recomputing their two check digits with the modulo 11 rule and
 * comparing them with the digits given. ValidarCpf accepts either kind. After trimming and
 * removing dots and dashes, it checks 11-character input as a CPF and passes anything longer to
 * ValidadeCnpj, which also removes slashes.
 */
using System;

namespace EvveTia.Classes.Geral
{
    public class ValidacaoCPFeCNPJ
    {

        public static Boolean ValidadeCnpj(String value)
        {
            // Parsing the stripped text as a number rejects an all-zero CNPJ. Empty text, other
            // characters, or too many digits make Convert.ToInt64 throw here before any false is
            // returned.
            if (Convert.ToInt64(value.Trim().Replace(".", "").Replace("-", "").Replace("/", "")) == 0)
            {
                return false;
            }

            int[] multiplicador1 = new int[] { 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2 };
            int[] multiplicador2 = new int[] { 6, 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2 };
            int soma;
            int resto;

            value = value.Trim();
            value = value.Replace(".", "").Replace("-", "").Replace("/", "");  
            if (value.Length != 14)
                return false;

            String tempCnpj = value.Substring(0, 12);
            soma = 0;
            for (int i = 0; i < 12; i++)
                soma += int.Parse(tempCnpj[i].ToString()) * multiplicador1[i];

            // Check digit rule: a remainder below 2 gives 0, otherwise the digit is 11 minus the
            // remainder. A sum of 102 leaves a remainder of 3, so the digit is 8.
            resto = (soma % 11);
            if (resto < 2)
                resto = 0;
            else
                resto = 11 - resto;

            // The first check digit is appended, and the second is computed over all 13 digits
            // with the longer weight table.
            String digito = resto.ToString();
            tempCnpj = tempCnpj + digito;
            soma = 0;
            for (int i = 0; i < 13; i++)
                soma += int.Parse(tempCnpj[i].ToString()) * multiplicador2[i];

            resto = (soma % 11);
            if (resto < 2)
                resto = 0;
            else
                resto = 11 - resto;

            digito = digito + resto.ToString();

            // EndsWith compares the two computed digits with the last two characters; the length
            // was already fixed at 14 above.
            return value.EndsWith(digito);
        }
        public static bool ValidarCpf(string value)
        {            
            value = value.Trim();
            value = value.Replace("-", "");
            value = value.Replace(".", "");

            // Longer input may be a CNPJ, including one that still contains a slash. This method
            // does not strip slashes, but ValidadeCnpj does.
            if (value.Length != 11)
            {
                if (value.Length > 11)
                    return ValidadeCnpj(value);
                else
                    return false;
            }
                

            string cpf;
            int[] numeros;
            int digito1 = 0;
            int digito2 = 0;

            cpf = value.Trim();
            cpf = cpf.Replace("-", "");
            cpf = cpf.Replace(".", "");
            if (cpf.Length != 11)
            {
                return false;

            }
            else if (cpf.Equals("00000000000") || cpf.Equals("11111111111") || cpf.Equals("22222222222") || cpf.Equals("33333333333") || cpf.Equals("44444444444") || cpf.Equals("55555555555") || cpf.Equals("66666666666") || cpf.Equals("77777777777") || cpf.Equals("88888888888") || cpf.Equals("99999999999"))
            {
                
                return false;
            }
            // Any non-digit character fails here, before int.Parse below could throw on it.
            foreach (char c in cpf)
            {
                if (!Char.IsNumber(c))
                {
                    
                    return false;
                }

            }


            numeros = new int[11];

            for (int i = 0; i < cpf.Length; i++)
            {
                numeros[i] = int.Parse(cpf[i].ToString());
            }

            // One pass over the first nine digits builds both sums: weights 10 down to 2 for the
            // first digit and 11 down to 3 for the second. The second sum still lacks the weight-2
            // term for the tenth digit. For 111444777 the sums are 162 and 198.
            for (int i = 0; i < numeros.Length - 2; i++)
            {
                digito1 += numeros[i] * (10 - i);
                digito2 += numeros[i] * (11 - i);

            }
            //VERIFICA DÍGITO 1

            digito1 = digito1 % 11;

            if (digito1 < 2)
            {
                digito1 = 0;
            }
            else
            {
                // In the example, 162 % 11 is 8, so the first digit is 3.
                digito1 = 11 - digito1;
            }

            if (numeros[9] != digito1) //CPF INVÁLIDO
            {
                return false;
            }




            // Adds the tenth digit's weight of 2 using the computed first digit: 198 + 3 × 2 =
            // 204. Then 204 % 11 is 6, giving 5, so 111.444.777-35 passes.
            digito2 = digito2 + (digito1 * 2);

            digito2 = digito2 % 11;

            if (digito2 < 2)
            {
                digito2 = 0;
            }
            else
            {
                digito2 = 11 - digito2;

            }
            if (numeros[10] != digito2) //VERIFICA DÍGITO 2
            {
                return false;
            }
            return true;
        }
       

    }
}
