/*
 * Implements a combo box control that keeps one selected index over a list of UiListItem entries.
 * The text is shown in an embedded text box for the DropDown and Simple styles, and painted by the
 * control itself for DropDownList. Every path that moves the selection goes through the
 * SelectedIndex setter: data binding, typing, keys, the wheel and the drop-down window. That
 * setter updates the shown text, any open drop-down list, the binding manager position and the
 * SelectedIndexChanged event. A DropDownWindow is built in OpenDropDown and disposed in
 * CloseDropDown, with its events wired and unwired in step. In CheckBoxList view the value becomes
 * a bit mask of checked items, and as a grid cell editor the control binds itself to the host's
 * ValueItems.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Collections;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing.Drawing2D;


using DataDynamics;
using DataDynamics.Shared;
using DataDynamics.Shared.SharpGrid;

namespace DataDynamics.SharpUI.Input
{
	#region UiComboBox Class
	[ToolboxItem(true)]
	[LicenseProvider(typeof(DataDynamics.SharpUI.Input.Design.DataDynamicsLicenseProvider))]
	[ToolboxBitmap(typeof(UiComboBox), "ToolboxIcons.ComboBox.ico")]
	[DefaultEvent("SelectedIndexChanged"), DefaultProperty("Items")]
	public partial class UiComboBox : UiComboBase
	{
		#region Class variables and contructors
		/// <summary>
		/// Font handle taken from GDICache for the edit box when the style's font differs from the
		/// control font; it is released before a new one is taken in OnPaint, and again in Dispose.
		/// </summary>
		private DataDynamics.InternalClasses.FontRef m_editBoxFontRef;
		/// <summary>
		/// Inner text box used by the DropDown and Simple styles; it stays null in DropDownList
		/// style, where the control paints its own text. Members that read it for editable styles
		/// rely on ConstructCombo having created it.
		/// </summary>
		private UiTextBoxBase m_editBox = null;
		/// <summary>
		/// Window of the open list; set in OpenDropDown and cleared in CloseDropDown or when the
		/// window is disposed, so null means no list window exists.
		/// </summary>
		private DropDownWindow m_dropDownForm = null;
		
		ComboBoxStyle m_dropDownStyle = ComboBoxStyle.DropDown;
		int m_maxDropDownItems = 4;
		/// <summary>
		/// Takes the base text after the first write through SetSelectedText and is not changed by
		/// later writes.
		/// </summary>
		string m_comboText = null;
		
		int	m_dropDownWidth = 0;

		int m_columnsCount = 1;
		/// <summary>
		/// Index into Items of the current selection, -1 for none. Most writes go through
		/// SelectedIndex so its side effects run; OnItemsCollectionChanged writes the field
		/// directly to shift it without an event.
		/// </summary>
		int	m_selectedIndex = -1;
		SortOrder m_sortOrder = SortOrder.None;
		
		UiListItemCollection m_items = new UiListItemCollection();
		ImageList m_imageList = null;
		OwnerDrawMode m_drawMode = OwnerDrawMode.Normal;
		/// <summary>
		/// -1 keeps the drop-down list box's own item height; any other value is copied to it in
		/// OpenDropDown.
		/// </summary>
		int	m_itemHeight = -1;
		ListBoxView	m_dropDownView = ListBoxView.ListBox;
		FocusRectangle m_focusRectangle = FocusRectangle.Dotted;

		string	m_dataMember = string.Empty;

		/// <summary>
		/// Two places for the edit box, both filled by PlaceEditor: the visible spot used while
		/// focused, and the spot used otherwise, when the caption is painted instead.
		/// </summary>
		Point m_editBoxFocusedLocation = Point.Empty;
		Point m_editBoxLocation = Point.Empty;
		/// <summary>
		/// Set while SetSelectedText writes to the edit box, so OnEditTextChanged does not search
		/// for a match for text the code set itself.
		/// </summary>
		bool fromTextProperty = false;
		/// <summary>
		/// True from OpenDropDown until the end of CloseDropDown; while set, OnGotFocus skips the
		/// base focus event for the Focus calls made during opening and closing.
		/// </summary>
		bool fromKeyBoard = false;
		/// <summary>
		/// Makes the first focused paint move the edit box to its focused spot, once.
		/// </summary>
		bool m_setOnLoad = true;
		ICellEditorHost m_host = null;
		/// <summary>
		/// Set once ValueItems are bound as the data source; GetData then returns Text rather than
		/// SelectedValue.
		/// </summary>
		bool m_isBoundary = false;
        
		public UiComboBox()
		{
			Construct();
		}
		public UiComboBox(ComboBoxStyle dropDownStyle)
		{
			// The style is stored before Construct, so ConstructCombo builds the edit box, or
			// leaves it out, for that style.
			m_dropDownStyle = dropDownStyle;
			Construct();
		}

		private void Construct()
		{
			Type type = typeof(UiComboBox);
			// The license check runs before any child control is built.
			ValidateLicense(type);
			
			SuspendLayout();
			ConstructCombo();

			// This handler keeps m_selectedIndex in step with inserts, removals and clears while
			// no data source is set.
			m_items.CollectionChanged +=new UiListItemCollectionChangedEventHandler(OnItemsCollectionChanged);
			ResumeLayout(false);
            
		}
		private void ConstructCombo()
		{
			// Only DropDownList makes the combo itself selectable; in the other styles the edit
			// box takes the focus, and OnGotFocus forwards it there.
			SetStyle(ControlStyles.Selectable, m_dropDownStyle == ComboBoxStyle.DropDownList);

			// DropDownList has no edit box; OnPaint draws the selected text instead.
			if (m_dropDownStyle == ComboBoxStyle.DropDownList)
				return;

            try 
			{
				//TextBox property
				m_editBox = new UiTextBoxBase();
				m_editBox.Name = "SGComboTextBox";
				m_editBox.TabIndex = 0;
				m_editBox.Text = Text;
				m_editBox.AutoSize = true;
						
				m_editBox.KeyDown +=new KeyEventHandler(OnEditKeyDown);
				m_editBox.KeyPress +=new KeyPressEventHandler(OnEditKeyPress);
				m_editBox.KeyUp +=new KeyEventHandler(OnEditKeyUp);
				m_editBox.Leave +=new EventHandler(OnEditLeave);				
                m_editBox.MouseEnter += new EventHandler(OnEditMouseEnter);
                // MouseLeave shares the MouseEnter handler; both only repaint.
                m_editBox.MouseLeave+=new EventHandler(OnEditMouseEnter);
                m_editBox.TextChanged+=new EventHandler(OnEditTextChanged);
						
				SetEditBoxProperties();
				m_editBox.ContextMenu = ContextMenu;
						
				m_editBox.Visible = true;
						
				// In design mode the box is created but not added as a child, so the designer
				// shows the painted caption.
				if (!DesignMode)
					 Controls.Add(m_editBox);

				m_editBox.AccessibleName = "";

			}
			catch (Exception e)
			{
				throw e;
			}

		}
		#endregion

		#region Public properties

		[Description("Gets or sets a value indicating the number of columns in the drop-down list.")]
		[DefaultValue(1)]
		[Browsable(true)]
		[Category("Behavior")]
		public int ColumnsCount
		{
			get { return m_columnsCount; }
			set
			{
				// Values below 1 are refused: 0 throws, and 1 keeps a single column.
				if (value<1)
					throw new Exception("The ColumnsCount should be greater than 0 and less then "  + int.MaxValue.ToString(System.Globalization.CultureInfo.CurrentCulture) + ".");
					
				if (m_columnsCount != value)
					m_columnsCount = value;
			}
		}

		[Description("Controls the appearance and functionality of the combo box.")]
		[DefaultValue(ComboBoxStyle.DropDown)]
		[Category("Appearance")]
		public ComboBoxStyle DropDownStyle
		{
			get {return m_dropDownStyle;}
			set
			{
				if (!Enum.IsDefined(typeof(ComboBoxStyle), value))
					throw new InvalidEnumArgumentException("ComboBoxStyle", (int)value, typeof(ComboBoxStyle));

				if (m_dropDownStyle == value)
					return;

				// A view other than ListBox is allowed only with DropDownList. The check is
				// skipped while Initializing, so designer-serialized properties can be set in any
				// order.
				if (!Initializing && m_dropDownView != ListBoxView.ListBox)
				{
					if (value != ComboBoxStyle.DropDownList)
					{
						ControlStringsProvider mss = new ControlStringsProvider();
						string szMsg = mss.GetLocalizedString ("IDS_COMBOBOX_LISTBOX_COMBOSTYLE");
						throw new Exception(szMsg);
					}
				}
				
				m_dropDownStyle = value;
				// Simple style has no list button; the two other styles always show it.
				if (m_dropDownStyle == ComboBoxStyle.Simple)
				{
					ShowButton = ShowButton.HideButton;
				}
				else
				{
					ShowButton = ShowButton.ShowButtonAlways;
				}

				// The old edit box is removed and disposed before ConstructCombo makes one for the
				// new style, so at most one exists.
				if(m_editBox != null)
				{
					m_editBox.Visible = false;
					Controls.Remove(m_editBox);
					m_editBox.Dispose();
					m_editBox = null;
				}

				ConstructCombo();
				UpdateEditRectangle();
				Invalidate();
			}
		}
		[Description("Specifies whether the current list item has the focus rectangle.")]
		[Category("Appearance")]
		[DefaultValue(FocusRectangle.Dotted)]
		public FocusRectangle FocusRectangle
		{
			get { return m_focusRectangle; }
			set
			{
				if (!Enum.IsDefined(typeof(FocusRectangle), value))
					throw new InvalidEnumArgumentException("FocusRectangle", (int)value, typeof(FocusRectangle));

				m_focusRectangle = value;
			}
		}
		[Description("The items in the combo box.")]
		[Category("Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(true)]
		public UiListItemCollection Items
		{
			get {return m_items;}
		}

		[Category("Data")]
		[Description("Gets or sets the data source for the combo box control.")]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design")]
		[DefaultValue(null)]
		[ReadOnly(false)]
		[Browsable(true)]
		public object DataSource
		{
			get
			{
				return Items.DataSource;
			}
			set
			{
				// Setting the same source again does nothing.
				if (Items.DataSource != null && Items.DataSource.Equals(value))
					return;
				//validate
				if (value != null)
				{
					if (!(value is IList || value is IListSource))
						throw new Exception("Complex DataBinding accepts as data source either as IList or an IListSource.");
				}
				// Clearing the source while DisplayMember is set also resets DisplayMember, after
				// Items.DataSource has been cleared.
				if (value == null || value == System.Convert.DBNull)
				{
					if (DisplayMember.Length != 0)
					{
                        Items.DataSource = value;
						DisplayMember =string.Empty;
					}
				}

				// Position and current-item changes of the source are followed only while a source
				// is set.
				if (value == null)
				{
					Items.PositionChanged -=new EventHandler(OnItemsPositionChanged);
					Items.CurrentChanged -=new EventHandler(OnItemsCurrentChanged);
				}
				else
				{
					Items.PositionChanged +=new EventHandler(OnItemsPositionChanged);
					Items.CurrentChanged +=new EventHandler(OnItemsCurrentChanged);
				}

				Items.DataSource = value;

				// BindComboBox must run after Items.DataSource is set, since it looks up the
				// binding manager for the new source.
				BindComboBox();

				OnDataSourceChanged(EventArgs.Empty);

				// An empty list clears the text; otherwise the selection is taken from the binding
				// context's current position for the source.
				if (Items.Count == 0)
					SetSelectedText(string.Empty);
				else
					SelectedIndex = BindingContext[Items.DataSource].Position;

				Invalidate();
			}
		}
		[Description("Gets or sets a string that specifies the property of the data source whose contents you want to display.")]
		[Category("Data")]
		[Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")]
		[DefaultValue("")]
		[Browsable(true)]
		public string DisplayMember
		{
			get { return Items.DisplayMember.BindingMember; }
			set
			{
				if (Items.DisplayMember.BindingMember.Equals(value))
					return;
				
				// The new DisplayMember is stored before BindComboBox runs, so the binding manager
				// is looked up with the new member's path.
				Items.DisplayMember = new BindingMemberInfo(value == null ? string.Empty : value);
				BindComboBox();

				// Rebinding can change item captions, so the shown text is refreshed from the
				// selected item.
				UiListItem uiComboBoxItem = SelectedItem;
				if (uiComboBoxItem != null)
				    SetSelectedText(uiComboBoxItem.Text);

				OnDisplayMemberChanged(EventArgs.Empty);
			}
		}
		[Description("Gets or sets a string that specifies the property of the data source from which to draw the value.")]
		[Category("Data")]
		[Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")]
		[DefaultValue("")]
		[Browsable(true)]
		public string ValueMember
		{
			get { return Items.ValueMember.BindingMember; }
			set
			{
				if (Items.ValueMember.BindingMember.Equals(value))
					return;
					
				Items.ValueMember = new BindingMemberInfo(value == null ? string.Empty : value);
				OnValueMemberChanged(EventArgs.Empty);
			}
		}


		[Description("Gets or sets a string that specifies the property of the data source from which to draw the image.")]
		[Category("Data")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")]
		[DefaultValue("")]
		[Browsable(true)]
		[ReadOnly(false)]
		public string ImageMember
		{
			get { return Items.ImageMember.BindingMember; }
			set
			{
				if (Items.ImageMember.BindingMember.Equals(value))
					return;

				Items.ImageMember = new BindingMemberInfo(value == null ? string.Empty : value);
				OnImageMemberChanged(EventArgs.Empty);
			}
		}

		[Description("The image list to get images to display in the list portion of the combo box.")]
		[Category("Appearance")]
		[DefaultValue(null)]
		public ImageList ImageList
		{
			get { return m_imageList; }
			set
			{
				if (m_imageList != value)
				{
					m_imageList = value;
					// Every existing item gets the new image list; items added later get it in
					// OnItemsCollectionChanged.
					foreach (UiListItem item in Items)
						item.ImageList = m_imageList;
				}
			}
		}
		[Description("The height of list items in pixels.")]
		[DefaultValue(-1)]
		[Category("Behavior")]
		public int	ItemHeight
		{
			get {return m_itemHeight;}
			set {m_itemHeight = value;}
		}

		[Description("The current value of the combo box.")]
		[Category("Data")]
		[Bindable(true)]
		[Browsable(true)]
		public int	Value 
		{ 
			get 
			{
				// In CheckBoxList view the value is a bit mask in which item i adds 2 to the power
				// i when checked. For example, items 0 and 2 checked give 1 + 4 = 5.
				if (m_dropDownView == ListBoxView.CheckBoxList)
				{
					int sum=0;
					try 
					{ 
						for (int i=0; i<Items.Count; i++)
						{
							if (Items.IsItemChecked(i)) 
								sum += (int)Math.Pow(2, i);
						}
						return sum;    
					}
					catch (Exception e) {throw e;}
				}

				return SelectedIndex;
			}
			set 
			{
				// This reverses the getter: bit i of the value sets item i's check. For example, 6
				// checks items 1 and 2 and unchecks the rest, then the text lists the checked
				// captions.
				if (m_dropDownView == ListBoxView.CheckBoxList)
				{
					int val = value;
					for (int i=0; i<Items.Count; i++) 
					{
						int bit = (int)Math.Pow(2,i);
						Items.SetItemChecked(i, (val&bit)!=0);
					}
					DisplayCheckedListItems();
				}
				else
					SelectedIndex = value;
			}
		}

		[Description("The maximum number of entries to display in the drop-down list.")]
		[DefaultValue(4)]
		[Category("Behavior")]
		public int MaxDropDownItems
		{
			get {return m_maxDropDownItems;}
			set
			{
				if (value<1 || value>int.MaxValue)
				{
					ControlStringsProvider mss = new ControlStringsProvider();
					throw new RankException(mss.GetLocalizedString("ERROR_COMBO_MAXDROPITEMS " + int.MaxValue.ToString(System.Globalization.CultureInfo.CurrentCulture)));
				}

				m_maxDropDownItems = value;
			}
		}

		[DefaultValue(0)]
		[Category("Behavior")]
		[Description("Gets or sets the width of the of the drop-down portion of a combo box.")]
		public int DropDownWidth
		{
			get {return m_dropDownWidth;}
			set
			{
				if (value < 0 || value > int.MaxValue)
					throw new RankException("The DropDownWidth should be greater than -1 and less then " 
						+ int.MaxValue.ToString(System.Globalization.CultureInfo.CurrentCulture) 
						+ ".");

				m_dropDownWidth = value;
			}
		}

		[Description("Controls whether and how items in the list portion are sorted.")]
		[DefaultValue(SortOrder.None)]
		[Category("Behavior")]
		public SortOrder SortOrder
		{
			get {return m_sortOrder;}
			set 
			{
				if (!Enum.IsDefined(typeof(SortOrder), value))
					throw new InvalidEnumArgumentException("SortOrder", (int)value, typeof(SortOrder));

				m_sortOrder = value;
			}
		}

		[Description("Returns or sets the current Value item.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UiListItem SelectedItem
		{
			get
			{
				// -1 means no selection, so no item is returned.
				if (m_selectedIndex == -1)
					return null;

				if (Items == null)
					return null;

				return Items[m_selectedIndex];
			}
			set
			{
				if (value == null)
					SelectedIndex = -1;
				
				SelectedIndex = Items.IndexOf(value);
			}
		}

		[Description("Returns the current Value item index.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public int SelectedIndex 
		{ 
			get {return m_selectedIndex;}
			set 
			{
				// Returning on an equal index ends the round trip with the binding manager:
				// SetPosition raises a position change, and that handler sets this same index
				// again.
				if (value == m_selectedIndex)
					return;

				// An index below -1, or at least Items.Count, is ignored and leaves the selection
				// as it was. With 3 items, both 3 and -2 do nothing.
				int	number = (Items == null) ? 0 : Items.Count;
				
				if (value >= -1)
				{
					if (value >= number)
						return;

					m_selectedIndex = value;
					
					UiListItem comboItem = SelectedItem;
					if (comboItem != null)
					{
						// CheckBoxList text comes from DisplayCheckedListItems, not from the
						// selected item.
						if (m_dropDownView != ListBoxView.CheckBoxList)
							SetSelectedText(comboItem.Text);
					}
					if (PictureRectangle.Width > 0)
						Invalidate(PictureRectangle);

					if (m_dropDownStyle == ComboBoxStyle.DropDownList)
					{
						Invalidate(EditorRectangle);
					}

					// Keeps an open list's highlight on the new index.
					if (IsDropDownOpened && m_dropDownForm != null)
					{
						m_dropDownForm.ListBox.SelectedIndex = m_selectedIndex;
					} 

					// Pushes the selection to the bound source's position before listeners hear of
					// the change.
					SetPosition(value);

					OnSelectedIndexChanged(new System.EventArgs());
					Invalidate();
				}
			}
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[Description("Gets or sets the value of the member property specified by the Value property of the ValueItems collection.")]
		public object SelectedValue
		{
			get
			{
				if (SelectedIndex < 0)
					return null;

				// When bound without a ValueMember, the value is the item caption; otherwise it is
				// the item's ItemData.
				if (ValueMember.Length == 0 && DataSource != null)
					return Items[SelectedIndex].Text;

				return Items[SelectedIndex].ItemData;
			}
			set
			{
				// Matching mirrors the getter: by caption when bound without ValueMember, else by
				// ItemData using Equals. The first match is selected, and no match leaves the
				// selection unchanged.
				if (ValueMember.Length == 0 && DataSource != null)
				{
					if (value == null)
						return;
					
					foreach (UiListItem comboItem in Items)
					{
						if (string.Compare(comboItem.Text, value.ToString()) == 0)
						{
							SelectedItem = comboItem;
							return;
						}
					}
				}
				else
				{
					foreach (UiListItem comboItem in Items)
					{
						if (comboItem.ItemData != null && comboItem.ItemData.Equals(value))
						{
							SelectedItem = comboItem;
							return;
						}
					}
				}
			}
		}
		
		[Description("Indicates how the text should be aligned.")]
		[Category("Appearance")]
		[DefaultValue(Alignment.TopLeft)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Alignment TextAlign 
		{ 
			get { return Styles.BackgroundStyle.Normal.TextFormat.TextAlignment; } 
			set
			{
				if (Styles.BackgroundStyle.Normal.TextFormat.TextAlignment == value)
					return;

				if (m_editBox != null)
				{
					// Alignment maps through StringAlignment: Center to Center, Far to Right,
					// anything else to Left. RtlTranslateHorizontal then flips it for
					// right-to-left layout.
					StringAlignment g = ButtonPainter.TextAlignToStringAlignment(value);

					HorizontalAlignment h;

					if (g == StringAlignment.Center)
						h = HorizontalAlignment.Center;
					else if (g == StringAlignment.Far)
						h = HorizontalAlignment.Right;
					else
						h = HorizontalAlignment.Left;

					m_editBox.TextAlign = RtlTranslateHorizontal(h);
				}

				Styles.BackgroundStyle.Normal.TextFormat.TextAlignment = value;
			}
		}

		[Description("Gets or sets the UiComboBoxStyles object associated with the combo box.")]
        [Category("Appearance")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [TypeConverter(typeof(ExpandableObjectConverter))]
		public UiComboBoxStyles Styles
		{
			get { return BaseStyles; }
			set	{ BaseStyles = value; }
		}

		[Description("Gets or sets the drawing mode for the drop-down portion of a combo box.")]
		[Category("Behavior")]
		[DefaultValue(OwnerDrawMode.Normal)]
		[Browsable(true)]
		public OwnerDrawMode DrawMode 
		{ 
			get {return m_drawMode;}
			set 
			{
				if (!Enum.IsDefined(typeof(OwnerDrawMode), value))
					throw new InvalidEnumArgumentException("OwnerDrawMode", (int)value, typeof(OwnerDrawMode));

				m_drawMode = value;
			}
		}


		[Description("Gets or sets a value indicating the display type of the drop-down list.")]
		[DefaultValue(ListBoxView.ListBox)]
		[Category("Appearance")]
		public ListBoxView DropDownView
		{
			get {return m_dropDownView;}
			set
			{
				if (!Enum.IsDefined(typeof(ListBoxView), value))
				{
					throw new InvalidEnumArgumentException("ListBoxView", (int)value, typeof(ListBoxView));
				}

				if (m_dropDownView != value)
				{
					// Same rule as DropDownStyle, checked from the other side: a non-ListBox view
					// needs DropDownList style, except while Initializing.
					if (!Initializing && value != ListBoxView.ListBox)
					{
						if (m_dropDownStyle != ComboBoxStyle.DropDownList)
						{
							ControlStringsProvider mss = new ControlStringsProvider();
							string szMsg = mss.GetLocalizedString ("IDS_COMBOBOX_LISTBOX_COMBOSTYLE");
							throw new Exception(szMsg);
						}
					}
					m_dropDownView = value;
				}
				
				
			}
		}

		[Browsable(false)]
		[Category("Data")]
		[Description("The collection of checked items.")]
		public UiSelectedListItemCollection CheckedItems
		{
			// A new collection over Items is built on each read.
			get{ return new UiSelectedListItemCollection(Items);}
		}
		
		[Browsable(false)]
		[Description("Gets or sets the starting point of text selected in the editable portion of the UiComboBox.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionStart
		{
			get 
			{ 
				// DropDownList has no edit box, so selection members report 0 or empty there and
				// their setters do nothing.
				if (m_dropDownStyle != ComboBoxStyle.DropDownList)
					return m_editBox.SelectionStart;

				return 0;
			}
			set 
			{ 
				if (m_dropDownStyle != ComboBoxStyle.DropDownList)
					m_editBox.SelectionStart = value;
			}
		}
		
		[Browsable(false)]
		[Description("Gets or sets the number of characters selected in the editable portion of the UiComboBox.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionLength
		{
			get 
			{ 
				if (m_dropDownStyle != ComboBoxStyle.DropDownList)
					return m_editBox.SelectionLength;

				return 0;
			}
			set 
			{ 
				if (m_dropDownStyle != ComboBoxStyle.DropDownList)
					m_editBox.SelectionLength = value;
			}
		}

		[Description("Gets or sets a value indicating the currently selected text in the editable portion of the UiComboBox.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string SelectedText
		{
			get 
			{ 
				if (m_dropDownStyle != ComboBoxStyle.DropDownList)
					return m_editBox.SelectedText;

				return "";
			}
			set 
			{ 
				if (m_dropDownStyle != ComboBoxStyle.DropDownList)
				{
					try 
					{
						m_editBox.SelectedText = value;
					}
					catch (Exception e) {throw e;}
				}
			}
		}
		#region Redefined System.Windows.Forms.Control properties
		[DefaultValue("")]
		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override string Text
		{
			get 
			{ 
				// In DropDownList style, or before the edit box exists, the text lives in the base
				// control; otherwise the edit box holds it.
				if (m_dropDownStyle == ComboBoxStyle.DropDownList || m_editBox == null)
					return base.Text;
				else
					return m_editBox.Text; 
			}
			set
			{ 
				// While initializing with a selection already loaded, the serialized Text is
				// skipped so it does not override the selected item's caption.
				if (Initializing && SelectedIndex != -1)
					return;

				// Only a real change triggers a lookup: the exact match of the new text becomes
				// the selection, or -1 if none matches. With items "Red" and "Blue", setting "Red"
				// selects index 0.
				if (SetSelectedText(value))
				{
					int idx = FindStringExact(base.Text);
					if (idx != SelectedIndex)
						SelectedIndex = idx;
				}

				Invalidate();
			}
		}
		
		public override bool Focused
		{
			get { return (m_dropDownStyle == ComboBoxStyle.DropDownList || m_editBox == null)?base.Focused:m_editBox.Focused; }
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get { return base.BackColor; }
			set
			{
				if (m_editBox != null)
					m_editBox.BackColor = ButtonPainter.IsTransparentColor(value) ? SystemColors.Window : value;
				base.BackColor = value;
			}
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get { return base.ForeColor; }
			set
			{
				if (m_editBox != null)
					m_editBox.ForeColor = value;
				base.ForeColor = value;
			}
		}

		#endregion
		#endregion

		#region Public methods
		public bool ShouldSerializeItems()
		{
			// The designer writes Items only when no data source supplies them.
			return DataSource==null && Items != null && Items.Count > 0;
		}

		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			return Styles.HasSaveFlags();
		}

		public bool ShouldSerializeValue()
		{
			// Value is persisted only in CheckBoxList view, and only when some item is checked.
			return m_dropDownView != ListBoxView.CheckBoxList ? false : Value!=0;
		}



		[Description("Selects all the text in the editable portion of the UiComboBox")]
		public void SelectAll()
		{
			if (m_editBox != null)
				m_editBox.SelectAll();
		}

		[Description("Finds the first item in the combo box that starts with the specified string.")]
		public int FindString(string s)
		{
			return FindString(s, -1);
		}

		[Description("Finds the first item after the given index which starts with the given string.")]
		public int FindString(string s, int index)
		{
			// Prefix search; FindStringExact passes true to ask for a match of the whole text.
			return Items.FindString(s, index, false);
		}

		[Description("Finds the first item in the combo box that matches the specified string.")]
		public int FindStringExact(string s)
		{
			return FindStringExact(s, -1);
		}

		[Description("Finds the first item after the specified index that matches the specified string.")]
		public int FindStringExact(string s, int index)
		{
			return Items.FindString(s, index, true);
		}

		[Description("Returns a value indicating whether the specified item is checked.")]
		public bool GetChecked(int index)
		{
			// An index out of range reads as unchecked instead of throwing.
			if (index < 0 || index >= Items.Count)
				return false;

			try { return Items.IsItemChecked(index); } 
			catch (Exception e) {throw e;}
		}

		[Description("Checks or unchecks the specified item in a ListBox.")]
		public void SetChecked(int index, bool value)
		{
			// Plain ListBox view has no checks, so the call does nothing.
			if (m_dropDownView == ListBoxView.ListBox)
				return;

			if (index < 0 || index >= Items.Count)
				return;

			try 
			{ 
				// In RadioButtonList view only one item may be checked: the first checked item is
				// cleared before the new one is set, and unchecking is ignored.
				if (m_dropDownView == ListBoxView.RadioButtonList) 
				{
					if (value == false)
						return;

					for (int i=0; i<Items.Count; i++)
					{
						if (GetChecked(i)) 
						{
							Items.SetItemChecked(i, false);
							break;
						}
					}
				}
				
				Items.SetItemChecked(index, value);
				DisplayCheckedListItems();
			} 
			catch (Exception e) {throw e;}
		}
		#endregion

		#region Events
		[Category("Behavior"), Description("Occurs whenever the SelectedIndex property changes.")]
		public event EventHandler SelectedIndexChanged;
		protected virtual void OnSelectedIndexChanged(EventArgs e)
		{
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(this, e);
		}

		[Category("Behavior"), Description("Occurs whenever a item in the list portion of the control needs to be painted.")]
		public event UiDrawItemEventHandler DrawItem;
		protected virtual void OnDrawItem(UiDrawItemEventArgs e)
		{
			if (DrawItem != null)
				DrawItem(this, e);
		}

		[Description("Event fired when the value of DataSource property is changed.")]
		public event EventHandler DataSourceChanged;
		protected virtual void OnDataSourceChanged(EventArgs e)
		{
			if (DataSourceChanged != null)
				DataSourceChanged (this, e);
		}

		[Description("Event fired when the value of DisplayMember property is changed.")]
		public event EventHandler DisplayMemberChanged;
		protected virtual void OnDisplayMemberChanged(EventArgs e)
		{
			if (DisplayMemberChanged != null)
				DisplayMemberChanged(this, e);
		}

		[Description("Event fired when the value of ValueMember property is changed.")]
		public event EventHandler ValueMemberChanged;
		protected virtual void OnValueMemberChanged(EventArgs e)
		{
			if (ValueMemberChanged != null)
				ValueMemberChanged(this, e);
		}

		[Description("Event fired when the value of ImageMember property is changed.")]
		public event EventHandler ImageMemberChanged;
		protected virtual void OnImageMemberChanged(EventArgs e)
		{
			if (ImageMemberChanged != null)
				ImageMemberChanged (this, e);
		}
		#endregion

		#region Protected methods
		protected override void OnPaint(PaintEventArgs e)
		{
			// Nothing is painted while Initializing, since styles and items may be half set.
			if (Initializing)
				return;

			base.OnPaint(e);
			
			DrawState ds = BackgroundDrawState;
			UiStyle st = ButtonPainter.GetControlStyle(Styles.BackgroundStyle, ds, this, false);

			// The control's window region follows the style's rounded corners, except in flat
			// style.
			if (GetEffectiveFlatStyle() != UiFlatStyle.Flat)
				Region = Drawing.CreateRoundedRegion(ClientRectangle, st);
			else
				Region = new Region(ClientRectangle);

			if (m_dropDownStyle != ComboBoxStyle.DropDownList)
			{
				// Only a focused editable combo shows the live edit box. It is styled to match and
				// framed one pixel outside in its own back color, so no seam of the editor
				// background shows.
				if(m_editBox != null && !DesignMode && Focused)
				{
					ButtonPainter.DrawEditorBackground(e.Graphics, this, EditorRectangle, ButtonRectangle, st);
                    ButtonPainter.ApplyTextBoxStyle(m_editBox, st);

                    Pen p = GDICache.GetPen(m_editBox.BackColor, 1);
                    e.Graphics.DrawRectangle(p, m_editBox.Left-1, m_editBox.Top-1, m_editBox.Width+1, m_editBox.Height+1);
                    GDICache.ReleasePen(p);

					// The previous cached font is released before another is taken, so at most one
					// is held at a time.
					if (m_editBoxFontRef != null)
					{
						GDICache.ReleaseFont(m_editBoxFontRef); 
						m_editBoxFontRef = null;
					}

					// A cached style font is used only when it differs from the control font; if
					// the cache yields none, the control font is the fallback.
					if (ButtonPainter.FontDataMatches(st.FontData, Font))
						m_editBox.Font = Font;
					else
					{
						m_editBoxFontRef = GDICache.GetFont(st.FontData);
						if (m_editBoxFontRef != null)
							m_editBox.Font = m_editBoxFontRef.Font;
						else
							m_editBox.Font = Font;
					}

					// On the first such paint the box is moved to its focused place, since it may
					// have been placed before focus arrived.
					if (m_setOnLoad)
					{
						m_setOnLoad = false;
						if (Focused)
							m_editBox.Location = m_editBoxFocusedLocation;
					}
				}
				else
					ButtonPainter.DrawControlCaption(e.Graphics, EditorRectangle, this, st);
			}
			else
			{
				// DropDownList paints its own text: the selected caption, or in CheckBoxList view
				// the checked-items list even with nothing selected.
				if (m_selectedIndex > -1 && m_dropDownView != ListBoxView.CheckBoxList)
				    DrawComboText(e.Graphics, Text, st);
				else if (m_dropDownView == ListBoxView.CheckBoxList)
					DrawComboText(e.Graphics, Text, st);
			}

			//Draw SelectedItem Picture
			if (m_selectedIndex > -1 && SelectedItem.Image != null && m_dropDownView != ListBoxView.CheckBoxList)
				e.Graphics.DrawImage(SelectedItem.Image, PictureRectangle);

			// The style object from GetControlStyle is disposed after painting.
			ButtonPainter.DisposeStyle(st);
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_editBox != null)
				{
					m_editBox.Dispose();

					// The cached font is released only on this path, together with the edit box
					// that used it.
					if (m_editBoxFontRef != null)
					{
						GDICache.ReleaseFont(m_editBoxFontRef); 
						m_editBoxFontRef = null;
					}
				}

			}
			base.Dispose(disposing);
		}
		protected override void OnBindingContextChanged(EventArgs e)
		{
			// Binding managers come from BindingContext, so a new context needs a rebind.
			BindComboBox();
			base.OnBindingContextChanged(e);
		}

		public override void OpenDropDown()
		{
			// Nothing happens if the list is already open or the style is Simple, which has no
			// drop-down.
			if (IsDropDownOpened || m_dropDownStyle == ComboBoxStyle.Simple)
				return;

			// Set before the window opens, so the Focus calls during open and close do not raise
			// the base GotFocus event.
			fromKeyBoard = true;
			m_dropDownForm = new DropDownWindow((UiComboBase)this, m_items);

			IsDropDownOpened = true;

			DropDownWindow = m_dropDownForm;
 
			ShowSelectedItemColumn();
			m_dropDownForm.Deactivate += new EventHandler(OnDeactivate);
			m_dropDownForm.Changed += new EventHandler(OnDropDownChanged);
			m_dropDownForm.CloseWindow +=new EventHandler(OnCloseWindow);
			m_dropDownForm.EndScroll +=new EventHandler(OnEndScroll);
			m_dropDownForm.Disposed +=new EventHandler(OnDropDownDisposed);

			// List box settings are copied from this control before Open, so the window sizes
			// itself with them.
			if (m_itemHeight != -1)
				m_dropDownForm.ListBox.ItemHeight = m_itemHeight;

			m_dropDownForm.ListBox.StyleManager = StyleManager;
			m_dropDownForm.ListBox.ImageList = m_imageList;
			m_dropDownForm.ListBox.SortOrder = m_sortOrder;

			m_dropDownForm.ListBox.Styles = (UiListBoxStyles)Styles.DropDownStyles;
			m_dropDownForm.ListBox.ColumnsCount = m_columnsCount;
			m_dropDownForm.ListBox.ListBoxView = m_dropDownView;

			if (m_drawMode == OwnerDrawMode.OwnerDraw)
			{
				m_dropDownForm.ListBox.DrawMode = OwnerDrawMode.OwnerDraw;
				m_dropDownForm.ListBox.DrawItem +=new UiDrawItemEventHandler(OnDrawDropDownItem);
			}
			m_dropDownForm.ListBox.RightToLeft = RightToLeft;
			m_dropDownForm.ListBox.FocusRectangle = m_focusRectangle;
			m_dropDownForm.ListBox.SelectedIndex = SelectedIndex;
			m_dropDownForm.ListBox.FlatStyle = GetEffectiveFlatStyle();

            // When the combo lacks focus and the cursor is not on the button, the list takes mouse
            // capture so the next click reaches it.
            if (!Focused && !IsCursorOverButton())
                m_dropDownForm.ListBox.Capture = true;

			// The size is computed after Open; then the selected item is scrolled to the top, and
			// the rounded region is built from the final client size.
			m_dropDownForm.Open();
			m_dropDownForm.CalculateFormSize();
			m_dropDownForm.ListBox.TopIndex = SelectedIndex;
			m_dropDownForm.ListBox.Refresh();

			Focus();
			m_dropDownForm.Region = Drawing.CreateRoundedRegion(m_dropDownForm.ClientRectangle, m_dropDownForm.ListBox.Styles.BackgroundStyle.Normal);
			OnDropDown(new EventArgs());
			Invalidate();
		}

		public void CloseDropDown(bool undoChanges)
		{
			CloseDropDown();
		}

		public override void CloseDropDown()
		{
			// Returns at once when no window exists and the flag already says closed.
			if (m_dropDownForm == null && IsDropDownOpened == false)
				return;
			
			try 
			{
				// Events are unwired first, so closing and disposing the window do not call back
				// into OnCloseWindow or OnDropDownDisposed during this close.
				UnwireDropDownEvents();

				IsDropDownOpened = false;
				if (DropDownWindow != null)
					DropDownWindow.SetSuspended(true);

				// Focus returns to the combo and the list releases capture before the window is
				// closed and disposed.
				Focus();
				if (m_dropDownForm != null)
					m_dropDownForm.ListBox.Capture = false;
				DropDownWindow = null;
				if (m_dropDownForm != null)
				{
					m_dropDownForm.Close();
					m_dropDownForm.Dispose();
					m_dropDownForm = null;
				}
			}
			catch (Exception e) {throw e;}

            // CloseUp is raised after the window is gone; fromKeyBoard is cleared last, after the
            // final Focus call.
            OnCloseUp(new EventArgs());
            Focus();
            Invalidate();
            fromKeyBoard = false;
		}
		protected override void OnMouseWheel(MouseEventArgs e)
		{						
			// With the list closed the wheel changes the selection; with it open the list scrolls.
			if (m_dropDownForm == null)
				ExecWheel(e.Delta);
			else
				m_dropDownForm.ScrollItems(e.Delta);

			base.OnMouseWheel (e);
		}
		protected override bool ProcessDialogKey(Keys keyData)
		{
			switch (keyData)
			{
				// Tab closes any open list before normal tab handling moves focus.
				case Keys.Tab:
				case Keys.Tab | Keys.Shift:
				{
					CloseDropDown();
					return base.ProcessDialogKey(keyData);
				}

				case Keys.Enter:
				{
					// Enter acts only while the list is open. In CheckBoxList view the highlighted
					// item's check toggles first, then the list's index is copied to the combo and
					// the list closes.
					if (!IsDropDownOpened)
						break;

					CheckListItems();
					try 
					{
						if (m_dropDownForm.ListBox.SelectedIndex != 0)
							SelectedIndex = m_dropDownForm.ListBox.SelectedIndex;
					}
					catch (Exception e) {throw e;}

					CloseDropDown();
					return base.ProcessDialogKey(keyData);
				}

				case Keys.F4:
				case Keys.Down | Keys.Alt:
				{
					// F4 and Alt+Down toggle the list, but only when the button is shown; after
					// opening, the list takes mouse capture.
					if (ShowButton != DataDynamics.SharpUI.Input.ShowButton.HideButton)
					{
						if (IsDropDownOpened)
							CloseDropDown();
						else
						{
							OpenDropDown();
							m_dropDownForm.ListBox.Capture = true;
						}
						return true;
					}
					return false;
				}

				case Keys.Home :
				{
					// Home and End pass the full item count as the step, which ExecDirection
					// clamps to the first or last item.
					if (IsDropDownOpened)
						return ExecDirection(-m_dropDownForm.ListBox.Items.Count);

					return ExecDirection(-Items.Count);
				}
				
				case Keys.End :
				{
					if (IsDropDownOpened)
						return ExecDirection(m_dropDownForm.ListBox.Items.Count);

					return ExecDirection(Items.Count);
				}
					
				// The page keys move five items.
				case Keys.PageUp :
					return ExecDirection(-5);

				case Keys.PageDown :
					return ExecDirection(5);
					
				// Up and Down are offered to the base first; only if it leaves them unhandled does
				// the selection move one step.
				case Keys.Up :
				{
					//special condition when drop-down
					if (!base.ProcessDialogKey(keyData))
						return ExecDirection(-1);

					return true;
				}

				case Keys.Down :
				{
					//special condition when drop-down
					if (!base.ProcessDialogKey(keyData))
						return ExecDirection(1);

					return true;
				}

				case Keys.Left :
				{
					// Left and Right move the selection only in DropDownList style with the list
					// open; otherwise they go to normal handling.
					if (m_dropDownStyle == ComboBoxStyle.DropDownList && IsDropDownOpened)
						return ExecDirection(-1);
					
					return base.ProcessDialogKey(keyData);
				}

				case Keys.Right :
				{
					if (m_dropDownStyle == ComboBoxStyle.DropDownList && IsDropDownOpened)
						return ExecDirection(1);
					
					return base.ProcessDialogKey(keyData);
				}

				case Keys.Space :
				{
					// Space toggles the highlighted item's check in an open CheckBoxList before
					// normal handling.
					CheckListItems();
					return base.ProcessDialogKey(keyData);
				}
			}
			return base.ProcessDialogKey(keyData);
		}
		protected override bool IsInputChar(char charCode)
		{
			if (DropDownStyle == ComboBoxStyle.DropDownList)
			{
				// DropDownList has no edit box, so printable characters are claimed as input and
				// reach OnKeyPress for the first-letter search.
				if (Char.IsLetterOrDigit(charCode) || Char.IsPunctuation(charCode) || Char.IsSymbol(charCode))
					return true;
			}

			return base.IsInputChar (charCode);
		}

		/// <summary>
		/// Places the edit box in the editor area, as wide as the area and centred in its height.
		/// Without the focus the box stands out of sight, for the combo draws its caption then;
		/// OnGotFocus and OnLostFocus move it between the two places.
		/// </summary>
		private void UpdateEditRectangle()
		{
			if (m_editBox == null)
				return;

			PlaceEditor(m_editBox, out m_editBoxFocusedLocation, out m_editBoxLocation);
			m_editBox.Location = Focused ? m_editBoxFocusedLocation : m_editBoxLocation;
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			// Placement is skipped while initializing, and when only the parent changed.
			if (!Initializing && e.AffectedProperty != "Parent")
				UpdateEditRectangle();

			base.OnLayout (e);
		}
		protected override void OnGotFocus(EventArgs e)
		{
			// Focus is handed to the edit box with its text selected, and the box moves to its
			// visible place.
			if (m_dropDownStyle != ComboBoxStyle.DropDownList)
			{
				m_editBox.Focus();
				m_editBox.SelectAll();
				m_editBox.Location = m_editBoxFocusedLocation;
			}

			if (!fromKeyBoard)
				base.OnGotFocus (e);
		}
		protected override void OnLostFocus(EventArgs e)
		{	
			// Moves the box back out of sight so OnPaint draws the caption.
			if (m_dropDownStyle != ComboBoxStyle.DropDownList)
				m_editBox.Location = m_editBoxLocation;

			Invalidate();
            
            base.OnLostFocus (e);
		}
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// Editable styles take typing through the edit box, so only the base handling runs.
			if (m_dropDownStyle != ComboBoxStyle.DropDownList)
			{
				base.OnKeyPress (e);
				return;
			}

			try 
			{
				// Looks up an item starting with the pressed character, searching from the current
				// index; no match leaves the selection as it was.
				int pos = m_items.FindString(e.KeyChar.ToString(System.Globalization.CultureInfo.CurrentCulture), SelectedIndex, false);
				if (pos == -1)
					return;
				SelectedItem = m_items[pos];
				
				// Keeps an open list's highlight in step.
				if (IsDropDownOpened)
					m_dropDownForm.ListBox.SelectedIndex = SelectedIndex;
			}
			catch (Exception ex)
			{
				throw ex;
			}
			
			base.OnKeyPress (e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			// After a click on the combo while the list is open, the list takes capture back.
			if (m_dropDownForm != null && IsDropDownOpened)
				m_dropDownForm.ListBox.Capture = true;
		}
		
		protected override Size PictureSize
		{
			get
			{
				// There is no picture area in CheckBoxList view.
				if (m_items == null || m_dropDownView == ListBoxView.CheckBoxList)
					return Size.Empty;

				// The picture fits inside the content area less one pixel per side. Content of
				// 100x20 gives room of 98x18, so a 32x32 picture is cut to 32x18 and a 16x16 one
				// stays as it is.
				Rectangle rc = ContentRectangle;
				rc.Inflate(-1, -1);

				Size sz = m_items.PictureSize;

				return new Size(Math.Min(sz.Width, rc.Width), Math.Min(sz.Height, rc.Height));
			}
		}
		protected override UiControlStylesBase ControlUIStyles
		{
			get { return this.Styles; }
		}
		#endregion

		#region Private methods
        protected override void OnContextMenuChanged(EventArgs e)
        {
            base.OnContextMenuChanged(e);
            // Keeps the edit box's context menu the same as the control's.
            if (m_editBox != null)
                m_editBox.ContextMenu = this.ContextMenu;
        }
        private void SetEditBoxProperties()
		{
			if (m_editBox == null)
				return;

			// The box has no border of its own; OnPaint draws the editor area around it.
			m_editBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
			m_editBox.BackColor = (ButtonPainter.IsTransparentColor(BackColor))?SystemColors.Window:BackColor;
			m_editBox.ForeColor = ForeColor;
		}
		private bool SetSelectedText(string text)
		{
			// Null is treated as empty, and only the text before the first tab is used, so a
			// multi-column caption "Red\tFF0000" shows as "Red".
			if (text == null)
				text = string.Empty;

            string[] arrTokens = text.Split(new Char[] { '\t' });
            text = arrTokens[0];

			
			// Returns false without writing when the shown text already matches; callers use the
			// result to decide whether to look up the selection.
			if (Text == text)
				return false;

			fromTextProperty = true;

			// DropDownList keeps its text in the base control. Other styles write the edit box,
			// whose TextChanged handler copies the text to base.Text.
			if (m_dropDownStyle == ComboBoxStyle.DropDownList)
				base.Text = text;
			else
				m_editBox.Text = text;
			
			if (m_comboText == null)
				m_comboText = base.Text;

			fromTextProperty = false;
			Invalidate();
			return true;
		}

		private void UnwireDropDownEvents()
		{
			try 
			{
				if (m_dropDownForm == null)
					return;

				m_dropDownForm.Deactivate -= new EventHandler(OnDeactivate);
				m_dropDownForm.Changed -= new EventHandler(OnDropDownChanged);
				m_dropDownForm.CloseWindow -=new EventHandler(OnCloseWindow);
				m_dropDownForm.EndScroll -=new EventHandler(OnEndScroll);
				m_dropDownForm.Disposed -=new EventHandler(OnDropDownDisposed);
			}
			catch (Exception e) {throw e;}

		}

		private bool ExecDirection(int direction)
		{
			
			// The step starts from the open list's highlight when the list is open, otherwise from
			// SelectedIndex.
			int curPos = !IsDropDownOpened?SelectedIndex:m_dropDownForm.ListBox.SelectedIndex;
			int newPosition = curPos + direction;

			// The target is clamped to the list: with 10 items, index 2 with step -5 gives 0, and
			// index 8 with step 5 gives 9. Returns false when nothing would change, including an
			// empty list, where the clamp yields -1.
			newPosition = Math.Max(newPosition, 0);
			newPosition = Math.Min(newPosition, Items.Count-1);

			if (curPos == newPosition)
				return false;

			if (newPosition >= 0 && newPosition < Items.Count) 
			{
				SelectedIndex = newPosition;
				return true;
			}
			return false;
		}

		private bool ExecMatchText(string comboText)
		{
			// An empty list or empty text never matches.
			if (Items.Count == 0 || comboText.Length == 0)
				return false;

			// Selects the first item, in list order, whose caption starts with the text, ignoring
			// case. "ap" picks "Apple" over "Apricot" when Apple comes first.
			for (int index=0; index<Items.Count; index++)
			{
				UiListItem comboItem = Items[index];
				string searchText = comboItem.Text.ToLower(System.Globalization.CultureInfo.CurrentCulture);
				if (searchText.StartsWith(comboText.ToLower(System.Globalization.CultureInfo.CurrentCulture)))
				{
					SelectedItem = comboItem;
					return true;
				}
			}

			return false;
		}

		private short ExecWheel(int delta)
		{
			// One wheel notch is 120, so a delta of 120 gives 1 and -120 gives -1. A negative
			// direction moves to the next item and any other direction to the previous one,
			// stopping at the last and first items.
			short direction = (short)(delta/120);

			int position = SelectedIndex;
			
			if (direction < 0)
			{
				if (position != Items.Count - 1)
					SelectedIndex = position + 1;
			}
			else
				if (position != 0)
					SelectedIndex = position - 1;

			return direction;
		}

		private void ShowSelectedItemColumn()
		{
			// Defaults to one column; only a single-column ListBox view with items is split.
			m_dropDownForm.ColumnCount = 1;

			if (Items.Count == 0 || ColumnsCount > 1 || m_dropDownView != ListBoxView.ListBox)
				return;

			// The column count comes from the tabs in the first item's caption: "A\tB\tC" has two
			// tabs and gives 3 columns.
			string itemEntry = Items[0].Text;

			int n = 1;

			for(int i=0; i<itemEntry.Length; i++)
			{
				if (itemEntry[i]=='\t')
					n++;
			}

			m_dropDownForm.ColumnCount = n;
		}

		private void CheckListItems()
		{
			// Acts only in an open CheckBoxList, where it flips the check of the highlighted item.
			if (m_dropDownView == ListBoxView.CheckBoxList && IsDropDownOpened)
			{
				try 
				{
					int idx = m_dropDownForm.ListBox.SelectedIndex;
					bool bChecked = !m_dropDownForm.ListBox.GetChecked(idx);
					m_dropDownForm.ListBox.SetChecked(idx, bChecked);
				} 
				catch (Exception e) {throw e;}
			}
		}

		private void DisplayCheckedListItems()
		{
			if (m_dropDownView == ListBoxView.CheckBoxList)
			{
				// Builds "[A, B]" from the checked captions: each caption adds a trailing ", ",
				// and the last two characters are cut before the brackets go on. With nothing
				// checked the text becomes empty.
				string itemStr=string.Empty;
				foreach (UiListItem listItem in CheckedItems)
					itemStr += listItem.Text + ", ";
				
				if (itemStr.Length > 0)
					itemStr = "[" + itemStr.Substring(0, itemStr.Length-2) + "]";
				
				SetSelectedText(itemStr);				
			}
		}
		#endregion

		#region DataBinding related
		private void OnItemsCollectionChanged(object sender, UiListItemCollectionChangedEventArgs e)
		{
			// Bound lists are followed through the binding manager events instead.
			if (DataSource != null)
				return;

			switch(e.Action)
			{
				case UiCollectionChangedAction.Add: 
					if (m_imageList != null)
						m_items[e.Index].ImageList = m_imageList;

					// An insert at or before the selection shifts it by one without an event: a
					// selection of 3 and an insert at 1 give 4.
					if (e.Index <= m_selectedIndex)
						m_selectedIndex++;
					break;
				
				case UiCollectionChangedAction.Clear: 
				case UiCollectionChangedAction.Reset: 
				case UiCollectionChangedAction.SetDataSource :
					// Clearing, resetting or changing the source drops the selection.
					SelectedIndex = -1;
					break;
				
				case UiCollectionChangedAction.Remove: 
					// Removing the selected item selects the item that moves into its slot. The
					// field is set to -1 first so the setter does not see an equal index and skip.
					// A removal before the selection moves it down by one.
					if (Items.Count == 0 || m_selectedIndex == -1)
						SelectedIndex = -1;
					else if (e.Index == SelectedIndex)
					{
						m_selectedIndex = -1;
						SelectedIndex = e.Index;
					}
					else if (e.Index < SelectedIndex)
						SelectedIndex = SelectedIndex - 1;
					break;
			}
		}
		private void OnItemsCurrentChanged(object sender, EventArgs e)
		{
			//moveselectionpointer
			if (Items.BindingManager == null)
				return;

			CurrencyManager cm = Items.BindingManager as CurrencyManager;

			if (cm != null)
			{
				PropertyDescriptor pd = null;

				IList arr = cm.List;
						
				// The display property is found by name, ignoring case; without it, the whole
				// row's ToString becomes the caption.
				pd = cm.GetItemProperties().Find(Items.DisplayMember.BindingField, true);
				// The selection follows the current position; a negative position stops here after
				// the selection is cleared.
				SelectedIndex = Items.BindingManager.Position;

				if (Items.BindingManager.Position < 0)
					return;

				if (pd != null)
				{
					// The selected item's caption is refreshed from the current row, so edits in
					// the source show.
					SelectedItem.Text = pd.GetValue(arr[Items.BindingManager.Position]).ToString();
				}
				else
					SelectedItem.Text = arr[Items.BindingManager.Position].ToString();

				if (Focused == false)
					Invalidate();
			}

		}
		
		private void OnItemsPositionChanged(object sender, EventArgs e)
		{
			//move selection occured
			if (SelectedIndex > -1 && Items.BindingManager != null)
			{
				SelectedIndex = Items.BindingManager.Position;
				if (Focused == false)
					Invalidate();
			}

		}

		private void SetPosition(int index)
		{
			try 
			{
				// Unbound lists have no manager, so nothing is pushed.
				if (Items.BindingManager != null)
					Items.BindingManager.Position = index;
			}
			catch (Exception e) {throw e;}

		}

		private void BindComboBox()
		{
			try 
			{
				// Both managers are fetched with the source and the DisplayMember path; without a
				// source or a context the manager is cleared. On failure DisplayMember is reset
				// before the exception goes on.
				if (DataSource != null && BindingContext != null)
				{
					Items.BindingManager = BindingContext[DataSource, Items.DisplayMember.BindingPath];
					Items.CurrencyManager = (CurrencyManager)BindingContext[DataSource, Items.DisplayMember.BindingPath];
					Invalidate();
				}
				else
					Items.BindingManager = null;
			}
			catch (Exception e) 
			{
				//revert back
				DisplayMember = string.Empty;
				throw e;
			}
		}
		
		#endregion
		#region Events
		#region Edit events
		private void OnEditKeyDown(object sender, KeyEventArgs e)
		{
			// While cellEditorHandlesKeys is set, keys are not handled here.
			if (cellEditorHandlesKeys)
				return;

			switch (e.KeyCode)
			{
				case Keys.Down:
				{
					// Alt+Down opens the list when the button is shown; plain Down always counts
					// as handled, even when the selection could not move.
					if (e.Modifiers == Keys.Alt)
					{
						if (ShowButton != DataDynamics.SharpUI.Input.ShowButton.HideButton)
						{
							OpenDropDown();
							m_dropDownForm.ListBox.Capture = true;
						}
					}
					else
					{
						ExecDirection(1);
						m_editBox.SelectAll();
					}
					e.Handled = true;
					break;
				}
					
				case Keys.Up:
				{
					// Up and the page keys count as handled only when the selection moved; the
					// text is selected again after each move.
					e.Handled = ExecDirection(-1);
					m_editBox.SelectAll();
					break;
				}

				case Keys.PageDown :
				{
					e.Handled = ExecDirection(5);
					m_editBox.SelectAll();
					break;
				}
				case Keys.PageUp :
				{
					e.Handled = ExecDirection(-5);
					m_editBox.SelectAll();
					break;
				}

				case Keys.Right:
				default: 
					break;
			} 

		}

		private void OnEditKeyPress(object sender, KeyPressEventArgs e)
		{
			//search current
			try 
			{
				// comboText is built by the edit box from its content and the pressed key.
				string comboText = m_editBox.BuildTextWithKey(e.KeyChar);
				int cursorPos = SelectionStart;
					
				// Letters, digits and symbols autocomplete. On a match the key is consumed, the
				// matching caption replaces the text, the caret moves one past its old place and
				// the rest is selected. If comboText is "ap" with the caret at 1, a match "apple"
				// leaves the caret at 2 with "ple" selected.
				if (Char.IsLetterOrDigit(e.KeyChar) || Char.IsSymbol(e.KeyChar))
				{
					if (ExecMatchText(comboText))
					{
						e.Handled = true;
						
						//position the cursor at the end of the selected displayUnit item
						cursorPos++;
						SelectionStart=cursorPos;
						//Keep the Text portion selected
						SelectionLength=Text.Length - cursorPos;
					}
				}
				else
				{
					// Backspace selects the item whose caption equals the built text and steps the
					// caret back one place.
					if (e.KeyChar == 8)//backspace
					{
						UiListItem comboItem = Items.FindItemByText(comboText);
						if (comboItem != null)
						{
							e.Handled = true;
							SelectedItem = comboItem;
							if (cursorPos>0)
								SelectionStart=cursorPos-1;
						}
					}
				}				
			} 
			catch (Exception ex) {throw ex;}
		}

		private void OnEditKeyUp(object sender, KeyEventArgs e)
		{
		}

		private void OnEditTextChanged(object sender, EventArgs e)
		{	
			if (sender == m_editBox)
			{
				// base.Text always mirrors the edit box; the search is skipped for text set by
				// SetSelectedText.
				base.Text = m_editBox.Text;
				if(fromTextProperty || DropDownStyle == ComboBoxStyle.DropDownList)
					return;

				// Typed text that exactly matches a caption selects that item; any other text sets
				// the selection to -1.
				int idx = FindStringExact(m_editBox.Text);
				if (idx != SelectedIndex)
					SelectedIndex = idx;
			}
		}

		private void OnEditLeave(object sender, EventArgs e)
		{
			Invalidate();
		}

		private void OnEditMouseEnter(object sender, EventArgs e)
		{
			Invalidate();
		}
		#endregion
		#region OnDropDown events
		private void OnDeactivate(object sender, EventArgs e)
		{
			// A deactivation while the cursor is over the editor part keeps the list marked open;
			// one over the button returns focus to the combo.
			if (IsCursorOverEditor())
			{
				IsDropDownOpened = true;
				return;
			}

			if (IsCursorOverButton())
			{
				Focus();
			}
		}

		private void OnDropDownChanged(object sender, EventArgs e)
		{
			// The combo's selection follows the list's.
			if (m_dropDownForm.ListBox != null)
				SelectedIndex = m_dropDownForm.ListBox.SelectedIndex;

			if (DropDownView == ListBoxView.CheckBoxList)
				SetSelectedText(e.ToString());
		}

		private void OnCloseWindow(object sender, EventArgs e)
		{
			CloseDropDown();
		}

		private void OnEndScroll(object sender, EventArgs e)
		{
			Focus();
		}

		private void OnDropDownDisposed(object sender, EventArgs e)
		{
			// Drops the handlers and the reference once the window is gone, so no member uses a
			// disposed form.
			UnwireDropDownEvents();
			m_dropDownForm = null;

		}

		private void OnDrawDropDownItem(object sender, UiDrawItemEventArgs e)
		{
			// Owner-drawn list items are painted by the combo's own DrawItem handlers.
			OnDrawItem(e);
		}
		#endregion
		#endregion

        #region Cell Editing Support

        protected internal override void AttachTo(ICellEditorHost host, object initData)
		{	
			// The host is kept so the editor-created notice can be sent to its event sink.
			m_host = host;
			base.AttachTo (host, initData);			

			Name = "UiComboBoxCellEditor";
			TabIndex = 0;

			Text = "";

			AutoSize = false;

			// Editable styles let the edit box pass keys to this control.
			if (m_dropDownStyle != ComboBoxStyle.DropDownList)
				m_editBox.SetProcessKey(this);

			m_host.CellEditorEventsSink.OnCellEditorCreated();	

			// Binds to the host's ValueItems if they are already set.
			OnMfdsChanged();
		}

		protected internal override DataDynamics.Shared.SharpGrid.Value GetData(ValueVersion version)
		{	
			DataDynamics.Shared.SharpGrid.Value val =new DataDynamics.Shared.SharpGrid.Value();
			
			// When bound to ValueItems, or with no selected value, the cell gets the text;
			// otherwise it gets the selected value.
			if (m_isBoundary || SelectedValue == null)
				val.V = Text;
			else
				val.V = SelectedValue;

			return val;
		}

		protected internal override void SetData(DataDynamics.Shared.SharpGrid.Value data, ValueVersion version)
		{
			// A null cell clears the selection. Other values are matched through SelectedValue,
			// which leaves the selection as it was when nothing matches.
			if (data.IsNull())
			{
				SelectedIndex = -1;
				return;
			}
			
			SelectedValue = data.V;
		}


		protected internal override ValueItems ValueItems
		{
			get { return base.ValueItems; }
			set 
			{ 
				// Each new ValueItems rebinds the list.
				base.ValueItems = value; 
				OnMfdsChanged();
			}
		}

		private void OnMfdsChanged()
		{
			if (base.ValueItems != null)
			{
				m_isBoundary = true;

				// The source is set before the members, so DisplayMember rebinds against it.
				// TranslateValue shows the raw Value, otherwise DisplayValue; values come from
				// Value and images from DisplayPicture.
				DataSource = base.ValueItems.Items;
					
				DisplayMember = (base.ValueItems.Translate == ValueItemsTranslate.TranslateValue)?"Value":"DisplayValue";
					
				ValueMember = "Value";
				ImageMember = "DisplayPicture";
			}
		}

		#endregion

		protected override bool WillProcessKey(Keys keyData)
		{
			// Returns whether this editor keeps a key rather than leaving it to the grid host;
			// while the list is open the decision goes to WillProcessWhenPopUpDropDown.
			bool willProcessKey = true;

			//escape handling
			if (IsDropDownOpened)
				return WillProcessWhenPopUpDropDown(keyData); //leave it alone so we can process it when popping up

			switch (keyData)
			{
				case Keys.Tab	: willProcessKey = false; break;
				case Keys.Enter :	
				{
					// Enter is always released here, since this switch runs only with the list
					// closed.
					willProcessKey = IsDropDownOpened;
					break;
				}
				case Keys.Escape: willProcessKey = false; break;

				case Keys.F4:
				case (Keys.Down | Keys.Alt): 
					// F4 and Alt+Down are kept only in Simple style.
					willProcessKey = DropDownStyle == ComboBoxStyle.Simple; break;
				
				case Keys.Left: 
					// Left stays with an editable box when not all text is selected and the caret
					// is not at the start; otherwise it goes to the host. Right follows the same
					// rule at the end of the text.
					if (SelectionLength != Text.Length && SelectionStart != 0 && DropDownStyle != ComboBoxStyle.DropDownList)
				{
						willProcessKey = true;
						break;
				}
						willProcessKey = false;
					break;
				case Keys.Right: 
					if (SelectionLength != Text.Length && SelectionStart != Text.Length && DropDownStyle != ComboBoxStyle.DropDownList)
					{
						willProcessKey = true;
						break;
					}
					willProcessKey = false;
				break;
				case Keys.Up: willProcessKey =  true; break;
				case Keys.Down: willProcessKey = true; break;
				// The page keys always go to the host while the list is closed.
				case Keys.PageUp: willProcessKey = false; break;
				case Keys.PageDown: willProcessKey = false; break;
				case Keys.Clear:
				case Keys.End:
				case Keys.Home:
				case Keys.Delete: willProcessKey = true; break;
				case Keys.BrowserBack:
				case Keys.BrowserForward: willProcessKey = false; break;
				default : willProcessKey = base.WillProcessKey(keyData);break;

			}
			return willProcessKey;
		}

		private bool WillProcessWhenPopUpDropDown(Keys keyData)
		{
			switch (keyData)
			{
                // With the list open, Tab, F4 and Alt+Down go to the host, and Enter and Escape
                // close the list. Up and Down move the selection in DropDownList style, and every
                // other key stays here.
                case Keys.Tab: return false;
				case Keys.Enter:	
				{
					CloseDropDown(false);
					break;
				}
                case Keys.Escape: CloseDropDown(true); break;

                case Keys.F4:
                case (Keys.Down | Keys.Alt): return false;

				case Keys.Up:
				{
					if (DropDownStyle == ComboBoxStyle.DropDownList)
						ExecDirection(-1);
					break;
				}
				case Keys.Down:
				{
					if (DropDownStyle == ComboBoxStyle.DropDownList)
						ExecDirection(1);
					break;
				}

				default: break;
			}
            return true;
		}

	}
	#endregion
}
