/*
 * Takes ownership of an existing native tMeshPolyline that is built elsewhere and handed in
 * through the internal constructor. It also owns up to four array buffers held in m_x, m_y, m_z
 * and m_isBreak. PointCount reads the point total straight from the native struct. CleanUp
 * releases the polyline first and then each non-null buffer, and nulls every pointer it frees, so
 * Dispose can run twice without a double free.
 */
using CMeshDLL;
using std;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class PolylineWrapper : IDisposable
    {
        protected tMeshPolyline* m_instance;
        protected ax* m_x;
        protected ax* m_y;
        protected ax* m_z;
        protected hj* m_isBreak;

        /// <summary>
        /// No copy is made: the wrapper frees this pointer when disposed, so the caller must not
        /// free it too. A null pointer here leaves PointCount unusable.
        /// </summary>
        internal PolylineWrapper(tMeshPolyline* instance)
        {
            m_instance = instance;
        }

        internal tMeshPolyline* Instance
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
                // The struct is released in two calls, Delete_tMeshPolyline and then delete. The
                // local copy holds the pointer for both calls before the field is cleared.
                tMeshPolyline* tempPtr = m_instance;
                Delete_tMeshPolyline(tempPtr);
                delete(tempPtr);
                m_instance = null;
            }

            if (m_x != null)
            {
                ax* tempPtr2 = m_x;
                delete_ax_array(tempPtr2);
                delete(tempPtr2);
                m_x = null;
            }

            if (m_y != null)
            {
                ax* tempPtr3 = m_y;
                delete_ax_array(tempPtr3);
                delete(tempPtr3);
                m_y = null;
            }

            if (m_z != null)
            {
                ax* tempPtr4 = m_z;
                delete_ax_array(tempPtr4);
                delete(tempPtr4);
                m_z = null;
            }

            if (m_isBreak != null)
            {
                hj* tempPtr5 = m_isBreak;
                delete_hj_array(tempPtr5);
                delete(tempPtr5);
                m_isBreak = null;
            }
        }

        /// <summary>
        /// This dereferences the pointer without a check, so it must not be read after Dispose.
        /// </summary>
        public int PointCount
        {
            get
            {
                return m_instance->iPtsCount;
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
