/*
 * Supports the panel controls with a design-time converter and an owning collection for list bar
 * groups, event data types for item, group and tab events, and static drawing, color and native
 * interop helpers. When the collection has an owning list bar, it points each inserted group back
 * at that owner. Outside the designer, it also relayouts the owner after every insert, set, remove
 * or clear, and takes controls out of it when groups leave. The edit event types start with the
 * current text as the label and expose writable Label and CancelEdit values for handlers. The
 * glyph painters place shapes by fixed pixel offsets inside a given rectangle. The color helpers
 * blend and scale channels and convert between RGB and an integer HSL scale whose two directions
 * share the same constants.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
		#region UiListBarGroupTypeConverter
		/// <summary>
		/// Lets a designer serializer turn a UiListBarGroup into a constructor call by exposing
		/// conversion to InstanceDescriptor.
		/// </summary>
		[Description("Provides a unified way of converting types of values to other types, as well as for accessing standard values and sub-properties.")]
		public class UiListBarGroupTypeConverter : TypeConverter
		{
			#region CanConvertTo

			[Description("Returns whether this converter can convert the object to the specified type, using the specified context.")]
			public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
			{
				// Conversion to InstanceDescriptor is claimed for any context; every other
				// destination type falls to the base TypeConverter rules.
				if (destinationType == typeof(InstanceDescriptor))
				{
					return true;
				}
				return base.CanConvertTo(context, destinationType);
			}
			#endregion

			#region ConvertTo

			[Description("Converts the given value object to the specified type, using the specified context and culture information.")]
			public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
			{
				// Only a UiListBarGroup value gets a descriptor; any other value or destination
				// goes to the base conversion, which throws NotSupportedException when it cannot
				// convert.
				if (destinationType == typeof(InstanceDescriptor) && value is UiListBarGroup)
				{
					UiListBarGroup theUiListBarGroup = (UiListBarGroup)value;

					// The descriptor names the parameterless constructor and carries no arguments,
					// so the group it describes is built empty; none of the value's property
					// values go into the descriptor.
					ConstructorInfo ci = typeof(UiListBarGroup).GetConstructor(new System.Type[] {});

					// GetConstructor returns null when there is no public parameterless
					// constructor, and the method then falls through to the base conversion.
					if (ci != null)
					{
						return new InstanceDescriptor(ci, new object[] {});
					}
				}
				return base.ConvertTo(context, culture, value, destinationType);
			}
			#endregion
		}
		#endregion

		#region UiListBarGroupCollection
		/// <summary>
		/// A Collection of UiListBarGroups.
		/// </summary>
		[Description("A Collection of UiListBarGroups.")]
		public class UiListBarGroupCollection : CollectionBase
		{
			/// <summary>
			/// Owning list bar. It stays null when the public constructor is used, and then the
			/// completion hooks below do nothing until ListBar is set.
			/// </summary>
			private UiListBar theUiListBar = null;

			/// <summary>
			/// Binds the collection to its owner, so inserted groups get linked back to it and
			/// changes trigger its relayout.
			/// </summary>
			internal UiListBarGroupCollection(UiListBar listBar)
			{
				this.theUiListBar = listBar;
			}

			/// <summary>
			/// Creates a new instance of the UiListBarGroupCollection.
			/// </summary>
			[Description("Creates a new instance of the UiListBarGroupCollection.")]
			public UiListBarGroupCollection()
			{
			}
			/// <summary>
			/// Gets or sets the UiListBarGroup at the specified index.
			/// </summary>
			[Description("Gets or sets the UiListBarGroup at the specified index.")]
			public UiListBarGroup this[int index]
			{
				get
				{
					// The as cast yields null instead of throwing if an entry that is not a
					// UiListBarGroup got in through the untyped IList view.
					return List[index] as UiListBarGroup;
				}
				set
				{
					// Setting through List runs the CollectionBase set hooks, so OnSetComplete
					// relayouts the owner.
					List[index] = value;
				}
			}
			
			/// <summary>
			/// Copies the entire UiListBarGroupCollection to a one dimensional array
			/// </summary>
			[Description("Copies the entire UiListBarGroupCollection to a one dimensional array")]
			public void CopyTo(UiListBarGroup[] values, int index)
			{
				try 
				{
					// Goes through the non-generic ICollection copy; values must have room for
					// Count elements starting at index.
					System.Collections.ICollection oIList = (System.Collections.ICollection)List;
					oIList.CopyTo(values, index);
				}
				catch (Exception ex)
				{
					//raise error
					throw ex;
				}
			}
			/// <summary>
			/// Adds a UiListBarGroup to the end of the collection.
			/// </summary>
			[Description("Adds a UiListBarGroup to the end of the collection.")]
			public int Add(UiListBarGroup value)
			{
				// Returns the zero-based index the group lands at, which is the Count before the
				// call; OnInsertComplete then links the group and lays it out.
				return List.Add(value);
			}
			/// <summary>
			/// Inserts a UiListBarGroup into the Collection at the specified index.
			/// </summary>
			[Description("Inserts a UiListBarGroup into the Collection at the specified index.")]
			public void Insert(int index, UiListBarGroup value)
			{
				// CollectionBase rejects an index outside 0..Count before any hook runs.
				List.Insert(index, value);
			}
            /// <summary>
            /// Determines whether a UiListBarGroup is in the Collection.
            /// </summary>
            [Description("Determines whether a UiListBarGroup is in the Collection.")]
            public bool Contains(UiListBarGroup value)
			{
				// ArrayList matching uses Equals, which is reference identity unless
				// UiListBarGroup overrides it.
				return List.Contains(value);
			}

			/// <summary>
			/// Searches for the specified UiListBarGroup and returns the zero-based index
			/// of the first occurrence within the entire Collection.
			/// </summary>
			[Description("Searches for the specified UiListBarGroup and returns the zero-based index")]
			public int IndexOf(UiListBarGroup value)
			{
				// Returns -1 when the group is absent.
				return List.IndexOf(value);
			}
			/// <summary>
			/// Removes the UiListBarGroup from this Collection.
			/// </summary>
			[Description("Removes the UiListBarGroup from this collection.")]
			public void Remove(UiListBarGroup value)
			{
				// After a successful removal, OnRemoveComplete detaches the group's hosted control
				// from the owner and relayouts.
				List.Remove(value);
			}

			/// <summary>
			/// Lets the owner attach a collection that was built without one. Changing it does not
			/// update ListBar on groups already inside.
			/// </summary>
			internal UiListBar ListBar
			{
				get
				{
					return this.theUiListBar;
				}
				set
				{
					this.theUiListBar = value;
				}
			}

			/// <summary>
			/// Performs additional custom processes after inserting a new UiListBarGroup into the Collection.
			/// </summary>
			[Description("Performs additional custom processes after inserting a new UiListBarGroup into the Collection.")]
			protected override void OnInsertComplete(Int32 index, Object value)
			{
				// The inserted group is pointed at the owner before the design-mode check, so it
				// is linked even in the designer, where only the relayout is skipped.
				if(this.theUiListBar != null)
				{
					((UiListBarGroup)value).ListBar = this.theUiListBar;
					// Relayout runs when the owner is unsited or its site is not in design mode; a
					// sited owner in design mode skips it.
					if (this.theUiListBar.Site == null || !this.theUiListBar.Site.DesignMode)
					{
						this.theUiListBar.Relayout(true);
					}
				}
			}
            /// <summary>
            /// Performs additional custom processes after setting a value in the collection.
            /// </summary>
            [Description("Performs additional custom processes after setting a value in the collection.")]
            protected override void OnSetComplete(Int32 index, Object oldValue, Object newValue)
			{
				if(this.theUiListBar != null)
				{
					// Uses the same design-mode check as insert; a replacement only triggers a
					// relayout.
					if (this.theUiListBar.Site == null || !this.theUiListBar.Site.DesignMode)
					{
						this.theUiListBar.Relayout(true);
					}
				}
			}
            /// <summary>
            /// Performs additional custom processes after removing a value from the collection.
            /// </summary>
            [Description("Performs additional custom processes after removing a value from the collection.")]
            protected override void OnRemoveComplete(Int32 index, Object value)
			{
				if(this.theUiListBar != null)
				{
					if (this.theUiListBar.Site == null || !this.theUiListBar.Site.DesignMode)
					{
						// The removed group's hosted control is taken out of the owner's Controls
						// before relayout, so the list bar is no longer its parent.
						if(((UiListBarGroup)value).HostedControl != null)
						{
							this.theUiListBar.Controls.Remove(((UiListBarGroup)value).HostedControl);
						}
						this.theUiListBar.Relayout(true);
					}
				}
			}
            /// <summary>
            /// Performs additional custom processes after clearing the collection. 
            /// </summary>
            [Description("Performs additional custom processes after clearing the collection. ")]
            protected override void OnClearComplete()
			{
				if(this.theUiListBar != null)
				{
					if (this.theUiListBar.Site == null || !this.theUiListBar.Site.DesignMode)
					{
						// Controls.Clear removes every child control of the list bar, not only
						// controls hosted by groups, and then the relayout runs.
						this.theUiListBar.Controls.Clear();
						this.theUiListBar.Relayout(true);
					}
				}
			}
		}
		#endregion

	#region ItemEventArgs
	/// <summary>
	/// Carries the item an item event is about.
	/// </summary>
	public class UiItemEventArgs : EventArgs
	{
		private UiItem theUiItem = null;

		public UiItemEventArgs(UiItem item)
		{
			this.theUiItem = item;
		}

		public UiItem Item
		{
			get
			{
				return this.theUiItem;
			}
		}
	}
	#endregion

	#region ItemEditEventArgs
	/// <summary>
	/// Edit data for an item: Label starts as the proposed text and CancelEdit starts as false, and
	/// handlers can write both.
	/// </summary>
	public class UiItemEditEventArgs : UiItemEventArgs
	{
		private string theLabel;
		private bool theCancelEdit = false;

		/// <summary>
		/// Seeds Label from item.Text, so a null item throws NullReferenceException here.
		/// </summary>
		public UiItemEditEventArgs(UiItem item) : this(item, item.Text)
		{
		}

		public UiItemEditEventArgs(UiItem item, String label) : base(item)
		{
			this.theLabel = label;
		}

		public bool CancelEdit
		{
			get
			{
				return this.theCancelEdit;
			}
			set
			{
				this.theCancelEdit = value;
			}
		}

		public string Label
		{
			get
			{
				return this.theLabel;
			}
			set
			{
				this.theLabel = value;
			}
		}
	}
	#endregion

	#region GroupEditEventArgs
	/// <summary>
	/// Edit data for a list bar group, built like UiItemEditEventArgs but holding the group
	/// directly instead of deriving from an item event type.
	/// </summary>
	public class UiListBarEditEventArgs : EventArgs
	{
		private string theLabel;
		private bool theCancelEdit = false;
		private UiListBarGroup theGroup;

		/// <summary>
		/// Takes the label from group.Text, so a null group throws here.
		/// </summary>
		public UiListBarEditEventArgs(UiListBarGroup group)
			: this(group, group.Text)
		{
		}

		public UiListBarEditEventArgs(UiListBarGroup group, String label)
		{
			this.theLabel = label;
			this.theGroup = group;
		}

		public UiListBarGroup Group
		{
			get
			{
				return this.theGroup;
			}
		}

		public bool CancelEdit
		{
			get
			{
				return this.theCancelEdit;
			}
			set
			{
				this.theCancelEdit = value;
			}
		}

		public string Label
		{
			get
			{
				return this.theLabel;
			}
			set
			{
				this.theLabel = value;
			}
		}
	}
	#endregion

	#region GroupEventArgs
	/// <summary>
	/// Carries the task bar group an event is about; the constructor does not check it for null.
	/// </summary>
	public class UiTaskBarEventArgs : EventArgs
	{
		private UiTaskBarGroup theUiTaskBarGroup = null;

		public UiTaskBarEventArgs(UiTaskBarGroup group)
		{
			this.theUiTaskBarGroup = group;
		}

		public UiTaskBarGroup Group
		{
			get
			{
				return this.theUiTaskBarGroup;
			}
		}
	}
	#endregion

	#region GroupEditEventArgs
	/// <summary>
	/// Edit data for a task bar group, with the same Label and CancelEdit pattern as the list bar
	/// edit data.
	/// </summary>
	public class UiTaskBarEditEventArgs : EventArgs
	{
		private string theLabel;
		private bool theCancelEdit = false;
		private UiTaskBarGroup theGroup;

		/// <summary>
		/// Takes the label from group.Text, so a null group throws here.
		/// </summary>
		public UiTaskBarEditEventArgs(UiTaskBarGroup group)
			: this(group, group.Text)
		{
		}

		public UiTaskBarEditEventArgs(UiTaskBarGroup group, String label)
		{
			this.theLabel = label;
			this.theGroup = group;
		}

		public UiTaskBarGroup Group
		{
			get
			{
				return this.theGroup;
			}
		}

		public bool CancelEdit
		{
			get
			{
				return this.theCancelEdit;
			}
			set
			{
				this.theCancelEdit = value;
			}
		}

		public string Label
		{
			get
			{
				return this.theLabel;
			}
			set
			{
				this.theLabel = value;
			}
		}
	}
	#endregion

	#region UiTabViewEventHanlder
	/// <summary>
	/// Carries the tab page a tab view event is about.
	/// </summary>
	public class UiTabViewEventArgs : EventArgs
	{
		private UiTabPage theUiTabPage = null;

		public UiTabViewEventArgs(UiTabPage page)
		{
			this.theUiTabPage = page;
		}

		public UiTabPage TabPage
		{
			get
			{
				return this.theUiTabPage;
			}
		}
	}

	/// <summary>
	/// Adds a Cancel flag that stays false until a handler sets it.
	/// </summary>
	public class UiTabViewCancelEventArgs : UiTabViewEventArgs
	{
		private bool theCancel = false;

		public UiTabViewCancelEventArgs(UiTabPage page) : base(page)
		{
		}

		public bool Cancel
		{
			get
			{
				return this.theCancel;
			}
			set
			{
				this.theCancel = value;
			}
		}
	}
	#endregion

    /// <summary>
    /// Each glyph is placed by fixed pixel offsets from the rectangle's center or edges. The
    /// chevrons keep a fixed size, while the X and the arrows stretch with the rectangle.
    /// </summary>
    internal class ArrowGlyphs
    {
        #region internal static void DrawDownChevron(Graphics g, Rectangle rc, Color arrowColor)
        internal static void DrawDownChevron(Graphics g, Rectangle rc, Color arrowColor)
        {
            Pen p = new Pen(arrowColor, 1);
            // Integer halving gives the center; a 16x16 rectangle at the origin gives (8,8).
            Point center = Point.Empty;
            center.X = rc.X + (rc.Width / 2);
            center.Y = rc.Y + (rc.Height / 2);

            Point[] ptsArrow = new Point[3];
            ptsArrow[0] = Point.Empty;
            // First stroke is a downward V with its arms at center.Y - 4 and its tip at center.Y -
            // 1: (5,4), (8,7), (11,4) for center (8,8).
            ptsArrow[0].X = center.X - 3;
            ptsArrow[0].Y = center.Y - 4;
            ptsArrow[1] = Point.Empty;
            ptsArrow[1].X = center.X;
            ptsArrow[1].Y = center.Y - 1;
            ptsArrow[2] = Point.Empty;
            ptsArrow[2].X = center.X + 3;
            ptsArrow[2].Y = center.Y - 4;
            g.DrawLines(p, ptsArrow);

            // Pulling the arms in and the tip up by one draws a second line beside the first,
            // making the stroke two pixels thick: (6,4), (8,6), (10,4).
            ptsArrow[0].Offset(1, 0);
            ptsArrow[1].Offset(0, -1);
            ptsArrow[2].Offset(-1, 0);
            g.DrawLines(p, ptsArrow);

            // The doubled V is repeated four pixels lower, giving two stacked chevrons: (6,8),
            // (8,10), (10,8) and then (5,8), (8,11), (11,8).
            ptsArrow[0].Offset(0, 4);
            ptsArrow[1].Offset(0, 4);
            ptsArrow[2].Offset(0, 4);
            g.DrawLines(p, ptsArrow);

            ptsArrow[0].Offset(-1, 0);
            ptsArrow[1].Offset(0, 1);
            ptsArrow[2].Offset(1, 0);
            g.DrawLines(p, ptsArrow);

            p.Dispose();
        }
        #endregion
        #region internal static void DrawUpChevron(Graphics g, Rectangle rc, Color arrowColor)
        internal static void DrawUpChevron(Graphics g, Rectangle rc, Color arrowColor)
        {
            Pen p = new Pen(arrowColor, 1);
            Point center = Point.Empty;
            center.X = rc.X + (rc.Width / 2);
            center.Y = rc.Y + (rc.Height / 2);

            Point[] ptsArrow = new Point[3];
            ptsArrow[0] = Point.Empty;
            // Upward V with its arms at center.Y - 1 and its tip at center.Y - 3, which is (5,7),
            // (8,5), (11,7) for center (8,8). The following offsets thicken it and repeat it four
            // pixels lower, as in DrawDownChevron.
            ptsArrow[0].X = center.X - 3;
            ptsArrow[0].Y = center.Y - 1;
            ptsArrow[1] = Point.Empty;
            ptsArrow[1].X = center.X;
            ptsArrow[1].Y = center.Y - 3;
            ptsArrow[2] = Point.Empty;
            ptsArrow[2].X = center.X + 3;
            ptsArrow[2].Y = center.Y - 1;
            g.DrawLines(p, ptsArrow);

            ptsArrow[0].Offset(1, 0);
            ptsArrow[1].Offset(0, -1);
            ptsArrow[2].Offset(-1, 0);
            g.DrawLines(p, ptsArrow);

            ptsArrow[0].Offset(0, 4);
            ptsArrow[1].Offset(0, 4);
            ptsArrow[2].Offset(0, 4);
            g.DrawLines(p, ptsArrow);

            ptsArrow[0].Offset(-1, 0);
            ptsArrow[1].Offset(0, 1);
            ptsArrow[2].Offset(1, 0);
            g.DrawLines(p, ptsArrow);

            p.Dispose();
        }
        #endregion

        #region internal static void DrawCloseX(Graphics g, Rectangle rc, Color xColor, UiStyle style)
        internal static void DrawCloseX(Graphics g, Rectangle rc, Color xColor, UiStyle style)
        {
            // Two 2-pixel diagonals inset 3 from the left, 5 from the right and 4 from top and
            // bottom; for a 16x16 rectangle at the origin they run (3,4)-(11,12) and
            // (11,4)-(3,12).
            g.DrawLine(new Pen(xColor, 2), rc.Left + 3, rc.Top + 4, rc.Right - 5, rc.Bottom - 4);
            g.DrawLine(new Pen(xColor, 2), rc.Right - 5, rc.Top + 4, rc.Left + 3, rc.Bottom - 4);
        }
        #endregion
        #region internal static void DrawCloseXRaised(Graphics g, Rectangle rc, Color xColor, UiStyle style)
        internal static void DrawCloseXRaised(Graphics g, Rectangle rc, Color xColor, UiStyle style)
        {
            // Same X, except that its top ends sit one pixel higher at Top + 3.
            g.DrawLine(new Pen(xColor, 2), rc.Left + 3, rc.Top + 3, rc.Right - 5, rc.Bottom - 4);
            g.DrawLine(new Pen(xColor, 2), rc.Right - 5, rc.Top + 3, rc.Left + 3, rc.Bottom - 4);
        }
        #endregion

        #region internal static void DrawLeftArrowWithBar(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        internal static void DrawLeftArrowWithBar(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        {
            // Vertical 2-pixel bar at Left + 4, to the left of the triangle drawn below.
            g.DrawLine(new Pen(arrowColor, 2), rc.Left + 4, rc.Top + 3, rc.Left + 4, rc.Bottom - 4);

            Point[] arrowPoints = new Point[3];
            // Top point
            arrowPoints[0] = Point.Empty;
            arrowPoints[0].X = rc.Left + 12;
            arrowPoints[0].Y = rc.Top + 2;
            // Bottom point
            arrowPoints[1] = Point.Empty;
            arrowPoints[1].X = rc.Left + 12;
            arrowPoints[1].Y = rc.Bottom - 3;
            // Middle
            arrowPoints[2] = Point.Empty;
            arrowPoints[2].X = rc.Left + 7;
            // The tip X lies left of the base X, so the triangle points left; for 16x16 at the
            // origin the base is (12,2)-(12,13) and the tip is (7,7).
            arrowPoints[2].Y = (arrowPoints[0].Y + arrowPoints[1].Y) / 2;

            g.FillPolygon(new SolidBrush(arrowColor), arrowPoints);
        }
        #endregion
        #region internal static void DrawDownArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        internal static void DrawDownArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        {
            // Rectangle is a struct passed by value, so shrinking it by 2 on every side only
            // affects this call; 16x16 at the origin becomes (2,2,12,12).
            rc.Inflate(-2, -2);
            Point[] arrowPoints = new Point[3];
            // left
            arrowPoints[0] = Point.Empty;
            arrowPoints[0].X = rc.Left + 1;
            arrowPoints[0].Y = rc.Top + 3;
            // bottom
            arrowPoints[1] = Point.Empty;
            // Tip at the horizontal middle; with the shrunk rectangle the triangle is (3,5),
            // (8,10), (13,5).
            arrowPoints[1].X = rc.Left + ((rc.Right - rc.Left) / 2);
            arrowPoints[1].Y = rc.Bottom - 4;
            // right
            arrowPoints[2] = Point.Empty;
            arrowPoints[2].X = rc.Right - 1;
            arrowPoints[2].Y = rc.Top + 3;

            g.FillPolygon(new SolidBrush(arrowColor), arrowPoints);
        }
        #endregion
        #region internal static void DrawUpArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        internal static void DrawUpArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        {
            rc.Inflate(-2, -2);
            Point[] arrowPoints = new Point[3];
            // left
            arrowPoints[0] = Point.Empty;
            arrowPoints[0].X = rc.Left;
            arrowPoints[0].Y = rc.Bottom - 4;
            // top
            arrowPoints[1] = Point.Empty;
            // With the shrunk 16x16 rectangle the triangle is (2,10), (8,4), (13,10).
            arrowPoints[1].X = rc.Left + ((rc.Right - rc.Left) / 2);
            arrowPoints[1].Y = rc.Top + 2;
            // right
            arrowPoints[2] = Point.Empty;
            arrowPoints[2].X = rc.Right - 1;
            arrowPoints[2].Y = rc.Bottom - 4;

            g.FillPolygon(new SolidBrush(arrowColor), arrowPoints);
        }
        #endregion
        #region internal static void DrawLeftArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        internal static void DrawLeftArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        {
            // Same triangle as DrawLeftArrowWithBar, without the bar.
            Point[] arrowPoints = new Point[3];
            // Top point
            arrowPoints[0] = Point.Empty;
            arrowPoints[0].X = rc.Left + 12;
            arrowPoints[0].Y = rc.Top + 2;
            // Bottom point
            arrowPoints[1] = Point.Empty;
            arrowPoints[1].X = rc.Left + 12;
            arrowPoints[1].Y = rc.Bottom - 3;
            // Middle
            arrowPoints[2] = Point.Empty;
            arrowPoints[2].X = rc.Left + 7;
            arrowPoints[2].Y = (arrowPoints[0].Y + arrowPoints[1].Y) / 2;

            g.FillPolygon(new SolidBrush(arrowColor), arrowPoints);
        }
        #endregion
        #region internal static void DrawRightArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        internal static void DrawRightArrow(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        {
            Point[] arrowPoints = new Point[3];
            // Top point
            arrowPoints[0] = Point.Empty;
            arrowPoints[0].X = rc.Left + 4;
            arrowPoints[0].Y = rc.Top + 2;
            // Bottom point
            arrowPoints[1] = Point.Empty;
            arrowPoints[1].X = rc.Left + 4;
            arrowPoints[1].Y = rc.Bottom - 4;
            // Middle
            arrowPoints[2] = Point.Empty;
            arrowPoints[2].X = rc.Left + 9;
            // A base at Left + 4 and a tip at Left + 9 point the triangle right; for 16x16 at the
            // origin the base is (4,2)-(4,12) and the tip is (9,7).
            arrowPoints[2].Y = (arrowPoints[0].Y + arrowPoints[1].Y) / 2;

            g.FillPolygon(new SolidBrush(arrowColor), arrowPoints);
        }
        #endregion
        #region internal static void DrawRightArrowWithBar(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        internal static void DrawRightArrowWithBar(Graphics g, Rectangle rc, Color arrowColor, UiStyle style)
        {
            // Same triangle as DrawRightArrow, followed by a 2-pixel bar at Right - 4.
            Point[] arrowPoints = new Point[3];
            // Top point
            arrowPoints[0] = Point.Empty;
            arrowPoints[0].X = rc.Left + 4;
            arrowPoints[0].Y = rc.Top + 2;
            // Bottom point
            arrowPoints[1] = Point.Empty;
            arrowPoints[1].X = rc.Left + 4;
            arrowPoints[1].Y = rc.Bottom - 4;
            // Middle
            arrowPoints[2] = Point.Empty;
            arrowPoints[2].X = rc.Left + 9;
            arrowPoints[2].Y = (arrowPoints[0].Y + arrowPoints[1].Y) / 2;

            g.FillPolygon(new SolidBrush(arrowColor), arrowPoints);

            g.DrawLine(new Pen(arrowColor, 2), rc.Right - 4, rc.Top + 3, rc.Right - 4, rc.Bottom - 4);
        }
        #endregion
    }

    /// <summary>
    /// Static color utilities: border lines, channel blending and scaling, and conversion between
    /// RGB and an integer HSL scale where hue, saturation and luminance all run 0..HslMax.
    /// </summary>
    internal class ColorHelper
    {
        #region internal static void DrawBorders(...)
        internal static void DrawBorders(Graphics graphics, Rectangle rectangle,
            Color leftEdgeColor, int leftEdgeWidth, ButtonBorderStyle leftEdgeBorder,
            Color topEdgeColor, int topEdgeWidth, ButtonBorderStyle topEdgeBorder,
            Color rightEdgeColor, int rightEdgeWidth, ButtonBorderStyle rightEdgeBorder,
            Color bottomEdgeColor, int bottomEdgeWidth, ButtonBorderStyle bottomEdgeBorder)
        {
            // Rectangle.Right and Bottom are one past the last pixel, hence the -1. An edge with
            // width 0 or less is skipped. Bottom and right are drawn before left and top, so the
            // latter cover the shared corners.
            if (bottomEdgeWidth > 0)
            {
                graphics.DrawLine(new Pen(bottomEdgeColor, bottomEdgeWidth), rectangle.Left, rectangle.Bottom - 1, rectangle.Right - 1, rectangle.Bottom - 1);
            }
            if (rightEdgeWidth > 0)
            {
                graphics.DrawLine(new Pen(rightEdgeColor, rightEdgeWidth), rectangle.Right - 1, rectangle.Top, rectangle.Right - 1, rectangle.Bottom - 1);
            }
            if (leftEdgeWidth > 0)
            {
                graphics.DrawLine(new Pen(leftEdgeColor, leftEdgeWidth), rectangle.Left, rectangle.Top, rectangle.Left, rectangle.Bottom - 1);
            }
            if (topEdgeWidth > 0)
            {
                graphics.DrawLine(new Pen(topEdgeColor, topEdgeWidth), rectangle.Left, rectangle.Top, rectangle.Right - 1, rectangle.Top);
            }
        }
        #endregion

        #region internal static Color BlendColors(Color clrFront, Color clrBack, int iAlpha)
        internal static Color BlendColors(Color clrFront, Color clrBack, int iAlpha)
        {
            // Both inputs are forced opaque, so their own alpha is ignored and the result is
            // always opaque.
            Color front = Color.FromArgb(255, clrFront);
            Color back = Color.FromArgb(255, clrBack);

            float frontRed = front.R;
            float frontGreen = front.G;
            float frontBlue = front.B;
            float backRed = back.R;
            float backGreen = back.G;
            float backBlue = back.B;

            // Weighted average per channel: iAlpha 255 returns clrFront's RGB and 0 returns
            // clrBack's, and the byte cast truncates. iAlpha is not clamped, so callers keep it
            // within 0..255.
            float red = frontRed * iAlpha / 255f + backRed * ((255 - iAlpha) / 255f);
            byte newRed = (byte)red;
            float green = frontGreen * iAlpha / 255f + backGreen * ((255 - iAlpha) / 255f);
            byte newGreen = (byte)green;
            float blue = frontBlue * iAlpha / 255f + backBlue * ((255 - iAlpha) / 255f);
            byte newBlue = (byte)blue;

            return Color.FromArgb(255, newRed, newGreen, newBlue);
        }
        #endregion

        #region internal static Color ApplyAlpha(Color clrFront, int iAlpha)
        internal static Color ApplyAlpha(Color clrFront, int iAlpha)
        {
            // Only the upper end is clamped; a negative iAlpha yields negative channels, which
            // Color.FromArgb rejects with an ArgumentException.
            if (iAlpha > 255)
            {
                iAlpha = 255;
            }

            int red = clrFront.R;
            int green = clrFront.G;
            int blue = clrFront.B;

            // Integer scaling truncates: (200,100,50) at iAlpha 128 gives (100,50,25). The source
            // alpha is dropped and the result is opaque.
            red = red * iAlpha / 255;
            green = green * iAlpha / 255;
            blue = blue * iAlpha / 255;

            Color result = Color.FromArgb(red, green, blue);
            return result;
        }
        #endregion

        #region internal static void ColorToHsl(ref int hue, ref int luminance, ref int saturation, Color color)
        /// <summary>
        /// Fills hue, luminance and saturation on the 0..HslMax scale; passing them to HslToColor
        /// in that order converts back.
        /// </summary>
        internal static void ColorToHsl(ref int hue, ref int luminance, ref int saturation, Color color)
        {
            int red = color.R;
            int green = color.G;
            int blue = color.B;

            int min = Math.Min(Math.Min(red, blue), green);
            int max = Math.Max(Math.Max(red, blue), green);

            // Adding RgbMax, half of the 2 * RgbMax divisor, rounds to nearest; pure red (255,0,0)
            // gives (255*240 + 255) / 510 = 120.
            luminance = ((max + min) * HslMax + RgbMax) / (2 * RgbMax);

            // Grays have no hue: saturation is 0 and hue is reported as UndefinedHue.
            if (max == min)
            {
                saturation = 0;
                hue = UndefinedHue;
                return;
            }

            // Saturation divides by max + min on the dark half and by 2 * RgbMax - max - min on
            // the light half, adding half the divisor to round. Pure red gives (255*240 + 127) /
            // 255 = 240.
            if (luminance <= HslMax / 2)
            {
                saturation = ((max - min) * HslMax + (max + min) / 2) / (max + min);
            }
            else
            {
                saturation = ((max - min) * HslMax + (2 * RgbMax - max - min) / 2) / (2 * RgbMax - max - min);
            }

            // Each delta is how far a channel sits below max, scaled to a sixth of the hue circle
            // (40 steps) and rounded; for pure red they are 0, 40 and 40.
            int redDelta = ((max - red) * (HslMax / 6) + (max - min) / 2) / (max - min);
            int greenDelta = ((max - green) * (HslMax / 6) + (max - min) / 2) / (max - min);
            int blueDelta = ((max - blue) * (HslMax / 6) + (max - min) / 2) / (max - min);

            // The max channel picks the sector: red starts at 0, green at HslMax / 3 (80) and blue
            // at 2 * HslMax / 3 (160). Pure red gives hue 40 - 40 = 0.
            if (red == max)
            {
                hue = blueDelta - greenDelta;
            }
            else if (green == max)
            {
                hue = HslMax / 3 + redDelta - blueDelta;
            }
            else
            {
                hue = 2 * HslMax / 3 + greenDelta - redDelta;
            }

            // A red-max color with more blue than green gives a negative hue, wrapped once into
            // range. For (255,0,128) the deltas are green 40 and blue 20, so the hue is -20 and
            // becomes 220.
            if (hue < 0)
            {
                hue = hue + HslMax;
            }
            if (hue > HslMax)
            {
                hue = hue - HslMax;
            }
        }
        #endregion

        #region internal static Color HslToColor(int hue, int lum, int sat)
        internal static Color HslToColor(int hue, int lum, int sat)
        {
            int red = 0;
            int green = 0;
            int blue = 0;
            int channelLow = 0;
            int channelHigh = 0;

            // Zero saturation is gray: all three channels are lum scaled to 0..255, so lum 120
            // gives 120 * 255 / 240 = 127.
            if (sat == 0)
            {
                red = lum * RgbMax / HslMax;
                green = lum * RgbMax / HslMax;
                blue = lum * RgbMax / HslMax;
            }
            else
            {
                if (lum <= HslMax / 2)
                {
                    // channelHigh is the upper bound of the channel range and channelLow is the lower
                    // bound, mirrored around lum. Both are on the 0..240 scale.
                    channelHigh = (lum * (HslMax + sat) + HslMax / 2) / HslMax;
                }
                else
                {
                    // Above the midpoint channelHigh is lum + sat - lum * sat / HslMax, rounded.
                    // For lum 180 and sat 240 that is 420 - 180 = 240, and channelLow is 360 - 240
                    // = 120.
                    channelHigh = lum + sat - (lum * sat + HslMax / 2) / HslMax;
                }
                channelLow = 2 * lum - channelHigh;

                // Red and blue sample the ramp one third of the circle ahead of and behind green.
                // For hue 0, lum 120 and sat 240 (channelLow 0, channelHigh 240), red is (240*255
                // + 120) / 240 = 255 and green and blue are 0, which recovers pure red.
                red = (HueToRgb(channelLow, channelHigh, hue + HslMax / 3) * RgbMax + HslMax / 2) / HslMax;
                green = (HueToRgb(channelLow, channelHigh, hue) * RgbMax + HslMax / 2) / HslMax;
                blue = (HueToRgb(channelLow, channelHigh, hue - HslMax / 3) * RgbMax + HslMax / 2) / HslMax;
            }

            return Color.FromArgb(red, green, blue);
        }
        #endregion

        #region private static int HueToRgb(int low, int high, int hue)
        /// <summary>
        /// Piecewise-linear ramp across the hue circle: it rises over the first sixth, holds at high
        /// up to the half, falls until two thirds, then stays at low. The hue is wrapped only once,
        /// so the input must lie within -240..480.
        /// </summary>
        private static int HueToRgb(int low, int high, int hue)
        {
            if (hue < 0)
            {
                hue += HslMax;
            }
            if (hue > HslMax)
            {
                hue -= HslMax;
            }

            // HslMax / 12 is half the HslMax / 6 divisor, so the rising and falling ramps round to
            // nearest.
            if (hue < HslMax / 6)
            {
                return low + ((high - low) * hue + HslMax / 12) / (HslMax / 6);
            }
            if (hue < HslMax / 2)
            {
                return high;
            }
            if (hue < HslMax * 2 / 3)
            {
                return low + ((high - low) * (HslMax * 2 / 3 - hue) + HslMax / 12) / (HslMax / 6);
            }
            return low;
        }
        #endregion

        /// <summary>
        /// Both conversion directions read these same values, so hue, luminance and saturation
        /// ranges stay consistent only while the two directions use them unchanged.
        /// </summary>
        private static int HslMax = 240;
        private static int UndefinedHue = 160;
        private static int RgbMax = 255;
    }

    internal class SlopeCalculator
    {
        #region internal static int CalculateTangentOffset(int degrees, int height)
        /// <summary>
        /// Horizontal run for the given angle over height, tan(degrees) * height, rounded by
        /// Convert.ToInt32 to nearest with ties to even. 30 degrees over 20 gives 11.547, so 12,
        /// and 0 degrees gives 0; near 90 degrees with a nonzero height the product exceeds Int32
        /// and Convert throws OverflowException.
        /// </summary>
        internal static int CalculateTangentOffset(int degrees, int height)
        {
            double tangent = Math.Tan(degrees * (Math.PI / 180.0));
            return Convert.ToInt32(tangent * height);
        }
        #endregion
    }

	#region ThemeNativeMethods
	/// <summary>
	/// Raw P/Invoke signatures for GDI, UxTheme, kernel32 and user32 with no wrapper logic, so
	/// handle lifetimes and error checks fall to callers.
	/// </summary>
	internal class ThemeNativeMethods
	{
        #region internal static IntPtr GetCurrentObject(IntPtr hdc, ushort objectType)

        /// <summary>
        /// Returns the handle of the object of the given type currently selected into the device
        /// context.
        /// </summary>
        [DllImport("gdi32.dll")]
        internal static extern IntPtr GetCurrentObject(IntPtr hdc, ushort objectType);

        #endregion

        #region internal static IntPtr CreateCompatibleDC(IntPtr hdc)
        [DllImport("gdi32.dll")]
        internal static extern IntPtr CreateCompatibleDC(IntPtr hdc);
        #endregion
        #region internal static IntPtr SelectObject(IntPtr hdc, IntPtr hObject)
        /// <summary>
        /// Returns the previously selected object, which a caller selects back before deleting the
        /// device context or the new object.
        /// </summary>
        [DllImport("gdi32.dll")]
        internal static extern IntPtr SelectObject(IntPtr hdc, IntPtr hObject);
        #endregion

        #region public static extern int OpenThemeData(IntPtr handle, [MarshalAs(UnmanagedType.LPTStr)] string classList)

        /// <summary>
        /// Returns a theme handle, or IntPtr.Zero when no theme data matches the class list.
        /// </summary>
        [DllImport("uxtheme.dll")]
        public static extern IntPtr OpenThemeData(IntPtr handle, [MarshalAs(UnmanagedType.LPTStr)] string classList);

        #endregion
        #region public static extern int GetCurrentThemeName(StringBuilder themeFileName, int charactersAlowed, StringBuilder colorThemeName, int colorCharactersAllowed, StringBuilder sizeName, int sizeAllowed)
        /// <summary>
        /// Each StringBuilder is filled up to the character count that follows it, so its capacity
        /// must cover that count; the int result is an HRESULT, zero on success.
        /// </summary>
        [DllImport("uxtheme.dll", CharSet=CharSet.Auto)]
        public static extern int GetCurrentThemeName(StringBuilder themeFileName, int charactersAlowed, StringBuilder colorThemeName, int colorCharactersAllowed, StringBuilder sizeName, int sizeAllowed);
        #endregion

		#region LoadLibrary
		/// <summary>
		/// A module handle from LoadLibrary stays loaded until it is released with FreeLibrary.
		/// </summary>
		[DllImport("kernel32.dll", CharSet=CharSet.Auto)]
		public static extern IntPtr LoadLibrary(String lpFileName);
		#endregion
		#region FreeLibrary
		[DllImport("kernel32.dll")]
		public static extern bool FreeLibrary(IntPtr hModule);
		#endregion

		#region AnimateWindow
		/// <summary>
		/// SetLastError lets a caller read the failure code through Marshal.GetLastWin32Error after
		/// a zero return.
		/// </summary>
		[DllImport("User32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern int AnimateWindow(IntPtr hWnd, int dwTime, uint dwFlags);
		#endregion

		#region LoadImage
		/// <summary>
		/// imageName is an int, so an image is picked by numeric resource id and not by a name
		/// string.
		/// </summary>
		[DllImport("user32.dll", CharSet=CharSet.Auto)]
			public static extern IntPtr LoadImage(IntPtr hInst, int imageName, int type, int width, int height, int load);
		#endregion

		#region GdiConstants
		/// <summary>
		/// Single-bit values, so they combine with bitwise OR, for example into the dwFlags of
		/// AnimateWindow.
		/// </summary>
		internal class GdiConstants
		{
			internal const int HorizontalPositive = 0x00000001;
			internal const int HorizontalNegative = 0x00000002;
			internal const int VerticalPositive = 0x00000004;
			internal const int VerticalNegative = 0x00000008;
			internal const int Center = 0x00000010;
			internal const int Hide = 0x00010000;
			internal const int Activate = 0x00020000;
			internal const int Slide = 0x00040000;
			internal const int Blend = 0x00080000;
		}
		#endregion
	}
	#endregion
}
