/*
 * Opens the shell's per-folder view-state property bag, where the dialog's view settings for a
 * folder are kept. CreatePropertyBag names the bag from a fixed GUID, picks storage flags from the
 * folder path, and returns a typed IPropertyBag that the caller must release. A lazily built list
 * pairs each registered folder type's CanonicalName with its registry subkey name. The instance
 * also owns a KnownFolderManager COM object, which Dispose releases.
 */
using System;
using System.Collections.Generic;
using DevExpress.Dialogs.Core.Items;
using DevExpress.Dialogs.Core.Base;
using DevExpress.Dialogs.Core.Base.ComInterfaces;
using DevExpress.Dialogs.Core.Base.Constants;
using DevExpress.Dialogs.Core.Base.Enums;
using DevExpress.Dialogs.Core.Base.Helpers;
using DevExpress.Dialogs.Core.Base.NativeMethods;
using Microsoft.Win32;

namespace DevExpress.Dialogs.Core.View {
    class PropertyBagHelper : IDisposable {
        readonly IKnownFolderManager manager;
        const string folderTypesRegistryKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Explorer\\FolderTypes\\";
        const string defaultFolderPropertyBagGuid = "{5C4F28B5-F869-4E84-8E60-F11DB97C5CC7}";
        List<KeyValuePair<string, string>> map;

        public PropertyBagHelper() {
            manager = (IKnownFolderManager)new KnownFolderManager();
        }
        /// <summary>
        /// The list is assigned before FillMap runs, so the Map.Add calls inside FillMap see a
        /// non-null list and do not start a second fill.
        /// </summary>
        List<KeyValuePair<string, string>> Map {
            get {
                if(map == null) {
                    map = new List<KeyValuePair<string, string>>();
                    FillMap();
                }
                return map;
            }
        }
        void FillMap() {
            using(RegistryKey key = Registry.LocalMachine.OpenSubKey(folderTypesRegistryKey)) {
                string[] names = key.GetSubKeyNames();
                foreach(string keyName in names) {
                    using(RegistryKey subKey = key.OpenSubKey(keyName)) {
                        // Subkeys with no string CanonicalName value are skipped, so the map can
                        // hold fewer entries than there are subkeys.
                        string name = subKey.GetValue("CanonicalName") as string;
                        if(name != null) {
                            Map.Add(new KeyValuePair<string, string>(name, keyName));
                        }
                    }
                }
            }
        }
        public IPropertyBag CreatePropertyBag(IShellObjectFolder currentFolder) {
            var guid = GetFolderPropertyBagGuid(currentFolder);
            IntPtr item;
            // The bag is named "ComDlg\\" plus the GUID. The raw pointer's reference is released
            // once it is wrapped, and ViewController releases the returned object in
            // SaveAndReleaseCurrentPropertyBag.
            Shell.SHGetViewStatePropertyBag(currentFolder.AbsolutePidl, "ComDlg\\" + guid, GetBagFlagsByPath(currentFolder.FullPath), ref Interfaces.IPropertyBagGuid, out item);
            var res = MarshalHelper.GetTypedObjectForIUnknown<IPropertyBag>(item);
            MarshalHelper.Release(item);
            return res;
        }
        /// <summary>
        /// The folder argument is ignored and the same constant is returned, so every folder gets
        /// the same bag name and is told apart only by the PIDL passed to the shell.
        /// </summary>
        string GetFolderPropertyBagGuid(IShellObjectFolder currentFolder) {
            return defaultFolderPropertyBagGuid;
        }
        /// <summary>
        /// FOLDER is always set, and ROAM is added when StringHelper.IsUncPath accepts the path. A
        /// path it accepts gives FOLDER|ROAM, and one it rejects gives FOLDER alone.
        /// </summary>
        SHGVSPB GetBagFlagsByPath(string path) {
            SHGVSPB flags = SHGVSPB.FOLDER;
            if(StringHelper.IsUncPath(path))
                flags |= SHGVSPB.ROAM;
            return flags;
        }
        #region IDisposable
        bool disposedValue = false;
        /// <summary>
        /// The flag turns any second call into a no-op, so the manager is released only once.
        /// </summary>
        protected virtual void Dispose(bool disposing) {
            if(!disposedValue) {
                MarshalHelper.ReleaseComObject(manager);
                disposedValue = true;
            }

        }
        ~PropertyBagHelper() {
            Dispose(false);
        }
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
