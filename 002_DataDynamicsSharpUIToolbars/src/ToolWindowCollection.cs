/*
 * Keeps an ordered list of ToolWindow objects and stamps the collection's toolbar manager and
 * owning pane, when set, onto each window as it is added or inserted. Changes are reported through
 * the internal CollectionChanged event. Add and AddRange raise it only when a manager is set and
 * its AutoRedraw is on, while Insert, Remove and RemoveAt raise it on each call. Removing a window
 * also detaches it from a pane. Name lookups scan the list in order, and the reorder helpers edit
 * the inner list directly without raising the event.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars {
    #region ToolbarCollectionItem
    /// <summary>
    /// Property grids edit this collection through ToolbarLayoutTypeEditor instead of the default
    /// collection editor.
    /// </summary>
    [Editor(typeof(ToolbarLayoutTypeEditor), typeof(UITypeEditor))]
    public sealed class ToolWindowCollection : CollectionBase {
        #region private fields and constructors
        #region fields
        internal event EventHandler CollectionChanged;
        private UiToolbarManager uiToolbarManager;
        internal Pane owningPane;
        #endregion

        #region constructors
        /// <summary>
        /// With no manager or pane, Add and Insert leave a window's PaneInternal and
        /// UiToolbarManager as they were.
        /// </summary>
        public ToolWindowCollection() : this(null, null) {

        }

        internal ToolWindowCollection(UiToolbarManager mgr, Pane pnOwner) {
            uiToolbarManager = mgr;
            owningPane = pnOwner;
        }
        #endregion
        #endregion

        #region public properties and methods
        #region indexers
        public ToolWindow this[int index] {
            get {
                try {
                    return (ToolWindow)List[index];
                } catch (ArgumentException ex) {
                    throw ex;
                }
            }
            set {
                try {
                    List[index] = value;
                } catch (ArgumentException ex) {
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Matches the first window whose Name equals the key, so with duplicate names the later
        /// windows are unreachable here.
        /// </summary>
        public ToolWindow this[string name] {
            get {
                ToolWindow tw = FindByName(name);
                if (tw == null)
                    throw new ArgumentException("Toolwindow with name not found");

                return tw;
            }
            set {
                ToolWindow tw = FindByName(name);
                // The setter writes through InnerList, so the replacement skips any CollectionBase
                // hooks and is not stamped with the manager or pane and raises no event.
                if (tw != null)
                    InnerList[IndexOf(tw)] = value;
                else
                    throw new ArgumentException("Toolwindow with name not found");
            }
        }
        #endregion

        #region public methods
        public bool Contains(ToolWindow value) {
            try {
                return (List.Contains(value));
            } catch (Exception ex) {
                throw ex;
            }
        }

        public void CopyTo(ToolWindow[] values, int index) {
            try {
                List.CopyTo(values, index);
            } catch (Exception ex) {
                throw ex;
            }
        }

        public int IndexOf(ToolWindow value) {
            try {
                return List.IndexOf(value);
            } catch (Exception ex) {
                throw ex;
            }
        }

        public int Add(ToolWindow value) {
            int n = 0;
            try {
                n = List.Add(value);
            } catch (Exception ex) {
                throw ex;
            }
            if (owningPane != null)
                value.PaneInternal = owningPane;

            if (uiToolbarManager != null) {
                value.UiToolbarManager = uiToolbarManager;
                if (uiToolbarManager.AutoRedraw)
                    OnContainerChanged();
            }
            return n;
        }

        public void AddRange(ToolWindow[] toolWindows) {
            try {
                // InnerList.AddRange adds the whole array in one step, and the windows are stamped
                // only after it succeeds.
                InnerList.AddRange(toolWindows);
            } catch (Exception ex) {
                throw ex;
            }

            if (owningPane != null) {
                foreach (ToolWindow tw in toolWindows)
                    tw.PaneInternal = owningPane;
            }

            if (uiToolbarManager != null) {
                foreach (ToolWindow tw in toolWindows)
                    tw.UiToolbarManager = uiToolbarManager;

                if (uiToolbarManager.AutoRedraw) {
                    OnContainerChanged();
                }
            }
        }

        public void Insert(int index, ToolWindow value) {
            try {
                List.Insert(index, value);
            } catch (Exception ex) {
                throw ex;
            }

            if (owningPane != null)
                value.PaneInternal = owningPane;

            if (uiToolbarManager != null)
                value.UiToolbarManager = uiToolbarManager;

            // Unlike Add, Insert raises the change event whether or not a manager is set.
            OnContainerChanged();
        }

        public void RemoveAt(int index) {
            // A bad index throws from the indexer before anything is removed; the else branch is
            // reached only when a stored entry is null.
            ToolWindow tw = this[index];
            if (tw != null)
                Remove(tw);
            else
                throw new ArgumentOutOfRangeException("index out of range");

            // Remove has already raised the event, so one RemoveAt call notifies listeners twice.
            OnContainerChanged();
        }

        public void Remove(ToolWindow value) {
            try {
                List.Remove(value);
            } catch (Exception ex) {
                throw ex;
            }

            // With an owning pane, the window is detached only if that pane still lists it.
            // Otherwise the window's own pane is asked to drop it, and only if that pane's toolbar
            // manager has AutoRedraw on.
            if (owningPane != null) {
                if (owningPane.ToolWindows.Contains(value))
                    owningPane.RemoveToolWindow(value);
            } else
                if (value.Pane != null && value.Pane.PaneManager.ToolbarManager.AutoRedraw)
                    value.Pane.RemoveToolWindow(value);

            OnContainerChanged();
        }

        public void Clear() {
            int c = Count;
            try {
                // Walking from the end keeps the remaining indices valid: with three windows it
                // removes index 2, then 1, then 0.
                for (int i = (c - 1); i >= 0; i--)
                    RemoveAt(i);
            } catch (Exception ex) {
                throw ex;
            }
        }
        #endregion

        #region internal methods
        /// <summary>
        /// Linear scan that returns null on no match; the string indexer turns that null into an
        /// ArgumentException.
        /// </summary>
        internal ToolWindow FindByName(string name) {
            int c = Count;
            for (int i = 0; i < c; i++) {
                ToolWindow tw = this[i];
                if (tw.Name == name)
                    return tw;
            }
            return null;
        }
        #endregion
        #region properties
        public int Count {
            get { return List.Count; }
        }

        internal UiToolbarManager UiToolbarManager {
            get { return uiToolbarManager; }
            set { uiToolbarManager = value; }
        }

        internal Pane OwnerPane {
            get { return owningPane; }
        }
        #endregion
        #endregion

        #region protected and internal interfaces
        /// <summary>
        /// Lets other code raise the change event after it has edited windows itself, for example
        /// after MoveToIndex.
        /// </summary>
        internal void NotifyChanged() {
            OnContainerChanged();
        }

        private void OnContainerChanged() {
            if (CollectionChanged != null)
                CollectionChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// The index is applied after the removal: for [A, B, C], MoveToIndex(2, A) first gives [B,
        /// C] and then [B, C, A].
        /// </summary>
        internal void MoveToIndex(int index, ToolWindow value) {
            InnerList.Remove(value);
            InnerList.Insert(index, value);
        }

        /// <summary>
        /// Moves an existing window to the last position, or appends a new one, without raising
        /// CollectionChanged.
        /// </summary>
        internal void MoveToEnd(ToolWindow value) {
            InnerList.Remove(value);
            InnerList.Add(value);
        }
        #endregion
    }
    #endregion
}
