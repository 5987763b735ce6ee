using System;
using System.Windows.Forms;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra
{
    public interface IBasePlugin
    {
        IHYCrossPlatformHost Host { get; set; }
    }

    public interface IPlugin : IBasePlugin { }

    public interface IVisualPlugin : IBasePlugin { }

    public interface INonVisualPlugin : IBasePlugin { }

    /// <summary>A visual plug-in shown inside a Windows Forms control.</summary>
    public interface IWinFormsVisualPlugin : IVisualPlugin
    {
        void ShowParented(Control parent);
    }

    public interface ISilverlightVisualPlugin : IVisualPlugin { }

    /// <summary>Base of a managed module's controller (the first public subclass in the assembly is used).</summary>
    public abstract class ModuleController : MarshalByRefObject, IHYCrossPlatformModuleController
    {
        public IHYCrossPlatformHost Host { get; set; }
    }

    /// <summary>Controller of a Silverlight module.</summary>
    public class SilverlightModuleController : ModuleController { }

    /// <summary>Marks a class of a managed module as a plug-in.</summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class PluginAttribute : Attribute
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string UserData { get; set; }
        public string RequiredPrivilege { get; set; }
        public int MajorVersion { get; set; }
        public int MinorVersion { get; set; }
    }

    /// <summary>Base of the attributes that tell a plug-in's kind; the kind is the class name.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public abstract class PluginTypeAttribute : Attribute { }

    /// <summary>Names the Java class of a Java plug-in.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class JavaClassAttribute : Attribute
    {
        public JavaClassAttribute(string className) { ClassName = className; }
        public string ClassName { get; }
    }
}
