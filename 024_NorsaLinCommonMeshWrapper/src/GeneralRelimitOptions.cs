/*
 * Gives C# a handle on a native tGeneralRelimitOptions struct, with CullFacets editing its
 * fCullFacets flag directly. Derived classes may pass in an existing struct through the protected
 * constructor instead of allocating one. CleanUp frees it in either case.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class GeneralRelimitOptions : IDisposable
    {
        protected tGeneralRelimitOptions* m_instance;

        internal tGeneralRelimitOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        public GeneralRelimitOptions()
        {
            m_instance = new_tGeneralRelimitOptions();
        }

        /// <summary>
        /// Because the parameter hides the field, the this. qualifier is required for the store to
        /// reach the field.
        /// </summary>
        protected GeneralRelimitOptions(tGeneralRelimitOptions* m_instance)
        {
            this.m_instance = m_instance;
        }

        /// <summary>
        /// Nulling after delete means a second Dispose skips the free.
        /// </summary>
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
