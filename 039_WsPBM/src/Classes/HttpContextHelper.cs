/*
 * Removes the ID_COMUNICACAO entry from the application cache, checking first that it exists.
 */
using System.Web;
using System.Web.UI;

namespace WsPBM.Classes
{
    public static class HttpContextHelper
    {
        private const string ID_COMUNICACAO = "ID_COMUNICACAO";

        public static void FinishComunicacao()
        {

            if (HttpContext.Current.Cache.Get(ID_COMUNICACAO) != null)
                HttpContext.Current.Cache.Remove(ID_COMUNICACAO);
        }


    }
    }
