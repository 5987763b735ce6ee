/*
 * Holds a natively allocated tBooleanOptions struct for C# callers. The constructor creates it,
 * InvertResult reads and writes its fInvertResult field in place, and Instance passes the raw
 * pointer on. Dispose frees the struct through CleanUp.
 */
using CMeshDLL;
using std;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class BooleanOptions : IDisposable
    {
        protected tBooleanOptions* m_instance;
        protected ax* m_projMatrix;

        internal tBooleanOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        /// <summary>
        /// The pointer is nulled after delete, so a second Dispose skips the free. From then on
        /// Instance returns null and InvertResult must not be used.
        /// </summary>
        protected void CleanUp()
        {
            if (m_instance != null)
            {
                delete(m_instance);
                m_instance = null;
            }
        }

        public BooleanOptions()
        {
            m_instance = new_tBooleanOptions();
        }

        public bool InvertResult
        {
            get
            {
                return m_instance->fInvertResult;
            }
            set
            {
                m_instance->fInvertResult = value;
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
