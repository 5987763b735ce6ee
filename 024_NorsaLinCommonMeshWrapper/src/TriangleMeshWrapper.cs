/*
 * Wraps a native tMeshTri triangle mesh together with up to four array buffers held in m_x, m_y,
 * m_z and m_trianglePoints. The m_cleanUp flag records whether the wrapper owns the mesh: CleanUp
 * deletes the mesh only when the flag is set, but always frees whichever buffers are non-null.
 * Dispose routes to CleanUp, and each freed pointer is nulled, so repeated disposal does nothing
 * further.
 */
using std;
using CMeshDLL;
using System;
using System.Linq.Expressions;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class TriangleMeshWrapper : IDisposable
    {
        protected CMeshDLL.tMeshTri* m_instance;
        protected ax* m_x;
        protected ax* m_y;
        protected ax* m_z;
        protected hi* m_trianglePoints;
        protected bool m_cleanUp;

        /// <summary>
        /// The null is cast to ConversionOptions so the call binds to the constructor overload
        /// taking that type, with no conversion options supplied.
        /// </summary>
        public TriangleMeshWrapper(IMeshWrapperTriangleMesh triangleMesh)
            : this(triangleMesh, (ConversionOptions)null)
        {
        }

        /// <summary>
        /// Pass cleanUp as false for a mesh owned elsewhere. Dispose then leaves that mesh alive
        /// and keeps m_instance pointing at it, while any buffers are still freed.
        /// </summary>
        internal TriangleMeshWrapper(tMeshTri* instance, bool cleanUp)
        {
            m_instance = instance;
            m_cleanUp = cleanUp;
        }

        /// <summary>
        /// Shorthand for taking ownership: the mesh is deleted on Dispose.
        /// </summary>
        internal TriangleMeshWrapper(tMeshTri* instance)
        {
            m_instance = instance;
            m_cleanUp = true;
        }

        internal tMeshTri* Instance
        {
            get
            {
                return m_instance;
            }
        }

        protected void CleanUp()
        {
            if (m_instance != null && m_cleanUp)
            {
                tMeshTri* tempPtr = m_instance;
                Delete_tMeshTri(tempPtr);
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

            if (m_trianglePoints != null)
            {
                hi* tempPtr5 = m_trianglePoints;
                delete_hi_array(tempPtr5);
                delete(tempPtr5);
                m_trianglePoints = null;
            }
        }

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
