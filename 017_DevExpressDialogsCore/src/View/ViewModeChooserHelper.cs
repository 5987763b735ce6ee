/*
 * Maps a vertical view-mode slider onto view modes and icon sizes. The slider height is split into
 * nine equal intervals. The list-like modes get one tick each, while the small, medium and large
 * icon modes get a run of fine ticks whose icon size grows step by step. Lookups turn a slider
 * value into a mode and icon size, or turn a mode or icon size back into a slider value.
 */
namespace DevExpress.Dialogs.Core.View {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using DevExpress.Data.Extensions;
    public class ViewModeChooserHelper {
        static int IntervalsCount = 9;
        static int IconChangeStepsCount = 16;
        static Dictionary<ViewMode, int> IconChangeDeltaMap = new Dictionary<ViewMode, int>(){{ViewMode.SmallIcon, 2}, {ViewMode.MediumIcon, 3}, {ViewMode.LargeIcon, 10}};
        /// <summary>
        /// Order of the modes along the slider, and the cycle that ToggleViewMode follows.
        /// </summary>
        static ViewMode[] ViewModes = new ViewMode[] { ViewMode.Content, ViewMode.Tiles, ViewMode.Details, ViewMode.List, ViewMode.SmallIcon, ViewMode.MediumIcon, ViewMode.LargeIcon, ViewMode.ExtraLargeIcon };
        public static ViewMode ToggleViewMode(ViewMode viewMode) {
            // Returns the next mode in the cycle, wrapping from ExtraLargeIcon back to Content.
            return ViewModes[(ViewModes.FindIndex(x => x == viewMode) + 1) % ViewModes.Length];
        }
        public static double CalcSliderHeight(double menuHeight) {
            // For example, 90 gives 90 - 10 + 4 = 84.
            return menuHeight - menuHeight / IntervalsCount + 4;
        }
        Dictionary<double, Tuple<int, ViewMode>> TicksInfoMap { get; set; }
        Dictionary<ViewMode, double> ViewModeToTickMap { get; set; }
        public double Maximum { get; private set; }
        public ViewModeChooserHelper(double sliderHeight) {
            Maximum = sliderHeight;
            TicksInfoMap = new Dictionary<double, Tuple<int, ViewMode>>();
            ViewModeToTickMap = new Dictionary<ViewMode, double>();
            InitializeTicksInfo();
        }
        void InitializeTicksInfo() {
            TicksInfoMap.Clear();
            ViewModeToTickMap.Clear();
            double interval = Maximum / IntervalsCount;
            int iconViewModesIndex = 0;
            // A zero height leaves both maps empty, so GetTicks yields nothing.
            if (Maximum == 0.0)
                return;
            // With Maximum 9 (interval 1): Content at 0, Tiles 1, Details 2, List 3, SmallIcon
            // from 4 up to 6, MediumIcon from 6 up to 7, LargeIcon from 7 up to 9, and
            // ExtraLargeIcon at 9.
            for (double i = 0.0; i <= Maximum; i += interval) {
                ViewModeToTickMap[ViewModes[iconViewModesIndex]] = i;
                if (IconChangeDeltaMap.ContainsKey(ViewModes[iconViewModesIndex])) {
                    foreach (var item in GetIconViewModeTicksMap(ViewModes[iconViewModesIndex], ViewModes[iconViewModesIndex] == ViewMode.MediumIcon ? interval : 2 * interval)) {
                        TicksInfoMap[item.Key + i] = Tuple.Create(item.Value, ViewModes[iconViewModesIndex]);
                    }
                    // The small and large icon ranges span two intervals, so i skips one extra
                    // interval; the medium range spans one.
                    i += ViewModes[iconViewModesIndex] == ViewMode.MediumIcon ? 0.0 : interval;
                } else {
                    TicksInfoMap[i] = Tuple.Create(ViewHelper.GetIconSizeByMode(ViewModes[iconViewModesIndex]), ViewModes[iconViewModesIndex]);
                }
                iconViewModesIndex++;
            }
            // Repeatedly adding a fractional interval can leave i just past Maximum, which skips
            // the last iteration. This still puts ExtraLargeIcon at the top end.
            if (!TicksInfoMap.ContainsKey(Maximum)) {
                TicksInfoMap[Maximum] = Tuple.Create(ViewHelper.GetIconSizeByMode(ViewMode.ExtraLargeIcon), ViewMode.ExtraLargeIcon);
                ViewModeToTickMap[ViewMode.ExtraLargeIcon] = Maximum;
            }
        }
        IDictionary<double, int> GetIconViewModeTicksMap(ViewMode viewMode, double interval) {
            var result = new Dictionary<double, int>();
            // Sub-ticks are one sixteenth of the span apart. The icon size starts at the mode's
            // base size and grows by that mode's delta each step, e.g. by 2 for SmallIcon and 10
            // for LargeIcon.
            double innerInterval = interval / IconChangeStepsCount;
            int icon = ViewHelper.GetIconSizeByMode(viewMode);
            int delta = IconChangeDeltaMap[viewMode];
            for (double i = 0.0; i < interval; i += innerInterval) {
                result.Add(i, icon);
                icon += delta;
            }
            return result;
        }
        public IEnumerable<double> GetTicks() {
            return TicksInfoMap.Keys;
        }
        public ViewMode GetTickValueViewMode(double tickValue) {
            return GetTickInfo(tickValue).Item2;
        }
        public int GetTickValueIconSize(double tickValue) {
            return GetTickInfo(tickValue).Item1;
        }
        Tuple<int, ViewMode> GetTickInfo(double tickValue) {
            Tuple<int, ViewMode> result;
            if (TicksInfoMap.TryGetValue(tickValue, out result))
                return result;
            var ticks = TicksInfoMap.Keys.ToArray();
            // Between ticks, BinarySearch returns the complement of the index of the next larger
            // key, so this picks the next higher tick: keys 0, 1, 2 and value 1.5 give 2. Values
            // past the end clamp to the last tick, and values below the first clamp to it. The key
            // array must be ascending for this to work.
            int lowerBound = Array.BinarySearch(ticks, tickValue) * -1 - 1;
            if (!(lowerBound < ticks.Length))
                lowerBound = ticks.Length - 1;
            if (lowerBound < 0)
                lowerBound = 0;
            return TicksInfoMap[ticks[lowerBound]];
        }
        public double GetIconSizeTick(ViewMode viewMode, int iconSize) {
            var filtered = TicksInfoMap.Where(x => x.Value.Item1 == iconSize);
            // When several ticks share the size, the one with the requested mode is taken. If none
            // matches, or no tick has that size, the result is key 0.
            return filtered.Count() > 1 ? filtered.FirstOrDefault(x => x.Value.Item2 == viewMode).Key : filtered.FirstOrDefault().Key;
        }
        public double GetViewModeTickValue(ViewMode viewMode) {
            double result = 0;
            // A mode with no tick yields 0.
            ViewModeToTickMap.TryGetValue(viewMode, out result);
            return result;
        }
    }
}
