/*
 * Describes one button attached to the edge of an input control: its type, alignment, value,
 * shortcut, cursor, style and four state images, each of which can come from a direct Image or
 * from an index into an ImageList. Several setters raise ItemChanged, and Value also raises
 * ValueChanged, so an owning control can subscribe and lay out or redraw. The owner places the
 * button through SetBounds and SetIndex. Bounds then reports that position with a width derived
 * from the normal image, and HitTestSpinButton uses it to split spin buttons into upper and lower
 * halves. UiControlButtonEventArgs pairs a button with the spin half that was hit.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	[Serializable]
	[Description("The UiControlButton represents an item in a control Buttons collection.")]
	[TypeConverter(typeof(DataDynamics.SharpUI.Input.Design.UiControlButtonConverter))]	
	public partial class UiControlButton
	{
		#region Constants

		/// <summary>
		/// Narrowest width that Bounds reports; an image narrower than 13 pixels (plus 4 padding)
		/// still gets this width.
		/// </summary>
		private const int cMinButtonWidth = 17;

		#endregion
		
		#region Private Fields

		/// <summary>
		/// Backing delegates for the internal ValueChanged and ItemChanged events, reached through
		/// their explicit add and remove accessors.
		/// </summary>
		private EventHandler m_ValueChanged; 
		private EventHandler m_ItemChanged; 
		private UiStyle m_style = null;
		internal DrawState normalDrawState = DrawState.Normal;
		internal DrawState hotDrawState = DrawState.Normal;
        private string m_key = String.Empty;
		private int m_Index = 0;
		private Keys m_shortcutKey = Keys.None;
		/// <summary>
		/// Written only through SetBounds; Bounds uses its X, Y and Height but replaces its width
		/// with CalcWidthFromImage.
		/// </summary>
		private Rectangle m_bounds = Rectangle.Empty;
        private ButtonAlignment m_buttonAlignment = ButtonAlignment.Right;
		private ControlButtonType m_buttonType = ControlButtonType.ComboDown;
		private int m_buttonValue = 0;
		private Cursor m_cursor = Cursors.Default;
        private Image m_normalImage = null;
		private Image m_hotImage = null;
		private Image m_downImage = null;
		private Image m_disabledImage = null;
		private ImageList m_imageList = null;
		/// <summary>
		/// Index -1 means no ImageList entry, so the matching image getter falls back to the direct
		/// Image field.
		/// </summary>
		private int m_normalImageIndex = -1;
		private int m_hotImageIndex = -1;
		private int m_downImageIndex = -1;
		private int m_disabledImageIndex = -1;

		#endregion

		#region Constructors and Destructor

		/// <summary>
		/// Constructs a new UiControlButton object.
		/// </summary>
		public UiControlButton()
		{
		}

		/// <summary>
		/// Constructs a new UiControlButton object.
		/// </summary>
		public UiControlButton(string key)
		{						
			m_key = key;			
		}

		/// <summary>
		/// Constructs a new UiControlButton object.
		/// </summary>
		public UiControlButton(string key, ControlButtonType buttonType, ButtonAlignment buttonAlignment)
		{						
			m_key = key;			
			m_buttonType = buttonType;
			m_buttonAlignment = buttonAlignment;
		}

		public UiControlButton(string key, ControlButtonType buttonType, ButtonAlignment buttonAlignment, int buttonValue, Keys shortcutKey, Cursor cursor)
		{						
			m_key = key;			
			m_buttonType = buttonType;
			m_buttonAlignment = buttonAlignment;
			m_shortcutKey = shortcutKey;
			m_buttonValue = buttonValue;
			// Assigned through the Cursor property, which stores the value without raising
			// ItemChanged.
			Cursor = cursor;
		}

		public UiControlButton(string key, ControlButtonType buttonType, ButtonAlignment buttonAlignment, int buttonValue, Keys shortcutKey, Cursor cursor, Image normalImage, Image hotImage, Image downImage, Image disabledImage)
		{						
			m_key = key;			
			m_buttonType = buttonType;
			m_buttonAlignment = buttonAlignment;
			m_buttonValue = buttonValue;
			m_shortcutKey = shortcutKey;
			Cursor = cursor;

			m_normalImage = normalImage;
			m_hotImage = hotImage;
			m_downImage = downImage;
			m_disabledImage = disabledImage;
		}

		/// <summary>
		/// Takes ImageList indices instead of images; these show nothing until an ImageList is
		/// assigned, which UiControlWithButtonCollectionBase does for every button whenever its
		/// Buttons collection changes.
		/// </summary>
		public UiControlButton(string key, ControlButtonType buttonType, ButtonAlignment buttonAlignment, int buttonValue, Keys shortcutKey, Cursor cursor, int normalImage, int hotImage, int downImage, int disabledImage)
		{						
			m_key = key;			
			m_buttonType = buttonType;
			m_buttonAlignment = buttonAlignment;
			m_buttonValue = buttonValue;
			m_shortcutKey = shortcutKey;
			Cursor = cursor;

			m_normalImageIndex = normalImage;
			m_hotImageIndex = hotImage;
			m_downImageIndex = downImage;
			m_disabledImageIndex = disabledImage;
		}


        #endregion

		#region Settable Properties

		[DefaultValue(ButtonAlignment.Right)]
		[Category("Appearance")]
		[Description("Determines button's horizontal position.")]
		public ButtonAlignment ButtonAlignment
		{
			get
			{
                return m_buttonAlignment;
			}
			set
			{				
				// Rejects any integer cast to ButtonAlignment that names no member, before the
				// field changes, so bad input raises no ItemChanged.
				if(!Enum.IsDefined(typeof(ButtonAlignment),value))
					throw new InvalidEnumArgumentException("ButtonAlignment",(int)value,typeof(ButtonAlignment));
				m_buttonAlignment = value;
				OnItemChanged();
			}
		}

		/// <summary>
		/// Gets or sets the cursor that is displayed when the mouse pointer is over the button.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets the cursor that is displayed when the mouse pointer is over the button.")]
		[Browsable(true)]
		public Cursor Cursor
		{
			get
			{
				return m_cursor;
			}
			set
			{
				m_cursor = value;
			}
		}

		[Category("Appearance")]
		[DefaultValue(ControlButtonType.ComboDown)]
		[Description("Determines button's type.")]
		public ControlButtonType ButtonType
		{
			get
			{
				return m_buttonType;
			}
			set
			{
				m_buttonType = value;
				OnItemChanged();
			}
		}

		/// <summary>
		/// Gets the 0-based index of this button
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]		
		[Description("Gets the zero-based index of the item.")]
		public int Index
		{
			get
			{
				return m_Index;
			}
		}
		
		/// <summary>
		/// Gets or sets the key accociated with this button
		/// </summary>
		[DefaultValue("")]
		[Description("Gets or sets button's unique identifier.")]
		[Category("Data")]
		public string Key
		{
			get
			{
				return m_key;
			}
			// Only a Button-type control button raises ItemChanged when its key changes; for the
			// other types the change is silent.
			set 
			{
				m_key = value;
				if(m_buttonType==ControlButtonType.Button)
					OnItemChanged();
			}
		}
		
		[Category("Data")]
		[DefaultValue(0)]
		[Description("")]
		public int Value
		{
			get
			{
				return m_buttonValue;
			}
			set
			{
				// Assigning the current value again raises nothing; a real change raises
				// ValueChanged first, then ItemChanged.
				if(m_buttonValue != value)
				{
					m_buttonValue = value;
					OnValueChanged();
					OnItemChanged();
				}
			}
		}
        
        /// <summary>
		/// A value indicating the shortcut key associated with the button.
		/// </summary>
		[Category("Behavior")]
		[Description("A value indicating the shortcut key associated with the button.")]
		[DefaultValue(Keys.None)]
        public Keys Shortcut
        {
            get
            {
                return m_shortcutKey;
            }
            set
            {
                m_shortcutKey = value;
            }
        }

        /// <summary>
		/// Gets or sets style object associated with this button
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets style object associated with the button.")]
		[Browsable(false)]
		[DefaultValue(null)]
		public UiStyle Style
		{
			// Creates an empty UiStyle on first read, so this getter never returns null; HasStyle
			// tests for a style without creating one.
			get
			{
				if(m_style==null)
					m_style = new UiStyle();
				return m_style;
			}
			set 
			{
				// The same reference raises nothing; assigning null clears the style, and the next
				// read creates a fresh empty one.
				if(m_style==value)return;
				m_style = value;
				OnItemChanged();
			}
		}
        		
		/// <summary>
		/// Gets and sets the image to display in the normal state.
		/// </summary>
		[Description("The image that will be displayed on the button.")]
		[Category("Appearance")]
		public Image NormalImage
		{
			// An ImageList entry takes priority over the direct image only when a list is set and
			// the index lies in 0..Count-1. Otherwise the direct image is returned; for example,
			// index 3 with a three-image list returns m_normalImage.
			get 
			{
				if(m_imageList!=null && m_normalImageIndex>-1 && m_normalImageIndex < m_imageList.Images.Count)
					return m_imageList.Images[m_normalImageIndex];
				return m_normalImage;
			}
			set 
			{
				m_normalImage = value;
				OnItemChanged();
			}
		}

		/// <summary>
		/// Gets and sets the image to display in Hot state.
		/// </summary>
		[Description("The image that will be displayed when the mouse is over the button.")]
		[Category("Appearance")]
		public Image HotImage
		{
			get 
			{
				if(m_imageList!=null && m_hotImageIndex>-1 && m_hotImageIndex < m_imageList.Images.Count)
					return m_imageList.Images[m_hotImageIndex];
				return m_hotImage;
			}
			set 
			{
				// Unlike NormalImage and DisabledImage, setting the hot or down image or its index
				// raises no ItemChanged.
				m_hotImage = value;
			}
		}

		/// <summary>
		/// Gets and sets the image to display in Down state.
		/// </summary>
		[Description("The image that will be displayed when the button is down.")]
		[Category("Appearance")]
		public Image DownImage
		{
			get 
			{
				if(m_imageList!=null && m_downImageIndex>-1 && m_downImageIndex < m_imageList.Images.Count)
					return m_imageList.Images[m_downImageIndex];
				return m_downImage;
			}
			set 
			{
				m_downImage = value;
			}
		}

		/// <summary>
		/// Gets and sets the image to display in Disabled state.
		/// </summary>
		[Description("The image that will be displayed when the button is disabled.")]
		[Category("Appearance")]
		public Image DisabledImage
		{
			get 
			{
				if(m_imageList!=null && m_disabledImageIndex>-1 && m_disabledImageIndex < m_imageList.Images.Count)
					return m_imageList.Images[m_disabledImageIndex];
				return m_disabledImage;
			}
			set 
			{
				m_disabledImage = value;
				OnItemChanged();
			}
		}


		[Category("Appearance")]
		[Editor(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexEditor),typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexTypeConverter))]
		[DefaultValue(-1)]
		public int NormalImageIndex
		{
			get
			{
				return m_normalImageIndex;
			}
			set
			{
				// Stored without a range check; the NormalImage getter checks the index against
				// the list on every read.
				m_normalImageIndex = value;
				OnItemChanged();
			}
		}

		[Category("Appearance")]
		[Editor(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexEditor),typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexTypeConverter))]
		[DefaultValue(-1)]
		public int HotImageIndex
		{
			get
			{
				return m_hotImageIndex;
			}
			set
			{
				m_hotImageIndex = value;
			}
		}

		[Category("Appearance")]
		[Editor(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexEditor),typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexTypeConverter))]
		[DefaultValue(-1)]
		public int DownImageIndex
		{
			get
			{
				return m_downImageIndex;
			}
			set
			{
				m_downImageIndex = value;
			}
		}

		[Category("Appearance")]
		[Editor(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexEditor),typeof(System.Drawing.Design.UITypeEditor))]
		[TypeConverter(typeof(DataDynamics.SharpUI.Input.Design.UiImageIndexTypeConverter))]
		[DefaultValue(-1)]
		public int DisabledImageIndex
		{
			get
			{
				return m_disabledImageIndex;
			}
			set
			{
				m_disabledImageIndex = value;
				OnItemChanged();
			}
		}

		/// <summary>
		/// Gets or sets the image list to draw button images from.
		/// </summary>
		[Description("The image list to get images to display in the ListBox.")]
		[Category("Appearance")]
		[Browsable(false)]
		[DefaultValue(null)]
		public ImageList ImageList
		{
			get
			{
				return m_imageList;
			}
			// Assigned by the owning control to every button; assigning it raises no ItemChanged.
			set
			{
				m_imageList = value;
			}
		}

		#endregion

		#region Public Methods

        /// <summary>
		/// Resets the picture to the default value.
		/// </summary>
		[Description("Resets the ResetNormalImage property to its default value.")]
		public void ResetNormalImage()
		{
			// Clears only the direct image, so a valid NormalImageIndex still supplies an image
			// from the ImageList. These Reset methods follow the WinForms Reset<Property> naming
			// convention.
			m_normalImage = null;
		}

		/// <summary>
		/// Resets the picture to the default value.
		/// </summary>
		[Description("Resets the ResetHotImage property to its default value.")]
		public void ResetHotImage()
		{
			m_hotImage = null;
		}

		/// <summary>
		/// Resets the picture to the default value.
		/// </summary>
		[Description("Resets the ResetDownImage property to its default value.")]
		public void ResetDownImage()
		{
			m_downImage = null;
		}

		/// <summary>
		/// Resets the picture to the default value.
		/// </summary>
		[Description("Resets the ResetDisabledImage property to its default value.")]
		public void ResetDisabledImage()
		{
			m_disabledImage = null;
		}

		/// <summary>
		/// Indicates whether the Cursor property should be persisted.
		/// </summary>
		[Description("Indicates whether the Cursor property should be persisted.")]
		public bool ShouldSerializeCursor() 
		{
			// Cursor has no DefaultValue attribute, so this ShouldSerialize<Property> method makes
			// the designer persist it only when it differs from Cursors.Default.
			return (m_cursor != Cursors.Default);
		}
		#endregion

		#region Events

		[Category("Action")]
		[Description("Occurs when the Value property of a button changes.")]
		internal event EventHandler ValueChanged
        {
			add 
			{
				m_ValueChanged += value;
			}
			remove 
			{
				m_ValueChanged -= value;
			}
        }

        private void OnValueChanged() 
		{
			// The delegate is null while nobody has subscribed, so it is checked before the call.
			if(m_ValueChanged!=null)
				m_ValueChanged(this,EventArgs.Empty);
		}

		[Category("Action")]
		[Description("Occurs when the Text or Picture property of a button changes.")]
		internal event EventHandler ItemChanged
		{
			add 
			{
				m_ItemChanged += value;
			}
			remove 
			{
				m_ItemChanged -= value;
			}
		}

		private void OnItemChanged() 
		{
			if(m_ItemChanged!=null)
				m_ItemChanged(this,EventArgs.Empty);
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// The button's place in its control, as the control's layout set it; it is as wide as
		/// its image needs (17 pixels at least).
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Rectangle Bounds
		{
			// The width follows the button's image.
			get { return new Rectangle(m_bounds.X, m_bounds.Y, CalcWidthFromImage(), m_bounds.Height); }
		}

		/// <summary>
		/// Called by the owner's layout; Bounds ignores the width of the given rectangle.
		/// </summary>
		internal void SetBounds(Rectangle bounds)
		{
			m_bounds = bounds;
		}


		/// <summary>
		/// Adds 4 to the width of the resolved normal image and clamps the result between 17 and
		/// 100. Examples: an image 32 wide gives 36; 10 wide gives 14, raised to 17; 120 wide gives
		/// 124, capped at 100; no image gives 17.
		/// </summary>
		private int CalcWidthFromImage()
		{
			if(NormalImage!=null)
			{
				int size = NormalImage.Width + 4;
				if(size > cMinButtonWidth)
					return Math.Min(size,100);
			}
			return cMinButtonWidth;			
		}

		/// <summary>
		/// Index has no public setter; this internal method is its only writer.
		/// </summary>
		internal void SetIndex(int index)
		{
			m_Index = index;
		}

		/// <summary>
		/// pt must use the same client coordinates as Bounds. A spin button is split at half its
		/// height: with Top 0 and Height 20, y 9 is Upper (10 &gt; 9) and y 10 is Lower. A point
		/// outside Bounds, or any other button type, gives None.
		/// </summary>
		internal SpinButton HitTestSpinButton(Point pt)
		{
			if(ButtonType!=ControlButtonType.SpinButtons)
				return SpinButton.None;
			if(Bounds.Contains(pt))
			{
				int y = pt.Y - Bounds.Top;
				if(Bounds.Height/2 > y)
					return SpinButton.UpperButton;
				return SpinButton.LowerButton;			
			}
			return SpinButton.None;
		}

		#endregion

		/// <summary>
		/// Lets callers test for an assigned style without the Style getter creating one as a side
		/// effect.
		/// </summary>
		internal bool HasStyle()
		{
			return (m_style!=null);
		}
	}

	
	#region UiControlButton Event Args

	/// <summary>
	/// Event data pairing a control button with the spin half that was hit, or SpinButton.None.
	/// </summary>
	[Description("Provides data for the ButtonClick event.")]
	public class UiControlButtonEventArgs : EventArgs
	{
		private UiControlButton m_Button = null;
		private SpinButton m_spinButton = SpinButton.None;

		/// <summary>
		/// Constructs a new UiControlButtonEventArgs object.
		/// </summary>
		public UiControlButtonEventArgs(UiControlButton button,SpinButton spinButton)
		{			
			m_Button = button;
			m_spinButton = spinButton;
		}

		/// <summary>
		/// Gets the button that was clicked.
		/// </summary>
		[Description("Gets the control button that was clicked.")]
		public UiControlButton Button
		{
			get
			{
				return m_Button;
			}
		}

        /// <summary>
		/// Gets the spin button of the button that was clicked.
		/// </summary>
		[Description("Gets the spin button of the control button that was clicked.")]
		public SpinButton SpinButton
		{
            get
            {
                return m_spinButton;
            }
        }
	}
	#endregion
}
