/*
 * Owns a native tDelaunayOptions struct plus an optional projection matrix kept separately in
 * m_projMatrix. ClearProjectionMatrix drops only the matrix. CleanUp frees the matrix first and
 * then the struct, and nulls each pointer, so both methods can be called repeatedly.
 */
using CMeshDLL;
using std;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class DelaunayOptions : IDisposable
    {
        protected tDelaunayOptions* m_instance;
        protected ax* m_projMatrix;

        internal tDelaunayOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        protected void CleanUp()
        {
            if (m_projMatrix != null)
            {
                ax* tempPtr2 = m_projMatrix;
                delete_ax_array(tempPtr2);
                delete(tempPtr2);
                m_projMatrix = null;
            }
            if (m_instance != null)
            {
                // The struct's own matrix pointer is cleared before teardown, because the matrix
                // is freed separately just above. The struct therefore reaches
                // Delete_tDelaunayOptions without a pointer to it.
                m_instance->pProjMatrix = null;
                tDelaunayOptions* tempPtr = m_instance;
                Delete_tDelaunayOptions(tempPtr);
                delete(tempPtr);
                m_instance = null;
            }
        }

        public DelaunayOptions()
        {
            m_instance = new_tDelaunayOptions();
        }

        /// <summary>
        /// Each step is guarded by a null check, so the call does nothing when no matrix is set or
        /// after Dispose.
        /// </summary>
        public void ClearProjectionMatrix()
        {
            if (m_projMatrix != null)
            {
                ax* tempPtr = m_projMatrix;
                delete_ax_array(tempPtr);
                delete(tempPtr);
                m_projMatrix = null;
            }

            if (m_instance != null)
            {
                m_instance->pProjMatrix = null;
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
