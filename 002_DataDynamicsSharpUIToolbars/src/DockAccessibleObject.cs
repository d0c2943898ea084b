/*
 * Exposes a dock to accessibility clients as a toolbar whose children are flattened band by band,
 * each docked band giving its tools followed by one slot for the band itself. GetChildCount and
 * GetChild walk this same order.
 */
using System;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class DockAccessibleObject : System.Windows.Forms.Control.ControlAccessibleObject
	{
		public DockAccessibleObject(System.Windows.Forms.Control dock) : base(dock)
		{
		}

		public override System.Windows.Forms.AccessibleStates State
		{
			get
			{
				return base.State | System.Windows.Forms.AccessibleStates.Focused | System.Windows.Forms.AccessibleStates.Selected;
			}
		}

		public override string Value
		{
			get
			{
				return "";
			}
		}

		public override System.Windows.Forms.AccessibleRole Role
		{
			get
			{
				return System.Windows.Forms.AccessibleRole.ToolBar;
			}
		}

		public override int GetChildCount()
		{
			var dock = Owner as Dock;
			var count = 0;
			for (var i = 0; i < dock.DockedBands.Count; i++)
			{
				// The +1 is the band's own slot; bands with 2 and 3 tools give 7 children.
				count += dock.DockedBands[i].Tools.Count + 1;
			}

			return count;
		}

		public override System.Windows.Forms.AccessibleObject GetChild(int index)
		{
			var dock = Owner as Dock;
			Band band = null;
			for (var i = 0; i < dock.DockedBands.Count; i++)
			{
				band = dock.DockedBands[i];
				// With tool counts 2 and 3, index 5 skips the first band, becomes 2, and selects
				// the second band's third tool.
				if ((index >= 0 && (index < band.Tools.Count)) || index == band.Tools.Count)
				{
					break;
				}

				index -= band.Tools.Count + 1;
				band = null;
			}

			if (null != band)
			{
				if (index == band.Tools.Count)
				{
					return ((DockableBand)band).AccessibilityObject;
				}

				return band.Tools[index].AccessibilityObject;
			}

			// Negative or too-large indexes match no band and yield null.
			return null;
		}
	}
}
