/*
 * Declares JNI-style exception checks, paired push and pop of local frames, and creation and
 * deletion of global and local references, with every Java reference passed as a native-sized
 * handle.
 */
#pragma warning disable 1591
namespace BranoMex.Hydra.Host.Java
{

    public interface IJavaFrameManager
    {
        void CheckException();
        void ClearException();
        void PushLocalFrame(int capacity);
        void PopLocalFrame();

        nint/*JObjectRef*/ NewGlobalReference(nint/*JObjectRef*/ objectId);
        void DeleteGlobalReference(nint/*JObjectRef*/ objectId);
        
        nint/*JObjectRef*/ NewLocalReference(nint/*JObjectRef*/ objectId);
        void DeleteLocalReference(nint/*JObjectRef*/ objectId);
    }
}
#pragma warning restore 1591
