/*
 * Keeps a native tMeshTri.tConversionOptions struct for C# callers. The default constructor asks
 * tMeshTri to create one, the internal constructor adopts one, and RemoveBothDuplicateFacets edits
 * its flag in place. Dispose releases the struct through CleanUp, after which Instance is null.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class ConversionOptions : IDisposable
    {
        protected tMeshTri.tConversionOptions* m_instance;

        public ConversionOptions()
        {
            m_instance = tMeshTri.new_tConversionOptions(false);
        }

        /// <summary>
        /// The adopted pointer becomes owned by this wrapper and is freed on Dispose, so the caller
        /// must not free it again.
        /// </summary>
        internal ConversionOptions(tMeshTri.tConversionOptions* instance)
        {
            m_instance = instance;
        }

        internal tMeshTri.tConversionOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        /// <summary>
        /// Setting the field to null after delete lets a later call skip the delete.
        /// </summary>
        protected void CleanUp()
        {
            if (m_instance != null)
            {
                delete(m_instance);
                m_instance = null;
            }
        }

        public bool RemoveBothDuplicateFacets
        {
            get
            {
                return m_instance->fRemoveBothDuplicateFacets;
            }
            set
            {
                m_instance->fRemoveBothDuplicateFacets = value;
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
