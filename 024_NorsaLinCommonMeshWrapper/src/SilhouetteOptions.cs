/*
 * Wraps a tSilhouetteOptions struct that internal callers create and pass in, since the only
 * constructor takes an existing pointer. The wrapper then owns it. CleanUp deletes it on Dispose
 * and nulls the field, so later calls do nothing and Instance returns null.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class SilhouetteOptions : IDisposable
    {
        protected tSilhouetteOptions* m_instance;

        internal SilhouetteOptions(tSilhouetteOptions* instance)
        {
            m_instance = instance;
        }

        internal tSilhouetteOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        protected void CleanUp()
        {
            if (m_instance != null)
            {
                delete(m_instance);
                m_instance = null;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                CleanUp();
            }
            else
            {
                CleanUp();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
