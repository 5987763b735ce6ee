/*
 * Exception type for iMendes validation failures; its message states what to fix.
 */
using System;

namespace EvveTia.Classes.iMendes
{
    public class ValidacaoImendesException : Exception
    {
        public ValidacaoImendesException(string mensagemRetorno) : base(mensagemRetorno)
        {
        }
    }
}
