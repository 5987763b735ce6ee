/*
 * Wraps a native tContourOptions struct so C# code can choose its contour filter. Filter converts
 * between the public ContourFilter enum and the native eFilter field, and Instance exposes the
 * pointer. The struct, whether allocated here or adopted, is freed by CleanUp on Dispose.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class ContourOptions : IDisposable
    {
        protected tContourOptions* m_instance;

        public ContourOptions()
        {
            m_instance = new_tContourOptions();
        }

        internal ContourOptions(tContourOptions* instance)
        {
            m_instance = instance;
        }

        internal tContourOptions* Instance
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

        /// <summary>
        /// The enum casts map by numeric value with no range check, so both enums must keep
        /// matching values.
        /// </summary>
        public ContourFilter Filter
        {
            get
            {
                return (ContourFilter)m_instance->eFilter;
            }
            set
            {
                m_instance->eFilter = (tContourOptions.eContourFilter)value;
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
