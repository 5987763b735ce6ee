/*
 * Gives pages lazy access to two shared objects: a Comunicacao kept in the user's session, and one
 * DALConvenio kept in the application cache and shared by every session. Each getter creates its
 * object on first access, so while HttpContext.Current exists callers get an object rather than
 * null. The Finish methods remove the stored object, so the next access builds a new one.
 */
using System.Web;
using System.Web.Caching;
using EvveTia.Classes.Convenio;

namespace WebConvenio.Classes
{
    public static class HttpContextHelper
    {
        private const string ID_COMUNICACAO = "ID_COMUNICACAO";
        private const string ID_DALCONVENIO = "ID_DALCONVENIO";

        public static Comunicacao Comunicacao
        {
            get
            {
                if (HttpContext.Current.Session[ID_COMUNICACAO] == null)
                    HttpContext.Current.Session[ID_COMUNICACAO] = new Comunicacao();

                return (Comunicacao) HttpContext.Current.Session[ID_COMUNICACAO];
            }
        }

        public static DALConvenio DAL
        {
            get
            {
                // The entry is inserted with no expiration, but the cache can still evict it; the
                // next access then creates another instance.
                if (HttpContext.Current.Cache.Get(ID_DALCONVENIO) == null)
                    HttpContext.Current.Cache.Insert(ID_DALCONVENIO, new DALConvenio(), null, Cache.NoAbsoluteExpiration,
                        Cache.NoSlidingExpiration);

                return (DALConvenio) HttpContext.Current.Cache[ID_DALCONVENIO];
            }
        }

        public static void FinishComunicacao()
        {
            if (HttpContext.Current.Session[ID_COMUNICACAO] != null)
                HttpContext.Current.Session.Remove(ID_COMUNICACAO);
        }

        public static void FinishDAL()
        {
            if (HttpContext.Current.Cache.Get(ID_DALCONVENIO) != null)
                HttpContext.Current.Cache.Remove(ID_DALCONVENIO);
        }
    }
}
