/*
 * Three message enums with explicit integer values, so each member keeps its number if members are
 * reordered.
 */
using System;

namespace EvveTia
{
    public enum Mensagem
    {
        Ok = 0, Question = 1, QuestionCancela = 2, OKCancela = 3
    }
    public enum ButoesMensagem
    {
        Cancela = 0, Ok = 1, Yes = 2, No = 3
    }
    public enum TipoMensagem
    {
        Normal = 0, Afirmation = 1, Exclamation = 2, Question = 3, Information = 4, Bloqueio = 5, Erro=6, Progress = 7
    }
}
