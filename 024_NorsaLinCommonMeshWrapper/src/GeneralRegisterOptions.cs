/*
 * Wraps a native tGeneralRegisterOptions struct, whose fCullFacets flag CullFacets reads and
 * writes in place. The public constructor allocates the struct, and a protected one lets derived
 * classes supply it. Either way CleanUp frees it on Dispose, and Instance then returns null.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class GeneralRegisterOptions : IDisposable
    {
        protected tGeneralRegisterOptions* m_instance;

        internal tGeneralRegisterOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        public GeneralRegisterOptions()
        {
            m_instance = new_tGeneralRegisterOptions();
        }

        /// <summary>
        /// The parameter has the same name as the field, so this. is what stores it; without it the
        /// assignment would hit the parameter and the field would stay null.
        /// </summary>
        protected GeneralRegisterOptions(tGeneralRegisterOptions* m_instance)
        {
            this.m_instance = m_instance;
        }

        protected void CleanUp()
        {
            if (m_instance != null)
            {
                delete(m_instance);
                m_instance = null;
            }
        }

        public bool CullFacets
        {
            get
            {
                return m_instance->fCullFacets;
            }
            set
            {
                m_instance->fCullFacets = value;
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
