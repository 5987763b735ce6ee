using System;
using System.Runtime.InteropServices;

namespace BranoMex.Hydra.CrossPlatform
{
    /// <summary>Base of every interface that crosses between a Hydra host and its modules.</summary>
    public interface IHYCrossPlatformInterface { }

    /// <summary>The application that hosts plug-ins.</summary>
    public interface IHYCrossPlatformHost : IHYCrossPlatformInterface { }

    /// <summary>A host that also serves Silverlight plug-ins.</summary>
    public interface IHYCrossPlatformSilverlightHost : IHYCrossPlatformHost
    {
        void GetAutomationObject(string progId, GetAutomationObjectFlag flags, out object automationObject);
        void NotifyError(string error, string source, int line, int column);
    }

    public enum GetAutomationObjectFlag { None = 0, Create = 1 }

    /// <summary>A module's controller, told which host it runs in.</summary>
    public interface IHYCrossPlatformModuleController : IHYCrossPlatformInterface
    {
        IHYCrossPlatformHost Host { get; set; }
    }

    public interface IHYCrossPlatformPluginDescriptor : IHYCrossPlatformInterface
    {
        string Name { get; }
        string UserData { get; }
        bool CheckPluginInterface(ref Guid interfaceId);
        bool CheckPluginType(string type);
    }

    public interface IHYCrossPlatformPluginDescriptorEx : IHYCrossPlatformPluginDescriptor
    {
        int MajorVersion { get; }
        int MinorVersion { get; }
        string Description { get; }
        string RequiredPrivilege { get; }
    }

    /// <summary>What a native module's entry point hands back.</summary>
    public interface IHYCrossPlatformModule : IHYCrossPlatformInterface
    {
        IHYCrossPlatformModuleController GetModuleController();
        int PluginCount { get; }
        IHYCrossPlatformPluginDescriptor this[int index] { get; }
        IHYCrossPlatformPlugin CreateInstance(string name);
    }

    public interface IHYCrossPlatformPlugin : IHYCrossPlatformInterface
    {
        IHYCrossPlatformHost Host { get; set; }
    }

    public interface IHYCrossPlatformVisualPlugin : IHYCrossPlatformPlugin { }

    public interface IHYCrossPlatformNonVisualPlugin : IHYCrossPlatformPlugin { }
}
