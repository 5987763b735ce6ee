/*
 * Gives C# access to a native tDecimationOptions struct, mainly its plane tolerance, which
 * PlaneTolerance reads and writes straight through the pointer. The struct is either allocated by
 * the default constructor or adopted from a caller. In both cases CleanUp frees it when Dispose
 * runs.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class DecimationOptions : IDisposable
    {
        protected tDecimationOptions* m_instance;

        public DecimationOptions()
        {
            m_instance = new_tDecimationOptions();
        }

        internal DecimationOptions(tDecimationOptions* instance)
        {
            m_instance = instance;
        }

        internal tDecimationOptions* Instance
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
        /// The value is stored as given, with no range check, so a negative or NaN tolerance
        /// reaches the native side unchanged.
        /// </summary>
        public double PlaneTolerance
        {
            get
            {
                return m_instance->dPlaneTolerance;
            }
            set
            {
                m_instance->dPlaneTolerance = value;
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
