/*
 * JvmException reports failures of the JVM bridge itself, such as an inaccessible class or a frame
 * that was not allocated. JavaPluginException, derived from it, carries the message of a Java
 * exception that CheckException rethrows.
 */
using System;

namespace BranoMex.Hydra
{
    public class JvmException : Exception
    {
        public JvmException()
            : base()
        {

        }

        public JvmException(string message)
            : base(message)
        {

        }
    }

    public class JavaPluginException : JvmException
    {
        public JavaPluginException()
            : base()
        {

        }

        public JavaPluginException(string message)
            : base(message)
        {

        }
    }
}
