/*
 * Loads a jar as a Hydra module in two stages. The constructor only reads the jar's class
 * descriptions through the Java bridge and turns each one into a JavaPluginDescriptor; the classes
 * themselves are loaded on the first CreateInstance. CreateInstance then resolves the class and
 * prefers a .NET type marked with JavaClassAttribute for that class name. Otherwise it chooses the
 * visual or non-visual wrapper by testing the class against the Hydra visual plugin interface.
 * Wrapper-type lookups are cached per class name, misses included.
 */
using System;
using System.Collections.Generic;
using BranoMex.Hydra.CrossPlatform;
using BranoMex.Hydra.Host.Java;

namespace BranoMex.Hydra
{
    public class LoadedJavaModule : LoadedModule
    {
        private IJavaBridge fJVM;
        private readonly string fName;
        private readonly string fFileName;
        private readonly IHYCrossPlatformModuleController fModuleController;
        /// <summary>
        /// Maps a Java class name to its .NET wrapper type; a null value records that the
        /// assemblies were searched without a match.
        /// </summary>
        private readonly IDictionary<string, Type> fJavaPluginWrappers;
        /// <summary>
        /// Stays false until the first CreateInstance calls LoadJarClasses; building descriptors
        /// does not need the classes loaded.
        /// </summary>
        private bool fIsJarFullyLoaded;

        private void LoadJavaPluginDescriptors()
        {
            // The bridge is fetched here and kept for every later call, so the constructor must
            // run this before anything else uses fJVM.
            fJVM = JavaEnvironment.GetJavaBridge();

            IEnumerable<IJarClassDescriptor> classDescriptions = fJVM.LoadJarDescription(FileName);
            // A null description list leaves the module with no plugins instead of failing.
            if (classDescriptions != null)
            {
                using (IEnumerator<IJarClassDescriptor> enumerator = classDescriptions.GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        IJarClassDescriptor descr = enumerator.Current;
                        fPlugins.Add(new JavaPluginDescriptor(descr.Name, descr.Description, descr.UserData, descr.MajorVersion, descr.MinorVersion, descr.ClassName, this));
                    }
                }
            }

            fIsJarFullyLoaded = false;
        }

        private void LoadJavaPluginClasses()
        {
            fJVM.LoadJarClasses(FileName);
        }

        /// <summary>
        /// Scans every exported type of every assembly in the current AppDomain for the first one
        /// whose non-inherited JavaClassAttribute has a ClassName equal to className. The
        /// comparison is ordinal and case-sensitive, so "com/x/Foo" does not match "com/x/foo".
        /// </summary>
        private Type FindJavaPluginWrapperType(string className)
        {
            Type result = null;

            // This first lookup also runs under the lock; the check is repeated under the lock before
            // scanning.
            lock (fJavaPluginWrappers)
            if (fJavaPluginWrappers.TryGetValue(className, out result))
            {
                return result;
            }
            else
            {
                lock (fJavaPluginWrappers)
                {
                    // Checked again inside the lock, so a type stored by another thread while this
                    // one waited is reused without a second scan.
                    if (fJavaPluginWrappers.TryGetValue(className, out result))
                    {
                        return result;
                    }


                    foreach (System.Reflection.Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        // Any exception while listing or inspecting an assembly's types skips that
                        // assembly, and the search moves on.
                        try
                        {
                            foreach (Type t in assembly.GetExportedTypes())
                            {
                                object[] attrs = t.GetCustomAttributes(typeof(JavaClassAttribute), false);
                                if (attrs.Length > 0)
                                {
                                    JavaClassAttribute javaAttr = attrs[0] as JavaClassAttribute;
                                    if (javaAttr.ClassName == className)
                                    {
                                        fJavaPluginWrappers[className] = t;
                                        return t;
                                    }
                                }
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }

                    // Storing null makes later lookups for the same class return null without
                    // scanning again.
                    fJavaPluginWrappers[className] = null;
                    return null;                    
                }
            }
        }

        /// <summary>
        /// FileName keeps the full path, resolved against the current directory, while Name drops
        /// the directory and extension: "plugins/a.jar" gives Name "a".
        /// </summary>
        public LoadedJavaModule(string filename)
        {
            fFileName = System.IO.Path.GetFullPath(filename);
            fName = System.IO.Path.GetFileNameWithoutExtension(filename);
            fModuleController = new JavaModuleController();
            fJavaPluginWrappers = new Dictionary<string, Type>();
            LoadJavaPluginDescriptors();
        }

        /// <summary>
        /// Descriptors from other module kinds are rejected with ArgumentException.
        /// </summary>
        public override IHYCrossPlatformPlugin CreateInstance(PluginDescriptor pluginDescriptor)
        {
            JavaPluginDescriptor jpd = pluginDescriptor as JavaPluginDescriptor;
            if (jpd == null)
            {
                throw new ArgumentException("Provided plugin descriptor doesn't represent a Java-based plugin", "pluginDescriptor");
            }

            if (!fIsJarFullyLoaded)
            {
                LoadJavaPluginClasses();
                fIsJarFullyLoaded = true;
            }

            System.IntPtr classId = fJVM.GetClassId(jpd.PluginClass);
            // A zero class id means the bridge could not resolve the class. The pending Java
            // exception is cleared before JavaPluginException is thrown, so no Java exception is
            // left pending.
            if (classId == System.IntPtr.Zero)
            {
                fJVM.ClearException();
                throw new JavaPluginException("Cannot load plugin " + jpd.PluginClass);
            }

            // look for a typed plugin wrapper (inherited from JavaVisualPluginWrapper / JavaNonVisualPluginWrapper)
            Type wrapperType = FindJavaPluginWrapperType(jpd.PluginClass);
            if (wrapperType != null)
            {
                // A custom wrapper type needs a constructor that accepts the bridge and the class
                // id in that order; otherwise Activator throws.
                return (IHYCrossPlatformPlugin)Activator.CreateInstance(wrapperType, new object[] { fJVM, classId });
            }

            // determine what kind of plugin we are talking about and create corresponding wrapper
            if (fJVM.IsAssignableFrom(jpd.PluginClass, "com/branomex/hydra/HYCrossPlatformVisualPlugin"))
            {
                // Classes assignable to the visual plugin interface get the visual wrapper. Every
                // other class, including one that implements neither interface, is wrapped as
                // non-visual.
                return new Host.Java.JavaVisualPluginWrapper(fJVM, classId);
            }
            else
            {
                return new Host.Java.JavaNonVisualPluginWrapper(fJVM, classId);
            }
        }

        public override IHYCrossPlatformModuleController ModuleController
        {
            get { return fModuleController; }
        }

        public override string Name
        {
            get { return fName; }
        }

        public override string FileName
        {
            get { return fFileName; }
        }
    }
}
