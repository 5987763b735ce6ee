/*
 * Wraps a native tSeparateOptions struct that the constructor allocates, and exposes its eMethod
 * field as the public SeparateMethod enum through Method. Instance passes the pointer to internal
 * callers. Dispose frees the struct via CleanUp and nulls the field, so a repeat call does
 * nothing.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class SeparateOptions : IDisposable
    {
        protected tSeparateOptions* m_instance;

        internal tSeparateOptions* Instance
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

        public SeparateOptions()
        {
            m_instance = new_tSeparateOptions();
        }

        /// <summary>
        /// The enum casts translate by numeric value only, so an out-of-range SeparateMethod is
        /// written through unchecked.
        /// </summary>
        public SeparateMethod Method
        {
            get
            {
                return (SeparateMethod)m_instance->eMethod;
            }
            set
            {
                m_instance->eMethod = (tSeparateOptions.eSeparateMethod)value;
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
