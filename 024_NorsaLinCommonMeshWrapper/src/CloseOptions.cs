/*
 * Exposes a native tCloseOptions struct to C#. RemoveTJunctions reads and writes its
 * fRemoveTJunctions field in place, and Instance passes the raw pointer onward. Dispose frees the
 * struct via CleanUp.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class CloseOptions : IDisposable
    {
        protected tCloseOptions* m_instance;

        public CloseOptions()
        {
            m_instance = new_tCloseOptions();
        }

        /// <summary>
        /// Adopts an existing struct instead of allocating one. The wrapper then owns it, because
        /// CleanUp frees whatever m_instance holds, so the caller must not free it as well.
        /// </summary>
        internal CloseOptions(tCloseOptions* instance)
        {
            m_instance = instance;
        }

        internal tCloseOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        /// <summary>
        /// Clearing the field after delete makes repeated Dispose calls do nothing.
        /// </summary>
        protected void CleanUp()
        {
            if (m_instance != null)
            {
                delete(m_instance);
                m_instance = null;
            }
        }

        public bool RemoveTJunctions
        {
            get
            {
                return m_instance->fRemoveTJunctions;
            }
            set
            {
                m_instance->fRemoveTJunctions = value;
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
