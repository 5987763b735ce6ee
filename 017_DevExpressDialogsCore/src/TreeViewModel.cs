/*
 * Keeps the folder-tree state for a dialog: an ordered list of root folders, a separate list of
 * custom places, and a navigation controller with a view controller built on top of it. Root
 * folders are added by special-folder id and indexed by that id, so the same folder can be added
 * several times and removed one copy at a time. After every removal the index map is realigned
 * with the list positions. Once a platform notifier is set, root folders and recent locations are
 * registered with a shell notifier, whose callback raises RefreshImages. Dispose releases the
 * notifier, every held folder and both controllers.
 */
namespace DevExpress.Dialogs.Core {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using DevExpress.Dialogs.Core.Items;
    using DevExpress.Dialogs.Core.Native;
    using DevExpress.Dialogs.Core.Notifications;
    using DevExpress.Dialogs.Core.Navigation;
    using System.Collections.Specialized;
    using DevExpress.Dialogs.Core.View;
    using DevExpress.Dialogs.Core.Base.Helpers;
    internal class TreeViewModel : IDisposable {
        IntPtr messagesProviderCore;
        readonly List<IShellObjectFolder> rootFoldersCore;
        /// <summary>
        /// Maps a folder key to every position in rootFoldersCore where that folder was added, so a
        /// folder added twice has two entries, e.g. [0, 3]. Keys are boxed special-folder ids, so a
        /// lookup by an int matches by value.
        /// </summary>
        readonly Dictionary<object, List<int>> rootFoldersindexesMap;
        readonly List<IShellObjectFolder> customPlacesCore;
        readonly NavigationController navigationControllerCore;
        IPlatformNotifier platformNotifierCore;
        /// <summary>
        /// Exists only after a platform notifier has been set; until then, register and unregister
        /// calls return without doing anything.
        /// </summary>
        ShellNotifier notifier;
        bool disposedValue = false;
        public TreeViewModel() {
            rootFoldersCore = new List<IShellObjectFolder>();
            customPlacesCore = new List<IShellObjectFolder>();
            rootFoldersindexesMap = new Dictionary<object, List<int>>();
            navigationControllerCore = CreateNavigationController();
            // Subscribing here means recent locations added later are registered with the
            // notifier, and removed ones unregistered.
            navigationControllerCore.RecentLocationChangedNotifier.CollectionChanged += RecentLocationChangedNotifier_CollectionChanged;
            // Built after the navigation controller because it receives that controller.
            ViewController = CreateViewController(NavigationController);
        }
        public IntPtr MessagesProvider {
            get { return messagesProviderCore; }
            set {
                messagesProviderCore = value;
                // Forwarded so that navigation lookups use the same provider as folder lookups.
                navigationControllerCore.MessagesProvider = value;
            }
        }
        protected virtual NavigationController CreateNavigationController() {
            return new NavigationController();
        }
        protected virtual ViewController CreateViewController(INavigationController navigationController) {
            return new ViewController(navigationController);
        }
        public INavigationController NavigationController { get { return navigationControllerCore; } }
        public ViewController ViewController { get; private set; }
        public IEnumerable<IShellObjectFolder> RootFolders { get { return rootFoldersCore; } }
        public IEnumerable<IShellObjectFolder> CustomPlaces { get { return customPlacesCore; } }
        public IShellObjectFolder AddFolder(Environment.SpecialFolder folder, FolderNotExistBehavior behavior = FolderNotExistBehavior.ContinueRunning) {
            int folderId = (int)folder;
            var folderInfo = DialogsShellHelper.GetSpecialFolder(folderId, MessagesProvider);
            return AddFolderCore(folderId, behavior, folderInfo);
        }
        /// <summary>
        /// On a failed lookup this either throws or returns null, according to behavior, and adds
        /// nothing. Otherwise it appends the folder and records its new position under the key.
        /// </summary>
        IShellObjectFolder AddFolderCore(object folderKey, FolderNotExistBehavior behavior, SpecialFolderInfo info) {
            if (info.HasErrors) {
                if (behavior == FolderNotExistBehavior.ThrowException)
                    throw new ArgumentException("Folder not found! Folder: " + folderKey.ToString());
                return null;
            }
            // The count is read before Add, so it equals the index of the appended item.
            int index = rootFoldersCore.Count;
            rootFoldersCore.Add(info.ShellObject);
            RegisterFolderInNotificationSystem(info.ShellObject);
            if (!rootFoldersindexesMap.ContainsKey(folderKey)) {
                rootFoldersindexesMap.Add(folderKey, new List<int>());
            }
            rootFoldersindexesMap[folderKey].Add(index);
            return info.ShellObject;
        }
        public IShellObjectFolder AddCustomPlace(Guid folderGuid, FolderNotExistBehavior behavior = FolderNotExistBehavior.ContinueRunning) {
            var folderInfo = DialogsShellHelper.GetSpecialFolder(folderGuid, MessagesProvider);
            return AddCustomPlaceCore(behavior, folderInfo, folderGuid.ToString());
        }
        public IShellObjectFolder AddCustomPlace(string path, FolderNotExistBehavior behavior = FolderNotExistBehavior.ContinueRunning) {
            var locationLink = DialogsShellHelper.ConvertPathToShellFolder(path, MessagesProvider);
            // For a path, an error is reported when the conversion yields null.
            return AddCustomPlaceCore(behavior, new SpecialFolderInfo(locationLink, locationLink == null), path);
        }
        /// <summary>
        /// Unlike root folders, custom places are never registered with the notifier.
        /// </summary>
        IShellObjectFolder AddCustomPlaceCore(FolderNotExistBehavior behavior, SpecialFolderInfo info, string folderName) {
            if (info.HasErrors) {
                if (behavior == FolderNotExistBehavior.ThrowException)
                    throw new ArgumentException("Folder not found! Folder: " + folderName);
                return null;
            }
            // An equal custom place is reused: the freshly obtained shell object is disposed and
            // the existing one is returned, so duplicates never enter the list.
            IShellObjectFolder result = customPlacesCore.FirstOrDefault(x => x.Equals(info.ShellObject));
            if (result != null) {
                info.ShellObject.Dispose();
                return result;
            }
            customPlacesCore.Add(info.ShellObject);
            return info.ShellObject;
        }
        public void RemoveFolder(Environment.SpecialFolder folder, FolderNotExistBehavior behavior = FolderNotExistBehavior.ContinueRunning) {
            int folderId = (int)folder;
            if (!rootFoldersindexesMap.ContainsKey(folderId)) {
                if (behavior == FolderNotExistBehavior.ThrowException)
                    throw new ArgumentException("Special folder can't be removed. Folder: " + folder.ToString());
                return;
            }
            // Without a RemoveFolderResolve handler, the most recently added copy of the folder is
            // removed.
            int index = rootFoldersindexesMap[folderId].Last();
            // A handler receives all positions of this folder and picks one through RemovedIndex.
            // A value that is not among them throws or aborts, per behavior. RemovedIndex starts
            // at 0, so leaving it unset removes position 0 only if this folder occupies it.
            if (RemoveFolderResolve != null) {
                var args = new RemovedFolderInfoArgs(rootFoldersindexesMap[folderId].ToArray());
                RemoveFolderResolve(this, args);
                if (!rootFoldersindexesMap[folderId].Contains(args.RemovedIndex)) {
                    if (behavior == FolderNotExistBehavior.ThrowException)
                        throw new ArgumentException("Bad removed index!");
                    return;
                }
                index = args.RemovedIndex;
            }
            var tempFolder = rootFoldersCore[index];
            rootFoldersCore.RemoveAt(index);
            // The folder is unregistered from the notifier before it is disposed.
            UnregisterFolderInNotificationSystem(tempFolder);
            tempFolder.Dispose();
            rootFoldersindexesMap[folderId].Remove(index);
            // The key is dropped once its last copy is gone, so a later RemoveFolder for it takes
            // the not-found branch.
            if (rootFoldersindexesMap[folderId].Count == 0)
                rootFoldersindexesMap.Remove(folderId);
            // Every stored position above the removed one moves down by one to match RemoveAt. For
            // example, {A:[0], B:[1,2]} with position 1 removed becomes {A:[0], B:[1]}.
            for (int i = 0; i < rootFoldersindexesMap.Count; i++) {
                var item = rootFoldersindexesMap.ElementAt(i);
                for (int j = 0; j < item.Value.Count; j++) {
                    if (item.Value[j] > index) {
                        item.Value[j]--;
                    }
                }
            }
        }
        public event EventHandler<RemovedFolderInfoArgs> RemoveFolderResolve;
        public IPlatformNotifier PlatformNotifier {
            get { return platformNotifierCore; }
            set {
                platformNotifierCore = value;
                UpdateNotifier();
            }
        }
        /// <summary>
        /// Only Add and Remove are handled; Reset, Replace and Move change nothing in the notifier.
        /// </summary>
        void RecentLocationChangedNotifier_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e) {
            var newItems = e.NewItems == null ? Enumerable.Empty<RecentLocationInfo>() : e.NewItems.OfType<RecentLocationInfo>();
            var oldItems = e.OldItems == null ? Enumerable.Empty<RecentLocationInfo>() : e.OldItems.OfType<RecentLocationInfo>();
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    foreach (var info in newItems)
                        RegisterFolderInNotificationSystem(info.ShellFolder);
                    break;
                case NotifyCollectionChangedAction.Remove:
                    foreach (var info in oldItems)
                        UnregisterFolderInNotificationSystem(info.ShellFolder);
                    break;
            }
        }
        /// <summary>
        /// Replaces the shell notifier, then registers all current root folders and recent
        /// locations with the new one.
        /// </summary>
        void UpdateNotifier() {
            if (notifier != null)
                notifier.Dispose();
            if (PlatformNotifier != null)
                notifier = new ShellNotifier(PlatformNotifier, RaiseRefreshImages);
            foreach (var item in rootFoldersCore)
                RegisterFolderInNotificationSystem(item);
            foreach (var info in navigationControllerCore.RecentLocations)
                RegisterFolderInNotificationSystem(info.ShellFolder);
        }
        void RegisterFolderInNotificationSystem(IShellObjectFolder folder) {
            if (notifier == null)
                return;
            notifier.RegisterTrackFolder(folder);
        }
        void UnregisterFolderInNotificationSystem(IShellObjectFolder folder) {
            if (notifier == null)
                return;
            notifier.UnregisterTrackFolder(folder);
        }
        public event EventHandler RefreshImages;
        void RaiseRefreshImages() {
            if (RefreshImages != null)
                RefreshImages(this, EventArgs.Empty);
        }
        /// <summary>
        /// Returns an empty string when no list is set, and null when a list is set but empty.
        /// </summary>
        public string ResultFileName { get { return ResultFileNames == null ? string.Empty : ResultFileNames.FirstOrDefault(); } }
        public IEnumerable<string> ResultFileNames { get; internal set; }
        /// <summary>
        /// The disposedValue guard makes a second call do nothing. The recent-location handler is
        /// detached before the notifier and folders are released.
        /// </summary>
        protected virtual void Dispose(bool disposing) {
            if (!disposedValue) {
                navigationControllerCore.RecentLocationChangedNotifier.CollectionChanged -= RecentLocationChangedNotifier_CollectionChanged;
                if (notifier != null)
                    notifier.Dispose();
                foreach (var item in rootFoldersCore)
                    item.Dispose();
                foreach (var item in customPlacesCore)
                    item.Dispose();
                rootFoldersCore.Clear();
                customPlacesCore.Clear();
                ViewController.Dispose();
                navigationControllerCore.Dispose();
                disposedValue = true;
            }
        }
        public void Dispose() {
            Dispose(true);
        }
    }
    /// <summary>
    /// Carries a folder's candidate positions to a RemoveFolderResolve handler, which writes its
    /// choice back into RemovedIndex.
    /// </summary>
    public class RemovedFolderInfoArgs : EventArgs {
        public RemovedFolderInfoArgs(int[] indexes) {
            Indexes = indexes;
        }
        public int[] Indexes { get; private set; }
        public int RemovedIndex { get; set; }
    }
}
