/*
 * Shows a message through a newly built FrmMessagem on each Show call and returns that form's
 * Retorno byte; the field keeps the latest form so Close can reach it.
 */
namespace EvveTia
{
    public class Msg
    {
        private FrmMessagem frm;
        public byte Show(string Texto)
        {
            frm = new FrmMessagem(Texto);
            frm.ShowDialog();
            return frm.Retorno();
        }
        public byte Show(string Texto, TipoMensagem Tipo)
        {
            frm = new FrmMessagem(Texto, Tipo);
            // Progress forms open non-modally, so Retorno is read at once and the form stays up
            // until Close; other types block until dismissed.
            if (Tipo == TipoMensagem.Progress)
            {
                frm.Show();
            }
            else
            {
                frm.ShowDialog();
            }
            return frm.Retorno();
        }
        public byte Show(string Texto, TipoMensagem Tipo, Mensagem Mensagem)
        {
            frm = new FrmMessagem(Texto, Tipo, Mensagem);
            frm.ShowDialog();
            return frm.Retorno();
        }
        public void Close()
        {
            // Acts only on the form from the most recent Show call.
            frm.Fechar();
        }
    }
}
