/*
 * Exposes toolbar bands to accessibility clients: a popup band reports itself as a menu popup, and
 * a dockable band reports itself as a toolbar. Both classes report an empty name, no parent, and
 * bounds taken from the band's location and size. Their children are the accessibility objects of
 * the band's tools, in the band's tool order. Hit testing passes the given point through the band
 * dock manager's mapping for that kind of band. It then asks the band which tool lies there.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
    class PopupBandAccessibleObject : Control.ControlAccessibleObject
    {
        /// <summary>
        /// The band supplies location, size and tools, while the base object is built on the popup
        /// form rather than on the band.
        /// </summary>
        PopupBand band;
        public PopupBandAccessibleObject(PopupBand band, PopupForm popup)
            : base(popup)
        {
            this.band = band;
        }

        public override AccessibleRole Role
        {
            get
            {
                return AccessibleRole.MenuPopup;
            }
        }

        public override string Name
        {
            get
            {
                return "";
            }
        }

        public override AccessibleObject Parent
        {
            get
            {
                return null;
            }
        }

        public override Rectangle Bounds
        {
            get
            {
                // Starts from Rectangle.Empty so only Location and Size need setting; e.g. a band
                // at (10,20) sized 100x24 yields {10,20,100,24}.
                Rectangle r = Rectangle.Empty;

                r.Location = band.Location;
                r.Size = band.Size;

                return r;
            }
        }

        public override AccessibleStates State
        {
            get
            {
                // Focused and Selected are added to the base state unconditionally, whatever the
                // real focus is.
                return base.State |
                    AccessibleStates.Focused | 
                    AccessibleStates.Selected;
            }
        }

        public override AccessibleObject HitTest(int x, int y)
        {
            Point pt = Point.Empty;
            pt.X = x;
            pt.Y = y;

            // The raw point is mapped for this popup band before HitTestInternal, which reports
            // the tool found through the ref argument.
            pt = band.UiToolbarManager.BandDockManager.GetPopupPoint(pt, band);

            Tool t = null;
            band.HitTestInternal(pt, ref t);

            if (t != null)
            {
                return t.AccessibilityObject;
            }

            // No tool under the point gives null rather than this object.
            return null;
        }

        public override int GetChildCount()
        {
            return band.Tools.Count;
        }

        public override AccessibleObject GetChild(int index)
        {
            // The index goes straight to the Tools indexer, so its range is the same as
            // GetChildCount.
            return band.Tools[index].AccessibilityObject;
        }

    }

    class DockableBandAccessibleObject : Control.ControlAccessibleObject
    {
        /// <summary>
        /// Mirrors the popup class, but the base object is built on the given owner control.
        /// </summary>
        DockableBand band;
        public DockableBandAccessibleObject(DockableBand band, Control owner) : base(owner)
        {
            this.band = band;
        }

        public override AccessibleRole Role
        {
            get
            {
                return AccessibleRole.ToolBar;
            }
        }

        public override string Name
        {
            get
            {
                return "";
            }
        }

        public override AccessibleObject Parent
        {
            get
            {
                return null;
            }
        }

        public override Rectangle Bounds
        {
            get
            {
                Rectangle r = Rectangle.Empty;

                r.Location = band.Location;
                r.Size = band.Size;

                return r;
            }
        }

        public override AccessibleStates State
        {
            get
            {
                return base.State |
                    AccessibleStates.Focused |
                    AccessibleStates.Selected;
            }
        }

        public override AccessibleObject HitTest(int x, int y)
        {
            Point pt = Point.Empty;
            pt.X = x;
            pt.Y = y;

            // Dockable bands use GetDockableBandPoint instead of the popup mapping; the rest of
            // the lookup is identical.
            pt = band.UiToolbarManager.BandDockManager.GetDockableBandPoint(pt, band);

            Tool t = null;
            band.HitTestInternal(pt, ref t);

            if (t != null)
            {
                return t.AccessibilityObject;
            }

            return null;
        }

        public override int GetChildCount()
        {
            return band.Tools.Count;
        }

        public override AccessibleObject GetChild(int index)
        {
            return band.Tools[index].AccessibilityObject;
        }
    }
}
