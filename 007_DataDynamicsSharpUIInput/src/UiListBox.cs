using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	#region UiListBox
	/// <summary>
	/// A list of items drawn with the UiListBoxStyles: a plain list, a list of check boxes or a
	/// list of radio buttons, in one or more columns, scrolled by a vertical UiScrollBar.
	/// </summary>
	[Description("The UiListBox displays a list of items with UiStyles support; the items can be shown as check boxes or radio buttons.")]
	[ToolboxBitmap(typeof(UiListBox), "ToolboxIcons.ListBox.ico")]
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[ToolboxItem(true)]
	[DefaultEvent("SelectedIndexChanged")]
	public class UiListBox : UiControlBase
	{
		#region Fields

		private UiListItemCollection items;
		private UiListBoxStyles styles;
		private UiScrollBar scrollBar;
		private int selectedIndex = -1;
		private int topIndex = 0;
		private int hotIndex = -1;
		private int itemHeight = -1;
		private int columnsCount = 1;
		private bool integralHeight = true;
		private bool checkOnClick = false;
		private ScrollBars scrollBars = ScrollBars.Vertical;
		private OwnerDrawMode drawMode = OwnerDrawMode.Normal;
		private ListBoxView listBoxView = ListBoxView.ListBox;
		private FocusRectangle focusRectangle = FocusRectangle.Dotted;
		private ImageList imageList;
		private SortOrder sortOrder = SortOrder.None;

		#endregion

		#region Constructors

		[Description("Initializes a new instance of the UiListBox class.")]
		public UiListBox() : this(new UiListItemCollection())
		{
		}

		internal UiListBox(UiListItemCollection listItems) : base()
		{
			ValidateLicense(typeof(UiListBox));
			SetStyle(ControlStyles.Selectable, true);
			SetStyle(ControlStyles.StandardDoubleClick, true);

			items = listItems;
			items.CollectionChanged += new UiListItemCollectionChangedEventHandler(OnItemsChanged);

			scrollBar = new UiScrollBar();
			scrollBar.Orientation = Orientation.Vertical;
			scrollBar.TabStop = false;
			scrollBar.Visible = false;
			scrollBar.Scroll += new ScrollEventHandler(OnScrollBarScroll);
			Controls.Add(scrollBar);

			Styles = new UiListBoxStyles();
			Size = new Size(120, 96);
		}

		#endregion

		#region Properties

		/// <summary>
		/// The items of the list.
		/// </summary>
		[Category("Data")]
		[Description("The items in the UiListBox.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UiListItemCollection Items
		{
			get { return items; }
		}

		/// <summary>
		/// The styles the list, its items, check boxes and scroll bar are drawn with.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the list box.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiListBoxStyles Styles
		{
			get { return styles; }
			set
			{
				if (value == null || value == styles)
					return;
				styles = value;
				styles.StylesCreated += new UiControlStyleEventHandler(OnStylesChanged);
				styles.StyleChanged += new UiControlStyleEventHandler(OnStylesChanged);
				// The list's styles own those of its scroll bar.
				styles.ScrollBarStyle.Lent = true;
				scrollBar.Styles = styles.ScrollBarStyle;
				ApplyStyleManager();
				UpdateScrollBar();
				Invalidate();
			}
		}

		protected override UiControlStylesBase ControlUIStyles
		{
			get { return styles; }
		}

		/// <summary>
		/// The index of the selected item; -1 when none is selected.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets the zero-based index of the currently selected item.")]
		public int SelectedIndex
		{
			get { return selectedIndex; }
			set
			{
				if (value < -1 || value >= items.Count)
					throw new ArgumentOutOfRangeException("SelectedIndex");
				if (value == selectedIndex)
					return;
				selectedIndex = value;
				EnsureVisible(selectedIndex);
				Invalidate();
				OnSelectedIndexChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// The selected item; null when none is selected. Setting an item that is not in the list
		/// clears the selection.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets the currently selected item.")]
		public UiListItem SelectedItem
		{
			get { return selectedIndex == -1 ? null : items[selectedIndex]; }
			set { SelectedIndex = (value == null) ? -1 : items.IndexOf(value); }
		}

		/// <summary>
		/// The data of the selected item; null when none is selected.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object SelectedValue
		{
			get { return SelectedItem == null ? null : SelectedItem.ItemData; }
		}

		/// <summary>
		/// The items shown as selected: the checked items of a check-box list, else the selected
		/// item.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public IList SelectedItems
		{
			get
			{
				ArrayList selected = new ArrayList();
				if (listBoxView == ListBoxView.CheckBoxList)
				{
					foreach (UiListItem item in CheckedItems)
						selected.Add(item);
				}
				else if (SelectedItem != null)
				{
					selected.Add(SelectedItem);
				}
				return selected;
			}
		}

		/// <summary>
		/// The checked items, in list order.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UiSelectedListItemCollection CheckedItems
		{
			get { return new UiSelectedListItemCollection(items); }
		}

		/// <summary>
		/// The integer values (item data) of the list: in a check-box list the flags of the
		/// checked items combined, else the value of the selected item. Setting it checks the
		/// items whose flags are set, or selects the item of that value, without raising
		/// ItemCheck.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets the value of the checked or selected items.")]
		public int Value
		{
			get
			{
				if (listBoxView != ListBoxView.CheckBoxList)
					return (SelectedItem != null && SelectedItem.ItemData is int) ? (int)SelectedItem.ItemData : 0;
				int value = 0;
				for (int i = 0; i < items.Count; i++)
				{
					if (items.IsItemChecked(i) && items[i].ItemData is int)
						value |= (int)items[i].ItemData;
				}
				return value;
			}
			set
			{
				if (listBoxView != ListBoxView.CheckBoxList)
				{
					for (int i = 0; i < items.Count; i++)
					{
						if (items[i].ItemData is int && (int)items[i].ItemData == value)
						{
							SelectedIndex = i;
							return;
						}
					}
					SelectedIndex = -1;
					return;
				}
				for (int i = 0; i < items.Count; i++)
				{
					int flag = (items[i].ItemData is int) ? (int)items[i].ItemData : 0;
					items.SetItemChecked(i, flag != 0 && (value & flag) == flag);
				}
				Invalidate();
			}
		}

		/// <summary>
		/// The index of the first visible item.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets the index of the first visible item in the UiListBox.")]
		public int TopIndex
		{
			get { return topIndex; }
			set
			{
				int top = Math.Max(0, Math.Min(value, MaxTopIndex));
				// The first visible item always begins a row.
				top -= top % columnsCount;
				if (top == topIndex)
					return;
				topIndex = top;
				if (scrollBar.Visible)
					scrollBar.Value = topIndex / columnsCount;
				Invalidate();
			}
		}

		/// <summary>
		/// The height of an item; by default the font's height and 4 pixels, or the height of
		/// the items' pictures when these are taller.
		/// </summary>
		[Category("Behavior")]
		[Description("Gets or sets the height of an item in the UiListBox.")]
		public int ItemHeight
		{
			get
			{
				if (itemHeight > 0)
					return itemHeight;
				return Math.Max(Font.Height + 4, items.PictureSize.Height + 2);
			}
			set
			{
				if (value < 1 || value > 255)
					throw new ArgumentOutOfRangeException("ItemHeight");
				itemHeight = value;
				UpdateScrollBar();
				Invalidate();
			}
		}

		/// <summary>
		/// Whether the height is kept to whole items.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Indicates whether the list box should resize to avoid showing partial items.")]
		public bool IntegralHeight
		{
			get { return integralHeight; }
			set
			{
				integralHeight = value;
				if (integralHeight)
					Height = Height;
			}
		}

		/// <summary>
		/// Whether a click on an item of a check-box list checks or unchecks it; otherwise only
		/// a click on the check box does.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(false)]
		[Description("Indicates if the check box should be toggled with the first click on an item.")]
		public bool CheckOnClick
		{
			get { return checkOnClick; }
			set { checkOnClick = value; }
		}

		/// <summary>
		/// Vertical (or Both) shows the scroll bar when the items do not fit.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(ScrollBars.Vertical)]
		[Description("Indicates which scroll bars are shown when the items do not fit.")]
		public ScrollBars ScrollBars
		{
			get { return scrollBars; }
			set
			{
				scrollBars = value;
				UpdateScrollBar();
			}
		}

		[Category("Behavior")]
		[DefaultValue(OwnerDrawMode.Normal)]
		[Description("Indicates whether the items are drawn by the control or by the DrawItem event.")]
		public OwnerDrawMode DrawMode
		{
			get { return drawMode; }
			set
			{
				drawMode = value;
				Invalidate();
			}
		}

		[Category("Appearance")]
		[DefaultValue(ListBoxView.ListBox)]
		[Description("Specifies how list items are displayed in the UiListBox.")]
		public ListBoxView ListBoxView
		{
			get { return listBoxView; }
			set
			{
				listBoxView = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The number of columns the items flow into, row by row.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(1)]
		[Description("Gets or sets the number of columns of the UiListBox.")]
		public int ColumnsCount
		{
			get { return columnsCount; }
			set
			{
				if (value < 1)
					throw new ArgumentOutOfRangeException("ColumnsCount");
				columnsCount = value;
				UpdateScrollBar();
				Invalidate();
			}
		}

		[Category("Appearance")]
		[DefaultValue(FocusRectangle.Dotted)]
		[Description("Specifies whether the current item has the focus rectangle.")]
		public FocusRectangle FocusRectangle
		{
			get { return focusRectangle; }
			set
			{
				focusRectangle = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The image list the items take their pictures from by their ImageIndex.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(null)]
		[Description("The image list to get images to display in the UiListBox.")]
		public ImageList ImageList
		{
			get { return imageList; }
			set
			{
				imageList = value;
				foreach (UiListItem item in items)
					item.ImageList = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Sorting the items by their text; None keeps them in the order added.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(SortOrder.None)]
		[Description("Controls whether and how items are sorted.")]
		public SortOrder SortOrder
		{
			get { return sortOrder; }
			set
			{
				sortOrder = value;
				if (sortOrder != SortOrder.None)
				{
					UiListItem selected = SelectedItem;
					items.Sort(sortOrder);
					selectedIndex = (selected == null) ? -1 : items.IndexOf(selected);
				}
				Invalidate();
			}
		}

		#endregion

		#region Events

		/// <summary>
		/// Occurs when the SelectedIndex property changes.
		/// </summary>
		[Category("Behavior")]
		[Description("Occurs when the SelectedIndex property changes.")]
		public event EventHandler SelectedIndexChanged;

		protected virtual void OnSelectedIndexChanged(EventArgs e)
		{
			// A radio list checks the row that becomes selected.
			if (listBoxView == ListBoxView.RadioButtonList && selectedIndex != -1)
				SetChecked(selectedIndex, true);
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(this, e);
		}

		/// <summary>
		/// Occurs before an item is checked or unchecked; the handler can change the new value.
		/// </summary>
		[Category("Behavior")]
		[Description("Occurs when the checked state of an item changes.")]
		public event UiItemCheckEventHandler ItemCheck;

		protected virtual void OnItemCheck(UiItemCheckEventArgs e)
		{
			if (ItemCheck != null)
				ItemCheck(this, e);
		}

		/// <summary>
		/// Occurs for each item to draw when DrawMode is OwnerDraw.
		/// </summary>
		[Category("Behavior")]
		[Description("Occurs when an item needs to be drawn and DrawMode is OwnerDraw.")]
		public event UiDrawItemEventHandler DrawItem;

		protected virtual void OnDrawItem(UiDrawItemEventArgs e)
		{
			if (DrawItem != null)
				DrawItem(this, e);
		}

		/// <summary>
		/// Called when the user has finished moving the scroll bar.
		/// </summary>
		protected virtual void OnEndScroll(EventArgs e)
		{
		}

		#endregion

		#region Checking

		public bool GetChecked(int index)
		{
			return items.IsItemChecked(index);
		}

		/// <summary>
		/// Checks or unchecks an item after ItemCheck, whose handler may change the value. In a
		/// radio list checking an item unchecks the others.
		/// </summary>
		public void SetChecked(int index, bool value)
		{
			UiItemCheckEventArgs e = new UiItemCheckEventArgs(index, value);
			OnItemCheck(e);
			if (listBoxView == ListBoxView.RadioButtonList && e.NewValue)
			{
				for (int i = 0; i < items.Count; i++)
				{
					if (i != index)
						items.SetItemChecked(i, false);
				}
			}
			items.SetItemChecked(index, e.NewValue);
			Invalidate();
		}

		#endregion

		#region Layout

		/// <summary>
		/// The border widths of the list for a background style; without a style, one pixel.
		/// </summary>
		protected virtual int StandardLeftBorderWidth(UiStyleInfo styleInfo)
		{
			return styleInfo == null ? 1 : styleInfo.BorderOffsetLeft;
		}

		protected virtual int StandardTopBorderWidth(UiStyleInfo styleInfo)
		{
			return styleInfo == null ? 1 : styleInfo.BorderOffsetTop;
		}

		protected virtual int StandardRightBorderWidth(UiStyleInfo styleInfo)
		{
			return styleInfo == null ? 1 : styleInfo.BorderOffsetRight;
		}

		protected virtual int StandardBottomBorderWidth(UiStyleInfo styleInfo)
		{
			return styleInfo == null ? 1 : styleInfo.BorderOffsetBottom;
		}

		/// <summary>
		/// The client area inside the background style's borders, without the scroll bar.
		/// </summary>
		private Rectangle GetListArea(bool withScrollBar)
		{
			UiStyle style = ButtonPainter.GetControlStyle(styles.BackgroundStyle, DrawState.Normal, this, false);
			UiStyleInfo info = (style == null) ? null : new UiStyleInfo(style);
			int left = StandardLeftBorderWidth(info);
			int top = StandardTopBorderWidth(info);
			int right = StandardRightBorderWidth(info);
			int bottom = StandardBottomBorderWidth(info);
			ButtonPainter.DisposeStyle(style);

			Rectangle rc = ClientRectangle;
			rc = Rectangle.FromLTRB(rc.Left + left, rc.Top + top, rc.Right - right, rc.Bottom - bottom);
			if (withScrollBar)
				rc.Width -= scrollBar.Width;
			return rc;
		}

		private Rectangle ListArea
		{
			get { return GetListArea(scrollBar.Visible); }
		}

		private int RowCount
		{
			get { return (items.Count + columnsCount - 1) / columnsCount; }
		}

		private int VisibleRows
		{
			get { return Math.Max(1, GetListArea(false).Height / ItemHeight); }
		}

		private int MaxTopIndex
		{
			get { return Math.Max(0, RowCount - VisibleRows) * columnsCount; }
		}

		/// <summary>
		/// The bounds of an item within the given area, taking the scrolled rows into account;
		/// the items flow row by row across the columns.
		/// </summary>
		public Rectangle GetItemBounds(int index, Rectangle area)
		{
			if (index < 0)
				return Rectangle.Empty;
			int columnWidth = area.Width / columnsCount;
			int row = index / columnsCount - topIndex / columnsCount;
			int column = index % columnsCount;
			return new Rectangle(area.Left + column * columnWidth, area.Top + row * ItemHeight, columnWidth, ItemHeight);
		}

		/// <summary>
		/// The index of the item at a point of the client area; -1 where there is none.
		/// </summary>
		public int IndexFromPoint(int x, int y)
		{
			Rectangle area = ListArea;
			if (!area.Contains(x, y))
				return -1;
			int row = (y - area.Top) / ItemHeight + topIndex / columnsCount;
			int column = Math.Min((x - area.Left) / Math.Max(1, area.Width / columnsCount), columnsCount - 1);
			int index = row * columnsCount + column;
			return (index < items.Count) ? index : -1;
		}

		public int IndexFromPoint(Point point)
		{
			return IndexFromPoint(point.X, point.Y);
		}

		private void EnsureVisible(int index)
		{
			if (index < 0)
				return;
			int row = index / columnsCount;
			int topRow = topIndex / columnsCount;
			if (row < topRow)
				TopIndex = row * columnsCount;
			else if (row >= topRow + VisibleRows)
				TopIndex = (row - VisibleRows + 1) * columnsCount;
		}

		/// <summary>
		/// Shows the scroll bar, on the right of the list inside its borders, when the rows do not
		/// all fit and ScrollBars allows a vertical one.
		/// </summary>
		private void UpdateScrollBar()
		{
			if (scrollBar == null || styles == null)
				return;
			bool needed = (scrollBars == ScrollBars.Vertical || scrollBars == ScrollBars.Both) && RowCount > VisibleRows;
			if (needed)
			{
				Rectangle area = GetListArea(false);
				scrollBar.Bounds = new Rectangle(area.Right - scrollBar.Width, area.Top, scrollBar.Width, area.Height);
				scrollBar.Minimum = 0;
				scrollBar.LargeChange = VisibleRows;
				scrollBar.Maximum = RowCount;
				scrollBar.SmallChange = 1;
			}
			scrollBar.Visible = needed;
			if (topIndex > MaxTopIndex)
				TopIndex = MaxTopIndex;
			else if (needed)
				scrollBar.Value = topIndex / columnsCount;
		}

		/// <summary>
		/// With IntegralHeight the height is cut to whole items inside the borders.
		/// </summary>
		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			if (integralHeight && styles != null && (specified & BoundsSpecified.Height) != 0)
			{
				int borders = Height - GetListArea(false).Height;
				int rows = Math.Max(1, (height - borders) / ItemHeight);
				height = rows * ItemHeight + borders;
			}
			base.SetBoundsCore(x, y, width, height, specified);
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			UpdateScrollBar();
			base.OnLayout(levent);
		}

		#endregion

		#region Painting

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			DrawState state = Enabled ? (ContainsFocus ? DrawState.Focused : DrawState.Normal) : DrawState.Disabled;
			UiStyle backStyle = ButtonPainter.GetControlStyle(styles.BackgroundStyle, state, this, false);
			Drawing drawing = new Drawing(GDICache);
			drawing.DrawBackground(g, backStyle, ClientRectangle);
			drawing.DrawBorders(g, backStyle, ClientRectangle);
			ButtonPainter.DisposeStyle(backStyle);

			Rectangle area = ListArea;
			Region oldClip = g.Clip;
			g.SetClip(area);
			for (int i = topIndex; i < items.Count; i++)
			{
				Rectangle bounds = GetItemBounds(i, area);
				if (bounds.Top >= area.Bottom)
					break;
				DrawListItem(g, i, bounds);
			}
			g.Clip = oldClip;
			base.OnPaint(e);
		}

		/// <summary>
		/// Draws an item in the item style of its state: disabled, selected (the focused style),
		/// under the mouse (the hot style) or normal. Owner drawing hands it to DrawItem.
		/// </summary>
		private void DrawListItem(Graphics g, int index, Rectangle bounds)
		{
			DrawItemState itemState = DrawItemState.None;
			DrawState drawState = DrawState.Normal;
			if (!Enabled)
			{
				itemState = DrawItemState.Disabled;
				drawState = DrawState.Disabled;
			}
			else if (index == selectedIndex)
			{
				itemState = DrawItemState.Selected | (ContainsFocus ? DrawItemState.Focus : DrawItemState.None);
				drawState = DrawState.Focused;
			}
			else if (index == hotIndex)
			{
				itemState = DrawItemState.HotLight;
				drawState = DrawState.Hot;
			}

			UiStyle style = ButtonPainter.GetControlStyle(styles.ItemStyle, drawState, this, false);
			UiDrawItemEventArgs e = new UiDrawItemEventArgs(g, style, bounds, index, itemState);
			if (drawMode == OwnerDrawMode.OwnerDraw)
				OnDrawItem(e);
			else
				DrawItemContent(e, drawState);
			ButtonPainter.DisposeStyle(style);
		}

		private void DrawItemContent(UiDrawItemEventArgs e, DrawState drawState)
		{
			Graphics g = e.Graphics;
			UiListItem item = items[e.Index];
			Rectangle rc = e.Bounds;
			e.DrawBackground();

			if (listBoxView != ListBoxView.ListBox)
			{
				int size = Math.Min(13, rc.Height - 2);
				Rectangle box = new Rectangle(rc.Left + 2, rc.Top + (rc.Height - size) / 2, size, size);
				ButtonState buttonState = ButtonState.Flat | (GetChecked(e.Index) ? ButtonState.Checked : ButtonState.Normal);
				if (!Enabled)
					buttonState |= ButtonState.Inactive;
				UiStyle checkStyle = ButtonPainter.GetControlStyle(styles.CheckBoxStyle, drawState, this, false);
				if (checkStyle != null && !checkStyle.BackColor.IsEmpty)
				{
					SolidBrush brush = GDICache.GetSolidBrush(checkStyle.BackColor);
					g.FillRectangle(brush, box);
					GDICache.ReleaseSolidBrush(brush);
				}
				ButtonPainter.DisposeStyle(checkStyle);
				if (listBoxView == ListBoxView.CheckBoxList)
					ControlPaint.DrawCheckBox(g, box, buttonState);
				else
					ControlPaint.DrawRadioButton(g, box, buttonState);
				rc = Rectangle.FromLTRB(box.Right + 3, rc.Top, rc.Right, rc.Bottom);
			}

			Image image = item.Image;
			if (image != null)
			{
				g.DrawImage(image, rc.Left + 1, rc.Top + (rc.Height - image.Height) / 2, image.Width, image.Height);
				rc = Rectangle.FromLTRB(rc.Left + image.Width + 3, rc.Top, rc.Right, rc.Bottom);
			}

			UiStyle style = e.Style;
			Color foreColor = (style == null || style.ForeColor.IsEmpty) ? ForeColor : style.ForeColor;
			SolidBrush textBrush = GDICache.GetSolidBrush(foreColor);
			StringFormat format = ButtonPainter.CreateStringFormat(style, this);
			format.FormatFlags |= StringFormatFlags.NoWrap;
			g.DrawString(item.Text, ButtonPainter.GetEffectiveFont(style, this), textBrush, rc, format);
			format.Dispose();
			GDICache.ReleaseSolidBrush(textBrush);

			if (focusRectangle == FocusRectangle.Dotted && (e.State & DrawItemState.Focus) != 0)
				ControlPaint.DrawFocusRectangle(g, e.Bounds);
		}

		#endregion

		#region Input

		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData & Keys.KeyCode)
			{
				case Keys.Up:
				case Keys.Down:
				case Keys.Left:
				case Keys.Right:
				case Keys.PageUp:
				case Keys.PageDown:
				case Keys.Home:
				case Keys.End:
					return true;
			}
			return base.IsInputKey(keyData);
		}

		/// <summary>
		/// The arrows, pages, Home and End move the selection; Space checks or unchecks the
		/// selected item of a check-box list.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (e.Handled || items.Count == 0)
				return;
			int index = selectedIndex;
			switch (e.KeyCode)
			{
				case Keys.Up: index -= columnsCount; break;
				case Keys.Down: index += columnsCount; break;
				case Keys.Left: index -= 1; break;
				case Keys.Right: index += 1; break;
				case Keys.PageUp: index -= VisibleRows * columnsCount; break;
				case Keys.PageDown: index += VisibleRows * columnsCount; break;
				case Keys.Home: index = 0; break;
				case Keys.End: index = items.Count - 1; break;
				case Keys.Space:
					if (listBoxView == ListBoxView.CheckBoxList && selectedIndex != -1)
						SetChecked(selectedIndex, !GetChecked(selectedIndex));
					e.Handled = true;
					return;
				default:
					return;
			}
			SelectedIndex = Math.Max(0, Math.Min(index, items.Count - 1));
			e.Handled = true;
		}

		/// <summary>
		/// A click selects the item under the mouse; in a check-box list it also checks or
		/// unchecks it when the click is on its check box or CheckOnClick is set.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (CanSelect && !ContainsFocus)
				Focus();
			if (e.Button == MouseButtons.Left)
			{
				int index = IndexFromPoint(e.X, e.Y);
				if (index != -1)
				{
					Rectangle bounds = GetItemBounds(index, ListArea);
					bool onCheckBox = e.X < bounds.Left + Math.Min(13, bounds.Height - 2) + 4;
					if (listBoxView == ListBoxView.CheckBoxList && (checkOnClick || onCheckBox))
						SetChecked(index, !GetChecked(index));
					SelectedIndex = index;
				}
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			int index = IndexFromPoint(e.X, e.Y);
			if (index != hotIndex)
			{
				hotIndex = index;
				Invalidate();
			}
			base.OnMouseMove(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			if (hotIndex != -1)
			{
				hotIndex = -1;
				Invalidate();
			}
			base.OnMouseLeave(e);
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			TopIndex -= (e.Delta / 120) * SystemInformation.MouseWheelScrollLines * columnsCount;
			base.OnMouseWheel(e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			Invalidate();
			base.OnGotFocus(e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			Invalidate();
			base.OnLostFocus(e);
		}

		protected override void OnFontChanged(EventArgs e)
		{
			UpdateScrollBar();
			base.OnFontChanged(e);
		}

		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new UiListBoxAccessibilityObject(this);
		}

		#endregion

		#region Handlers

		private void OnItemsChanged(object sender, UiListItemCollectionChangedEventArgs e)
		{
			if (imageList != null)
			{
				foreach (UiListItem item in items)
					item.ImageList = imageList;
			}
			if (selectedIndex >= items.Count)
			{
				selectedIndex = -1;
				OnSelectedIndexChanged(EventArgs.Empty);
			}
			UpdateScrollBar();
			Invalidate();
		}

		private void OnScrollBarScroll(object sender, ScrollEventArgs e)
		{
			TopIndex = scrollBar.Value * columnsCount;
			if (e.Type == ScrollEventType.EndScroll)
				OnEndScroll(EventArgs.Empty);
		}

		private void OnStylesChanged(object sender, UiControlStyleEventArgs e)
		{
			UpdateScrollBar();
			Invalidate();
		}

		#endregion
	}
	#endregion

	#region UiSelectedListItemCollection
	/// <summary>
	/// The checked items of a list, in list order.
	/// </summary>
	[Description("The checked items of a UiListBox or UiComboBox.")]
	public class UiSelectedListItemCollection : IEnumerable
	{
		private UiListItemCollection items;

		internal UiSelectedListItemCollection(UiListItemCollection items)
		{
			this.items = items;
		}

		private ArrayList Checked
		{
			get
			{
				ArrayList list = new ArrayList();
				for (int i = 0; i < items.Count; i++)
				{
					if (items.IsItemChecked(i))
						list.Add(items[i]);
				}
				return list;
			}
		}

		public int Count
		{
			get { return Checked.Count; }
		}

		public UiListItem this[int index]
		{
			get { return (UiListItem)Checked[index]; }
		}

		public bool Contains(UiListItem item)
		{
			return Checked.Contains(item);
		}

		public IEnumerator GetEnumerator()
		{
			return Checked.GetEnumerator();
		}
	}
	#endregion
}
