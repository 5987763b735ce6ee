/*
 * Drives a folder view from a navigation controller. When the current folder changes, it cancels
 * pending image work and writes the old folder's view mode and icon size to its shell property
 * bag. If there is a new folder, it then starts an asynchronous load of that folder's items,
 * creates a native shell view for background context menus, and reads the saved view settings
 * back. It also holds selection, focus, filters and context, forwards Accepted from the active
 * view behavior, and raises events so the UI can redraw. Item results continue on
 * ApartmentTaskScheduler, and image results continue on the synchronization context that is
 * current when the continuation is made.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using DevExpress.Dialogs.Core.Base;
using DevExpress.Dialogs.Core.Base.ComInterfaces;
using DevExpress.Dialogs.Core.Base.Constants;
using DevExpress.Dialogs.Core.Base.Enums;
using DevExpress.Dialogs.Core.Base.Helpers;
using DevExpress.Dialogs.Core.Base.NativeMethods;
using DevExpress.Dialogs.Core.Collections;
using DevExpress.Dialogs.Core.ContextMenu;
using DevExpress.Dialogs.Core.DragDrop;
using DevExpress.Dialogs.Core.Helpers;
using DevExpress.Dialogs.Core.Items;
using DevExpress.Dialogs.Core.Multithreading;
using DevExpress.Dialogs.Core.Navigation;
using DevExpress.Dialogs.Core.View.Behaviors;
namespace DevExpress.Dialogs.Core.View {
    class ViewController : IDisposable {
        readonly PropertyBagHelper propertyBagHelper;
        readonly INavigationController navigationController;
        IEnumerable<IShellObject> selectedItemsCore;
        IViewTargetBehavior currentViewBehaviorCore;
        ViewMode modeCore;
        int iconSizeCore;
        IPropertyBag currentViewPropertyBag;
        IShellView shellView;
        ISupportDisposeItemsCollection<IShellObject> itemsCore;
        IAsyncCalculationInfo<ISupportDisposeItemsCollection<IShellObject>> calculationInfo;
        ISubItemsInfo<IShellObject> itemsInfo;
        IEnumerable<IFilterInfo> predefinedFiltersCore;
        ItemsFilterInfo[] filters;
        int filterIndex;
        readonly ImageEntryAsyncCalculationManager imageEntryAsyncCalculationManager;
        /// <summary>
        /// Set whenever Mode or IconSize is assigned a new value. SaveAndReleaseCurrentPropertyBag
        /// writes the bag only when this is true.
        /// </summary>
        bool dirty = false;

        /// <summary>
        /// Nothing folder-related is built here. The data source, shell view and property bag
        /// appear only once the navigation controller raises CurrentFolderChanged.
        /// </summary>
        public ViewController(INavigationController navigationController) {
            this.navigationController = navigationController;
            SubscribeNavigationControllerEvents(this.navigationController);
            CurrentViewBehavior = new DefaultViewTargetBehavior();
            AllowCalculateDataSource = true;
            ItemsType = DataSourceItemsType.All;
            imageEntryAsyncCalculationManager = new ImageEntryAsyncCalculationManager(UpdateUiTaskCreator);
            DefaultViewMode = ViewMode.Details;
            propertyBagHelper = new PropertyBagHelper();
        }

        /// <summary>
        /// The continuation runs only when the image calculation completed normally, and it is
        /// skipped when info.Token is cancelled. TaskScheduler.FromCurrentSynchronizationContext
        /// captures the context at call time, so this must run on a thread that has one, or it
        /// throws InvalidOperationException.
        /// </summary>
        Task UpdateUiTaskCreator(ContinuationTaskInfo<CachedBitmapImageEntry> info) {
            return info.CalculationTask.ContinueWith(t => {
                info.UpdateConsumer(t.Result);
                RaiseItemImageChanged(t.Result);
            },
                info.Token,
                TaskContinuationOptions.NotOnFaulted | TaskContinuationOptions.NotOnCanceled | TaskContinuationOptions.ExecuteSynchronously,
                TaskScheduler.FromCurrentSynchronizationContext()
             );
        }

        public event EventHandler SelectionChanged;
        public IEnumerable<IShellObject> SelectedItems {
            get { return selectedItemsCore; }
            set {
                // The array is copied once and the same instance is stored in both the behavior
                // and the field, so later changes to the caller's sequence are not seen.
                // SelectionChanged fires even when the new value equals the old.
                selectedItemsCore = value == null ? CurrentViewBehavior.SelectedItems = null : CurrentViewBehavior.SelectedItems = value.ToArray();
                RaiseSelectionChanged();
            }
        }
        void RaiseSelectionChanged() {
            if(SelectionChanged != null)
                SelectionChanged(this, EventArgs.Empty);
        }
        public IShellObject FocusedItem { get; set; }
        public void SetContext(object context) {
            var oldContext = CurrentViewBehavior.Context;
            CurrentViewBehavior.Context = context;
            // The comparison is by reference, so assigning the same object raises nothing.
            if(oldContext != context)
                this.RaiseEvent(ContextChanged, new ContextChangedEventArgs(oldContext, context));
        }
        public event EventHandler<ContextChangedEventArgs> ContextChanged;
        public event EventHandler<AcceptEventArgs> Accepted;

        void SubscribeNavigationControllerEvents(INavigationController controller) {
            controller.CurrentFolderChanged += Controller_CurrentFolderChanged;
        }
        void UnsubscribeNavigationControllerEvents(INavigationController controller) {
            controller.CurrentFolderChanged -= Controller_CurrentFolderChanged;
        }

        /// <summary>
        /// The old bag must be saved before anything reads the new folder. If the new folder is
        /// null, the method returns after saving, and the previous items and shell view stay in
        /// place.
        /// </summary>
        private void Controller_CurrentFolderChanged(object sender, EventArgs e) {
            imageEntryAsyncCalculationManager.CancelCalculation();
            SaveAndReleaseCurrentPropertyBag();
            if(navigationController.CurrentFolder == null)
                return;
            CalculateDataSource();
            UpdateCurrentShellView();
            ReadCurrentPropertyBag();
        }

        public IViewTargetBehavior CurrentViewBehavior {
            get {
                return currentViewBehaviorCore;
            }
            // The old behavior loses its Accepted handler before the new one is stored. A new
            // non-null behavior is subscribed and receives the navigation controller.
            set {
                if(CurrentViewBehavior == value)
                    return;                
                if(CurrentViewBehavior != null)
                    UnsubscribeBehaviorEvents();                
                currentViewBehaviorCore = value;
                if(CurrentViewBehavior != null) {
                    SubscribeBehaviorEvents();
                    CurrentViewBehavior.NavigationController = navigationController;
                }
            }
        }
        void SubscribeBehaviorEvents() {
            currentViewBehaviorCore.Accepted += CurrentViewBehaviorCore_Accepted;
        }
        void UnsubscribeBehaviorEvents() {
            currentViewBehaviorCore.Accepted -= CurrentViewBehaviorCore_Accepted;
        }
        /// <summary>
        /// The behavior's sender is passed on unchanged, so Accepted handlers see the behavior, not
        /// this controller.
        /// </summary>
        private void CurrentViewBehaviorCore_Accepted(object sender, AcceptEventArgs e) {
            if(Accepted != null)
                Accepted(sender, e);
        }
        /// <summary>
        /// Pending image work is cancelled before listeners react, because images computed for the
        /// old mode or size no longer fit.
        /// </summary>
        void UpdateViewState(EventHandler handler) {
            Debug.WriteLine("Ui " + Thread.CurrentThread.ManagedThreadId);
            imageEntryAsyncCalculationManager.CancelCalculation();
            RaiseEvent(handler);
        }
        public ViewMode Mode {
            get { return modeCore; }
            // Assigning a mode also resets the icon size to ViewHelper's size for that mode,
            // overwriting any earlier IconSize.
            set {
                if(modeCore == value)
                    return;
                modeCore = value;
                dirty = true;
                iconSizeCore = ViewHelper.GetIconSizeByMode(value);
                UpdateViewState(ViewModeChanged);
            }
        }
        public int IconSize {
            get { return iconSizeCore; }
            set {
                // Sizes are accepted only while Mode is an icon mode. The mode is then switched to
                // the icon mode for the size, which can raise ViewModeChanged before
                // IconSizeChanged.
                if(iconSizeCore == value || !ViewHelper.IsIcon(Mode)) return;
                iconSizeCore = value;
                dirty = true;
                Mode = ViewHelper.GetIcon_IconModeBySize(value);
                UpdateViewState(IconSizeChanged);
            }
        }
        void RaiseEvent<T>(EventHandler<T> handler, T args) where T : EventArgs {
            if(handler != null)
                handler(this, args);

        }

        void RaiseEvent(EventHandler handler) {
            if(handler != null)
                handler(this, EventArgs.Empty);

        }
        public event EventHandler ViewModeChanged;
        public event EventHandler IconSizeChanged;
        void ReleaseView() {
            if(shellView != null) {
                MarshalHelper.ReleaseComObject(shellView);
                shellView = null;
            }
        }
        protected virtual void UpdateCurrentShellView() {
            ReleaseView();
            // shellView is null-checked before use in ShowViewContextMenu, so a folder without a
            // view shows no background menu.
            shellView = NativeShellViewHelper.TryCreateShellView(navigationController.CurrentFolder);
        }
        void SaveAndReleaseCurrentPropertyBag() {
            if(currentViewPropertyBag == null)
                return;
            // A mode value is split into hundreds and units. For example, 104 is saved as
            // LogicalViewMode 1 and Mode 4, and ReadCurrentPropertyBag rebuilds it as 1 * 100 + 4.
            // The bag is released even when nothing was written.
            if(dirty) {
                ViewHelper.SaveIntValue(currentViewPropertyBag, "IconSize", IconSize);
                ViewHelper.SaveIntValue(currentViewPropertyBag, "LogicalViewMode", (int)Mode / 100);
                ViewHelper.SaveIntValue(currentViewPropertyBag, "Mode", (int)Mode % 10);
            }
            MarshalHelper.ReleaseComObject(currentViewPropertyBag);
            currentViewPropertyBag = null;
        }
        public void MouseUp(MouseButtons mouseButtons, IContextMenuProvider contextMenuProvider) {
            // This is a flag test, so a right-button release shows the menu even if other buttons
            // are also set.
            if((mouseButtons & MouseButtons.RightButton) == MouseButtons.RightButton) {
                ShowContextMenu(contextMenuProvider);
            }
        }
        public void MouseDoubleClick(MouseButtons mouseButtons, IContextMenuProvider contextMenuProvider) {
            if((mouseButtons & MouseButtons.LeftButton) == MouseButtons.LeftButton) {
                if(FocusedItem == null)
                    return;
                ContextMenuManager.Default.DoDefaultAction(FocusedItem, navigationController.QueryCurrentPath(), contextMenuProvider);
            }
        }
        void ShowContextMenu(IContextMenuProvider contextMenuProvider) {
            // With nothing selected, the folder background's menu is shown. Otherwise the menu for
            // the selected items is shown.
            if(SelectedItems == null || !SelectedItems.Any())
                ShowViewContextMenu(contextMenuProvider);
            else
                ShowItemsContextMenu(contextMenuProvider);
        }
        void ShowItemsContextMenu(IContextMenuProvider contextMenuProvider) {
            ContextMenuManager.Default.ShowContextMenu(SelectedItems, FocusedItem, navigationController.QueryCurrentPath(), contextMenuProvider);
        }
        void ShowViewContextMenu(IContextMenuProvider contextMenuProvider) {
            if(shellView == null)
                return;
            IntPtr ptr;
            // Any non-zero HRESULT means no background menu is available, and nothing is shown.
            if(shellView.GetItemObject(SVGIO.BACKGROUND, ref Interfaces.IContextMenuGuid, out ptr) != 0)
                return;
            var iContentMenu = MarshalHelper.GetTypedObjectForIUnknown<IContextMenu>(ptr);
            MarshalHelper.Release(ptr);
            ContextMenuManager.Default.ShowContextMenu(iContentMenu, (IShellObject)null, navigationController.QueryCurrentPath(), contextMenuProvider, ContextMenuManagerContexts.ViewContext);
        }

        public ViewMode DefaultViewMode { get; set; }
        /// <summary>
        /// Handles values read with some fields at zero. With LogicalViewMode 0 and Mode 0, the
        /// default is used. With LogicalViewMode 0 and Mode 3, Mode and IconSize must both match.
        /// With LogicalViewMode 0 and any other Mode, the first entry with that Mode is taken. If
        /// LogicalViewMode is non-zero, exactly one other field must be zero, and the two non-zero
        /// fields are matched. Any other combination, or no match, yields null.
        /// </summary>
        ViewModeInfo TryGetViewMode(int logicalViewMode, int mode, int iconSize) {
            if(logicalViewMode == 0) {
                if(mode == 0) {
                    return GetDefaultViewModeInfo();
                }
                if(mode == 3) {
                    return ViewHelper.map.FirstOrDefault(x => x.Mode == mode && x.IconSize == iconSize);
                }
                return ViewHelper.map.FirstOrDefault(x => x.Mode == mode);

            }
            if(mode == 0 && logicalViewMode != 0 && iconSize != 0) {
                return ViewHelper.map.FirstOrDefault(x => x.LogicalViewMode == logicalViewMode && x.IconSize == iconSize);
            }
            if(iconSize == 0 && logicalViewMode != 0 && mode != 0) {
                return ViewHelper.map.FirstOrDefault(x => x.LogicalViewMode == logicalViewMode && x.Mode == mode);
            }
            return null;
        }
        ViewModeInfo GetDefaultViewModeInfo() {
            return ViewHelper.map.FirstOrDefault(x => x.DialogMode == DefaultViewMode);
        }
        void ReadCurrentPropertyBag() {
            currentViewPropertyBag = propertyBagHelper.CreatePropertyBag(navigationController.CurrentFolder);
            var mode = ViewHelper.ReadIntValue(currentViewPropertyBag, "Mode");
            var logicalViewMode = ViewHelper.ReadIntValue(currentViewPropertyBag, "LogicalViewMode");
            var iconSize = ViewHelper.ReadIntValue(currentViewPropertyBag, "IconSize");
            // An icon logical mode (3) is resolved from the icon size. Otherwise the mode is
            // rebuilt as logical * 100 + mode, so LogicalViewMode 2 and Mode 1 give 201.
            var modeValue = (ViewMode)(logicalViewMode == 3 ? (int)ViewHelper.GetIcon_IconModeBySize(iconSize) : logicalViewMode * 100 + mode);
            var iconSizeValue = iconSize;
            // If any of the three reads came back zero, a mode is looked up in ViewHelper.map
            // instead, and the DefaultViewMode entry is used when that finds nothing.
            if(IsViewModeNotRead(mode, logicalViewMode, iconSize)) {
                var viewModeInfo = TryGetViewMode(logicalViewMode, mode, iconSize) ?? GetDefaultViewModeInfo();
                modeValue = viewModeInfo.DialogMode;
                iconSizeValue = viewModeInfo.IconSize;
            }
            // Mode must be set before IconSize, because the IconSize setter ignores values unless
            // Mode is already an icon mode. Both setters mark the state dirty.
            Mode = modeValue;
            IconSize = iconSizeValue;
        }
        bool IsViewModeNotRead(int mode, int logicalViewMode, int iconSize) {
            return IsViewModeNotReadCore(mode, logicalViewMode, iconSize);
        }
        static bool IsViewModeNotReadCore(int mode, int logicalViewMode, int iconSize) {
            // For example, Mode 4, LogicalViewMode 1 and IconSize 0 count as not read, because one
            // field is zero.
            return logicalViewMode == 0 || mode == 0 || iconSize == 0;
        }

        public bool AllowCalculateDataSource { get; set; }
        public DataSourceItemsType ItemsType { get; set; }
        public event EventHandler ItemsAsyncCalculationBegin;
        public event EventHandler ItemsAsyncCalculationEnd;
        public event EventHandler DataSourceUpdated;
        public event EventHandler DataSourceItemChanged;

        public ISupportDisposeItemsCollection<IShellObject> Items {
            get { return itemsCore; }
            private set {
                // ItemsAsyncCalculationEnd is also raised when DestroyDataSource sets Items to
                // null.
                if(itemsCore == value) return;
                itemsCore = value;
                RaiseEvent(ItemsAsyncCalculationEnd);
            }
        }
        void CancelCalculation(IAsyncCalculationInfo<ISupportDisposeItemsCollection<IShellObject>> calculationInfo) {
            if(calculationInfo != null) {
                calculationInfo.CancelCalculation();
            }
        }

        ISubItemsInfo<IShellObject> GetDataSourceItemsInfo(IShellObjectFolder folder) {
            // A null folder gives null. Folders adapts the folder-only info to IShellObject, All
            // uses every item, and any other ItemsType throws.
            return folder == null ? null
                                  : ItemsType == DataSourceItemsType.Folders ? new SubItemsInfoAdapter<IShellObjectFolder, IShellObject>(folder.SubFoldersInfo) :
                                    ItemsType == DataSourceItemsType.All ? folder.AllItemsInfo : 
                                    throw new NotSupportedException("Not supported DataSource ItemsType");
        }

        void CalculateDataSource() {
            if(AllowCalculateDataSource && navigationController.CurrentFolder != null) {
                // The previous collection is torn down first, so its events and pending
                // calculation cannot affect the new one.
                DestroyDataSource();
                itemsInfo = GetDataSourceItemsInfo(navigationController.CurrentFolder);
                calculationInfo = itemsInfo.GetCollectionLinkCalculationInfo();
                RaiseEvent(ItemsAsyncCalculationBegin);
                // Items are published only when the calculation ran to completion, on
                // ApartmentTaskScheduler. The filter delegate reads PredefinedFilters and Filter
                // each time it is invoked, so filter changes apply to the existing wrapper without
                // reloading. Info events are subscribed only after Items is set.
                calculationInfo.CalculationTask.ContinueWith((oldTask) => {
                    Items = new CollectionFilterWrapper<IShellObject>(calculationInfo.SyncTaskResult,
                        () => (PredefinedFilters != null && PredefinedFilters.Any()) ?
                            PredefinedFilters.Concat(new IFilterInfo[] { Filter }).ToArray() :
                            new IFilterInfo[] { Filter }, itemsInfo);
                    SubscribeInfoEvents();
                }, CancellationToken.None, TaskContinuationOptions.OnlyOnRanToCompletion, ApartmentTaskScheduler.Default);
            }
        }
        void DestroyDataSource() {
            // Items is cleared before the old collection is disposed, so listeners are told before
            // the objects they hold are destroyed.
            var itemsPrev = Items;
            Items = null;
            UnsubscribeInfoEvents();
            CancelCalculation(calculationInfo);
            DisposeOldDataSource(itemsPrev);
        }
        void DisposeOldDataSource(object dataSource) {
            var disposable = dataSource as ISupportDisposeItemsCollection<IShellObject>;
            if(disposable != null) {
                disposable.Dispose();
            }
        }


        void SubscribeInfoEvents() {
            itemsInfo.CollectionChanged += SubItems_CollectionChanged;
            itemsInfo.SubItemUpdated += Info_SubItemUpdated;
        }
        void UnsubscribeInfoEvents() {
            // itemsInfo is null until the first data source is built, so the first teardown has
            // nothing to unsubscribe.
            if(itemsInfo == null)
                return;
            itemsInfo.CollectionChanged -= SubItems_CollectionChanged;
            itemsInfo.SubItemUpdated -= Info_SubItemUpdated;
        }


        void SubItems_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e) {
            RaiseEvent(DataSourceUpdated);
        }

        void Info_SubItemUpdated(object sender, IShellObject e) {
            RaiseEvent(DataSourceItemChanged);
        }

        public event EventHandler FilterChanged;
        public IEnumerable<IFilterInfo> PredefinedFilters {
            get { return predefinedFiltersCore; }
            set {
                if(value == predefinedFiltersCore)
                    return;
                predefinedFiltersCore = value;
                OnPredefinedFiltersChanged();
            }
        }
        void OnPredefinedFiltersChanged() {
            RaiseEvent(DataSourceUpdated);
        }
        public ItemsFilterInfo Filter {
            get {
                // FilterIndex is not range-checked, so it must stay within Filters whenever
                // Filters is non-empty.
                if(Filters == null || !Filters.Any())
                    return null;
                return Filters[FilterIndex];
            }
        }
        public ItemsFilterInfo[] Filters {
            get { return filters; }
            set {
                if(filters == value)
                    return;
                filters = value;
                RaiseFilterChanged();
            }
        }
        public int FilterIndex {
            get { return filterIndex; }
            set {
                if(filterIndex == value)
                    return;
                filterIndex = value;
                RaiseFilterChanged();
            }
        }
        /// <summary>
        /// DataSourceUpdated is raised before FilterChanged on every change to Filters or
        /// FilterIndex.
        /// </summary>
        void RaiseFilterChanged() {
            RaiseEvent(DataSourceUpdated);
            RaiseEvent(FilterChanged);
        }
        public event EventHandler ItemImageChanged;

        void RaiseItemImageChanged(object entry) {
            RaiseEvent(ItemImageChanged);
        }
        public ImageEntry GetImageEntry(IShellObject item, SizeF scaleFactor) {
            // Items that support asynchronous loading get the shared manager, so their images can
            // arrive later through ItemImageChanged. Other items return their entry synchronously.
            var imageEntrySupport = item as ISupportAsyncImageEntryCalculation;
            if(imageEntrySupport != null) {
                return imageEntrySupport.GetImageEntry(IconSize, scaleFactor, imageEntryAsyncCalculationManager);
            }
            return item.GetImageEntry(IconSize, scaleFactor);
        }
        #region IDisposable Support
        bool disposedValue = false; 

        protected virtual void Dispose(bool disposing) {
            // The order matters. Image work stops first, then the data source is destroyed, and
            // the current folder's view state is saved before the bag helper and its COM manager
            // are released.
            if(!disposedValue) {
                UnsubscribeBehaviorEvents();
                imageEntryAsyncCalculationManager.Dispose();
                DestroyDataSource();
                SaveAndReleaseCurrentPropertyBag();
                ReleaseView();
                propertyBagHelper.Dispose();
                // DoWith is used so the navigation controller's CurrentFolderChanged handler is
                // removed last.
                navigationController.DoWith(UnsubscribeNavigationControllerEvents);
                disposedValue = true;
            }
        }

        public void Dispose() {
            Dispose(true);
        }
        #endregion
    }

    /// <summary>
    /// The internal constructor means only code in this assembly can create instances.
    /// </summary>
    public class ColumnManager {
        internal ColumnManager() { }
    }
}
