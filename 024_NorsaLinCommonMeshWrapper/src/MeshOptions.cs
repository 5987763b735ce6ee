/*
 * Wraps a native tMeshOptions struct, either created here or adopted from an internal caller.
 * ConnectionArchitecture maps the public ConnectionPreference enum onto the struct's
 * eConnectionPreference field, and DefaultBooleanOptions returns whatever m_booleanOptions holds.
 * Dispose hands teardown to CleanUp and then suppresses finalization.
 */
using CMeshDLL;
using System;

namespace NorsaLin.Common.MeshWrapper
{
    internal unsafe partial class MeshOptions : IDisposable
    {
        protected tMeshOptions* m_instance;
        protected BooleanOptions m_booleanOptions;

        public MeshOptions()
        {
            // default(...) is the enum's zero value, so the struct starts with whichever
            // preference is numbered 0.
            m_instance = new_tMeshOptions(default(tMeshOptions.eConnectionPreference), true, null);
        }

        internal MeshOptions(tMeshOptions* instance)
        {
            m_instance = instance;
        }

        internal tMeshOptions* Instance
        {
            get
            {
                return m_instance;
            }
        }

        /// <summary>
        /// The casts convert by number alone, so the two enums must keep equal values.
        /// </summary>
        public ConnectionPreference ConnectionArchitecture
        {
            get
            {
                return (ConnectionPreference)m_instance->eConnectionPreference;
            }
            set
            {
                m_instance->eConnectionPreference = (tMeshOptions.eConnectionPreference)value;
            }
        }

        public BooleanOptions DefaultBooleanOptions
        {
            get
            {
                return m_booleanOptions;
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
