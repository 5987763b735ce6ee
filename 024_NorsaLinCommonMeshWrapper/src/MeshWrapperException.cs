/*
 * Provides the three standard exception constructors, so wrapper code can raise an error with no
 * detail, with a message, or with a message that wraps an inner exception.
 */
using System;
using CMeshDLL;

namespace NorsaLin.Common.MeshWrapper
{
    /// <summary>
    /// Exception thrown by the Mesh Wrapper.
    /// </summary>
    internal class MeshWrapperException : Exception
    {
        public MeshWrapperException(string message, Exception inner)
            : base(message, inner)
        {
        }

        public MeshWrapperException(string message)
            : base(message)
        {
        }

        public MeshWrapperException()
        {
        }
    }
}
