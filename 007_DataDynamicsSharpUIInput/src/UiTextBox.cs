using System;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.ComponentModel;
using System.Windows.Forms;

using DataDynamics.Shared;
using DataDynamics.Shared.SharpGrid;
using DataDynamics.InternalClasses;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// UiTextBox
	/// Can be bound on DataTable
	/// </summary>
	[LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[DefaultEvent("TextChanged")]
	[ToolboxBitmap(typeof(UiTextBox),"ToolboxIcons.TextBoxWithButton.ico")]
	[ToolboxItem(true)]
	[Description("The UiTextBox is standard Windows TextBox control with UiStyles support. In addition, it supports buttons, masked edit and hint text.")]
	public class UiTextBox : UiControlWithButtonCollectionBase
	{
		#region Private Members

		private UiControlButtonEventHandler				ButtonClickEvent;
		private UiComboBoxStyles						m_Styles;
		private ISpinButtonRenderer						m_EditorDrawer;

		private UiStyle									m_HintTextStyle;
		private FontRef									m_FontRef;

		private ICellEditorHost							m_CellHost = null;

		// controls
		private UiMaskEdit								m_TextBox = new UiMaskEdit();

		//
		private string									m_HintText = string.Empty;
		private bool									m_IsPaitingHintText = false;
		private System.Drawing.Rectangle				m_EditorRectangle = System.Drawing.Rectangle.Empty;
		private DrawState								m_DrawState = DrawState.Normal;

		private bool									m_FontChanging = false;
		private bool									m_AutoSize		= true;
		private int										m_LastHeight = 0;

		// left & top position
		private Point									m_PosEditShow = Point.Empty;
		private Point									m_PosEditHide = Point.Empty;
		Cursor											m_originalCursor  = Cursors.Default;

		private bool									m_bPosEditNeedInit = true;
		
		#endregion
		
		#region Contructors and Destructor

		/// <summary>
		/// Initializes a new instance of the UiTextBox class.
		/// </summary>
		[Description("Initializes a new instance of the UiTextBox class.")]
		public UiTextBox()
		{
			Init();
		}

		private void Init()
		{
			ValidateLicense(typeof(UiTextBox));

			// Initializing is set for the whole setup and the previous value restored afterwards,
			// so nested initialisation keeps the caller's state and OnPaint skips drawing
			// meanwhile.
			bool bInitializing = Initializing;
			Initializing = true;

			SuspendLayout();

			Styles = new UiComboBoxStyles();

			Size = new Size(100, 21);
			ShowButton = ShowButton.ShowButtonAlways;

			// The outer control is not selectable and raises no standard clicks. Focus goes to the
			// inner edit box, and OnMouseDown raises Click itself.
			SetStyle(ControlStyles.Selectable, false);
			SetStyle(ControlStyles.StandardClick, false);

			try
			{
				m_TextBox.Name			= "UiTextBoxBase";
				m_TextBox.TabIndex		= 0;
				m_TextBox.AutoSize		= false;
				m_TextBox.BorderStyle	= System.Windows.Forms.BorderStyle.None;
				m_TextBox.Cursor		= Cursors.IBeam;
				// The edit box is a borderless child with no auto-size, so the outer control draws
				// the frame and positions the box.
				m_TextBox.Parent		= this;
				m_TextBox.ContextMenu = this.ContextMenu;				
						
				ResumeLayout(false);

				SetDrawerByFlatStyle();

				// The editor rectangle is cached so the DrawState setter can detect changes.
				m_EditorRectangle = EditorRectangle;
			}
			catch(Exception e)
			{
				throw e;
			}

			ResumeLayout(false);

			Initializing = bInitializing;
		}

		#endregion

		#region Private Static, Public Properties

		#region Public Properties

		/// <summary>
		/// Indicates if return characters are accepted as input.
		/// The property is ignored if the Mask property is different that empty string or the MultiLine property is set to false. 
		/// </summary>
		[Category("Behavior")]
		[Description("Indicates if return characters are accepted as input. The property is ignored if the Mask property is different that empty string or the MultiLine property is set to false.")]
		[DefaultValue(false)]
		public bool AcceptsReturn
		{
			get { return m_TextBox.AcceptsReturn; }
			set { m_TextBox.AcceptsReturn = value; }
		}
		
		/// <summary>
		/// Indicates if tab characters are accepted as input.
		/// The property is ignored if the Mask property is different that empty string or the MultiLine property is set to false.
		/// </summary>
		[Category("Behavior")]
		[Description("Indicates if tab characters are accepted as input. The property is ignored if the Mask property is different that empty string or the MultiLine property is set to false.")]
		[DefaultValue(false)]
		public bool AcceptsTab
		{
			get { return m_TextBox.AcceptsTab; }
			set { m_TextBox.AcceptsTab = value; }
		}

		/// <summary>
		/// Specifies the format for displaying text.
		/// </summary>
		[Editor(typeof(UiStringFormatDesigner),typeof(UITypeEditor))]
		[Category("Appearance")]
		[Description("Specifies the format for displaying text.")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Format
		{
			get
			{
				if(m_Styles.BackgroundStyle.TryMeAsUniformStyle(DrawState.Normal)) 
				{
					string format = m_Styles.BackgroundStyle.Normal.TextFormat.CustomFormat;
					return (format != null ? format : string.Empty);
				}
				return string.Empty;
			}
			set
			{
				if(value == null) value = string.Empty;
				m_Styles.BackgroundStyle.Normal.TextFormat.CustomFormat = value;
				Invalidate();
			}
		}
		
		/// <summary>
		/// Gets or sets the text that paints in the background of the textbox when the value is empty.
		/// </summary>
		[Category("Behavior")]
		[Description("Gets or sets the text that paints in the background of the textbox when the value is empty.")]
		[DefaultValue("")]
		public string HintText
		{
			get { return m_HintText; }
			set
			{
				if (m_HintText == value) return;

				m_HintText = (value == null) ? "" : value;
				CheckHintTextVisible();
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the hint text style object.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets the hint text style object.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiStyle HintTextStyle
		{
			get
			{
				// In this point all values must be assigned to HintTextStyle
				if (m_HintTextStyle == null)
				{
					m_HintTextStyle = new UiStyle();
					AssignHintTextStyle();
					m_HintTextStyle.Changed += new UiStyleChangedEventHandler(OnChangeHintTextStyle);
				}
				return m_HintTextStyle;
			}
			set
			{
				if (m_HintTextStyle != value)
					m_HintTextStyle = value;

				// The Changed handler is attached on every set, even when the same style is
				// assigned again.
				HintTextStyle.Changed += new UiStyleChangedEventHandler(OnChangeHintTextStyle);
				Invalidate();
			}
		}

		/// <summary>
		/// The lines of text in a multi-line text box.
		/// </summary>
		[Category("Appearance")]
		[Description("The lines of text in a multi-line text box.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string[] Lines
		{
			get { return m_TextBox.Lines; }
			set
			{
				m_TextBox.Lines = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Indicates if the contents of the control have been modified.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Modified
		{
			get { return m_TextBox.Modified; }
			set { m_TextBox.Modified = value; }
		}

		/// <summary>
		/// Gets or sets the maximum number of characters the user can type into the UiTextBox control.
		/// </summary>
		[Category("Behavior")]
		[Description("Gets or sets the maximum number of characters the user can type into the UiTextBox control.")]
		[DefaultValue(0)]
		public int MaxLength
		{
			get { return m_TextBox.MaxLength; }
			set
			{
				// Zero is allowed, and negative values throw.
				if (value < 0) throw new ArgumentException("The value assigned to the property is less than zero.");
				m_TextBox.MaxLength = value;
			}
		}

		/// <summary>
		/// Controls whether the text of the control can span more then one line.
		/// </summary>
		[Category("Behavior")]
		[Description("Controls whether the text of the control can span more then one line.")]
		[DefaultValue(false)]
		public bool Multiline
		{
			get { return m_TextBox.Multiline; }
			set
			{
				if (m_TextBox.Multiline == value) return;

				// Multiline turns off the base auto-size and restores the height saved when
				// multiline was last turned off. Single-line saves the current height and
				// reapplies the AutoSize setting.
				if (value)
				{
					base.AutoSize = false;
					if (m_LastHeight > 0) Height = m_LastHeight;
				}
				else
				{
					m_LastHeight = Height;
					base.AutoSize = m_AutoSize;
				}

				// The text is cleared before Multiline is switched and restored after it, so the
				// switch happens on an empty box and the text is then reapplied.
				string tempText = this.m_TextBox.Text;
				this.m_TextBox.Text = string.Empty;
				this.m_TextBox.Multiline = value;
				this.m_TextBox.Text = tempText;
				Invalidate();
			}
		}

		/// <summary>
		/// Indicates the character to display for password.
		/// </summary>
		[Category("Behavior")]
		[Description("Indicates the character to display for password.")]
		[DefaultValue('\0')]
		public char PasswordChar
		{
			get { return m_TextBox.PasswordChar; }
			set
			{
				m_TextBox.PasswordChar = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Controls whether the text in the text control can be changed or not.
		/// </summary>
		[Category("Behavior")]
		[Description("Controls whether the text in the text control can be changed or not.")]
		[DefaultValue(false)]
		public bool ReadOnly
		{
			get { return m_TextBox.ReadOnly; }
			set { m_TextBox.ReadOnly = value; }
		}

		/// <summary>
		/// Indicates which scroll bars will be shown for this control. The property is ignored if the MultiLine property is set to false.
		/// </summary>
		[Category("Appearance")]
		[Description("Indicates which scroll bars will be shown for this control. The property is ignored if the MultiLine property is set to false.")]
		[DefaultValue(ScrollBars.None)]
		public ScrollBars ScrollBars
		{
			get { return m_TextBox.ScrollBars; }
			set 
			{
				if (!Enum.IsDefined(typeof(ScrollBars), value))
					throw new InvalidEnumArgumentException("ScrollBars", (int)value,typeof(ScrollBars));

				m_TextBox.ScrollBars = value; 
			}
		}

		/// <summary>
		/// Gets or sets the starting point of text selected in the control.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets the starting point of text selected in the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionStart
		{
			get { return m_TextBox.SelectionStart; }
			set { m_TextBox.SelectionStart = value; }
		}
		
		/// <summary>
		/// Gets or sets the number of characters selected in the editable portion of the control.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets the number of characters selected in the editable portion of the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionLength
		{
			get { return m_TextBox.SelectionLength; }
			set { m_TextBox.SelectionLength = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating the currently selected text in the control.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets a value indicating the currently selected text in the control.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string SelectedText
		{
			get {return m_TextBox.SelectedText;}
			set
			{
				try
				{
					m_TextBox.SelectedText = value;
				}
				catch (Exception e)
				{
					throw e;
				}
			}
		}
		
		/// <summary>
		/// Gets or sets whether and when the combo button is shown.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets whether and when the combo button is shown.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(true)]
		[DefaultValue(ShowButton.ShowButtonAlways)]
		public ShowButton ShowButton
		{
			get { return ShowControlButtons; }
			set
			{	
				if (!Enum.IsDefined(typeof(ShowButton), value))
					throw new InvalidEnumArgumentException("ShowButton", (int)value, typeof(ShowButton));

				ShowControlButtons = value; 
			}
		}
		
		/// <summary>
		/// Gets or sets the style object associated with the text box control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Category("Appearance")]
		[Description("Gets or sets the style object associated with the text box control.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiComboBoxStyles Styles
		{
			get { return m_Styles; }
			set
			{
				// Null or the same instance is ignored. A new collection runs OnStylesCreated at
				// once so handlers and layout follow it, then gets its event handlers attached.
				if ((value == null)||(m_Styles == value)) return;

				m_Styles = value;
				
				OnStylesCreated(this, new UiControlStyleEventArgs(null, DrawState.Normal));
				m_Styles.StylesCreated += new UiControlStyleEventHandler(OnStylesCreated);
				m_Styles.StyleChanged += new UiControlStyleEventHandler(OnControlStyleChanged);
				
				if (StyleManager != null) ApplyStyleManager();
			}
		}

		/// <summary>
		/// Gets or sets how text is aligned in a TextBox control.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets how text is aligned in a TextBox control.")]
		[DefaultValue(HorizontalAlignment.Left)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public HorizontalAlignment TextAlign
		{
			get
			{
				if (m_Styles.BackgroundStyle.TryMeAsUniformStyle(DrawState.Normal))
				{
					UiStyle style = m_Styles.BackgroundStyle.Normal;
					StringAlignment stringAlignment = ButtonPainter.TextAlignToStringAlignment(style.TextFormat.TextAlignment);
					return ButtonPainter.StringAlignToHorizontalAlignment(stringAlignment);
				}
				else
					return m_TextBox.TextAlign;
			}
			set 
			{	
				if (!Enum.IsDefined(typeof(HorizontalAlignment), value))
					throw new InvalidEnumArgumentException("TextAlign", (int)value, typeof(HorizontalAlignment));

				// Setting the edit box alignment also writes the style alignment, converted for
				// the effective right-to-left setting.
				if (m_TextBox.TextAlign != value) 
				{
					m_TextBox.TextAlign = value;
					RightToLeft rtl = ButtonPainter.GetEffectiveRightToLeft(this);
					m_Styles.BackgroundStyle.Normal.TextFormat.TextAlignment = 
						ButtonPainter.HorizontalToTextAlignment(value, rtl);
				}
			}
		}

		/// <summary>
		/// Gets the length of the text in the control.
		/// </summary>
		[Browsable(false)]
		public int TextLength { get { return m_TextBox.TextLength; } }

		/// <summary>
		/// Sets or returns the masked text for the control.
		/// </summary>
		[Category("Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Bindable(true)]
		[Description("Sets or returns the masked text for the control.")]
		public string Value
		{
			get { return m_TextBox.ClippedText; }
			set
			{
				m_TextBox.ClippedText = value;
				if (DesignMode || (!Focused)) Invalidate();
			}
		}

		/// <summary>
		/// Indicates if lines are automatically word-wrapped for multi-line controls.
		/// </summary>
		[Category("Behavior")]
		[Description("Indicates if lines are automatically word-wrapped for multi-line controls.")]
		[DefaultValue(true)]
		public bool WordWrap
		{
			get { return m_TextBox.WordWrap; }
			set
			{
				m_TextBox.WordWrap = value;
				Invalidate();
			}
		}

		#region Mask Edit Property

		/// <summary>
		/// Determines whether or not the prompt character is a valid input character.
		/// </summary>
		[Category("Mask edit")]
		[Description("Determines whether or not the prompt character is a valid input character.")]
		[DefaultValue(false)]
		public bool AllowPrompt
		{
			get { return m_TextBox.PromptAllowsInput; }
			set
			{
				m_TextBox.PromptAllowsInput = value;
			}
		}

		/// <summary>
		/// Determines the input mask for the control.
		/// </summary>
		[Category("Mask edit")]
		[Description("Determines the input mask for the control.")]
		[DefaultValue("")]
		public string Mask
		{
			get { return m_TextBox.Mask; }
			set
			{
				if (m_TextBox.Mask == value) return;

				m_TextBox.Mask = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Determines whether or not the next control in the tab order receives the focus as soon as the Text property of the control is filled with valid data. 
		/// The Mask property determines whether the values in the Text property are valid. 
		/// </summary>
		[Category("Mask edit")]
		[Description("Determines whether or not the next control in the tab order receives the focus as soon as the Text property of the control is filled with valid data. The Mask property determines whether the values in the Text property are valid.")]
		[DefaultValue(false)]
		public bool AutoTab
		{
			get { return m_TextBox.AutoAdvance; }
			set 
			{
				m_TextBox.AutoAdvance = value;
			}
		}

		/// <summary>
		/// Determines whether to include or exclude the literal characters in the input mask when doing a cut or copy command. 
		/// </summary>
		[Category("Mask edit")]
		[Description("Determines whether to include or exclude the literal characters in the input mask when doing a cut or copy command.")]
		[DefaultValue(MaskEditClipMode.ExcludeLiterals)]
		public MaskEditClipMode ClipMode
		{
			get { return m_TextBox.ClipMode; }
			set
			{				
				if (!Enum.IsDefined(typeof(MaskEditClipMode), value))
					throw new InvalidEnumArgumentException("MaskEditClipMode", (int)value, typeof(MaskEditClipMode));

				m_TextBox.ClipMode = value;
			}
		}

		/// <summary>
		/// Determines whether to hide or show the prompt character in the input mask.
		/// </summary>
		[Category("Mask edit")]
		[Description("Determines whether to hide or show the prompt character in the input mask.")]
		[DefaultValue(MaskEditShowPrompt.ShowPromptFocused)]
		public MaskEditShowPrompt ShowPrompt
		{
			get {return m_TextBox.ShowPrompt;}
			set
			{
				if (!Enum.IsDefined(typeof(MaskEditShowPrompt), value))
					throw new InvalidEnumArgumentException("MaskEditShowPrompt", (int)value,typeof(MaskEditShowPrompt));

				if (m_TextBox.ShowPrompt == value) return;

				m_TextBox.ShowPrompt = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Sets or returns the character used to prompt a user for input. 
		/// </summary>
		[Category("Mask edit")]
		[Description("Sets or returns the character used to prompt a user for input.")]
		[DefaultValue('_')]
		public char PromptChar
		{
			get {return m_TextBox.PromptChar;}
			set
			{
				if (m_TextBox.PromptChar == value) return;

				m_TextBox.PromptChar = value;
				Invalidate();
			}
		}

		#endregion
		#endregion

		#region Public Methods

		/// <summary>
		/// Copies the current selection in the control to the Clipboard.
		/// </summary>
		[Description("Copies the current selection in the control to the Clipboard.")]
		public void Copy()
		{
			m_TextBox.CopySelection();
		}

		/// <summary>
		/// Replaces the current selection in the control with the contents of the Clipboard.
		/// </summary>
		[Description("Replaces the current selection in the control with the contents of the Clipboard.")]
		public void Paste()
		{
			m_TextBox.PasteSelection();
		}

		/// <summary>
		/// Moves the current selection in the control to the Clipboard.
		/// </summary>
		[Description("Moves the current selection in the control to the Clipboard.")]
		public void Cut()
		{
			m_TextBox.CutSelection();
		}

		/// <summary>
		/// Clears all text from the control control.
		/// </summary>
		[Description("Clears all text from the control control.")]
		public void Clear()
		{
			this.m_TextBox.ClearText(); Refresh();
		}

		#endregion

		#region Overided Properties

		/// <summary>
		/// Gets or sets whether the text box will resize to fit the height of the contained text.
		/// </summary>
		public override bool AutoSize
		{
			get	{return m_AutoSize;}
			set
			{
				m_AutoSize = value;
				if (Initializing) return;

				// Multiline always keeps the base auto-size off. The setting is only stored here,
				// and is reapplied by OnInit or when Multiline is turned off.
				if (!Multiline) base.AutoSize = value;
			}
		}

		/// <summary>
		/// Gets or sets the background color for the control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get
			{
				// Transparency reports Transparent. Otherwise the uniform Normal style colour is
				// used, falling back to the edit box colour when the style has none.
				if (UseTransparency)
					return Color.Transparent;

				if (m_Styles == null) return m_TextBox.BackColor;

				UiControlStyle style = m_Styles.BackgroundStyle;
				if (!(style.TryMeAsUniformStyle(DrawState.Normal) && style.Normal.BackColor != Color.Empty))
					return m_TextBox.BackColor;

				return style.Normal.BackColor;
			}
			set 
			{	
				try
				{
					// An empty colour resets to the Window colour. Transparent colours are not
					// given to the edit box, which gets Window instead, while the style keeps the
					// requested value.
					if (value == Color.Empty)
					{
						BackColor = SystemColors.Window;
					}
					else
					{				
						if (m_TextBox.BackColor == value) return;

						m_TextBox.BackColor = ButtonPainter.IsTransparentColor(value) ? SystemColors.Window : value;

						UiControlStyle style = m_Styles.BackgroundStyle;
						if (style.Normal.BackColor != value)
						{
							style.Normal.BackColor = value;
							Invalidate();
						}				
						OnBackColorChanged(EventArgs.Empty);
					}
				}
				catch (Exception e)
				{
					throw e;
				}
			}
		}

		/// <summary>
		/// Gets or sets the background image displayed in the control.
		/// </summary>
		public override Image BackgroundImage
		{
			get 
			{
				UiControlStyle style = m_Styles.BackgroundStyle;
				if (!style.TryMeAsUniformStyle(DrawState.Normal))
					return base.BackgroundImage;

				return style.Normal.BackOptions.Image; 
			}
			set  
			{ 
				UiControlStyle style = m_Styles.BackgroundStyle;
				style.Normal.BackOptions.Image = value;
				// A background image makes the control opaque so the image painting covers the
				// whole area.
				SetStyle(ControlStyles.Opaque, value != null); 
				Invalidate();
				OnBackgroundImageChanged(EventArgs.Empty); 
			}
		}

		/// <summary>
		/// Gets or sets the font of the text displayed by the control.
		/// </summary>
		public override Font Font
		{
			get{ return base.Font;}
			set
			{
				// Null resets to DefaultFont. The style font data is updated from the old font
				// before the base font changes, and m_FontChanging stops the style handler from
				// setting Font back.
				if (value == null)
				{
					Font = DefaultFont;
					return;
				}

				if (base.Font != value)
				{					
					if (!m_FontChanging) 
					{
						m_FontChanging = true;
						ButtonPainter.UpdateFontData(m_Styles.BackgroundStyle.Normal.FontData, value, base.Font);
						m_FontChanging = false;
					}					
					base.Font = value;					
					Invalidate();					
					OnFontChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Gets or sets the foreground color of the control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				if (m_Styles == null) return base.ForeColor;

				UiControlStyle style = m_Styles.BackgroundStyle;
				if (!(style.TryMeAsUniformStyle(DrawState.Normal) && style.Normal.ForeColor != Color.Empty))
					return m_TextBox.ForeColor;

				return style.Normal.ForeColor;
			}
			set
			{
				if (value == Color.Empty)
				{
					ForeColor = SystemColors.WindowText;
				}
				else
				{
					if (m_TextBox.ForeColor == value) return;

					m_TextBox.ForeColor = value;

					UiControlStyle style = m_Styles.BackgroundStyle;
					if (style.Normal.ForeColor != value)
					{
						style.Normal.ForeColor = value;
						Invalidate();
					}				
					OnForeColorChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// This property is not relevant for this class.
		/// </summary>
		public override RightToLeft RightToLeft
		{
			get{ return base.RightToLeft;}
			set
			{
				if (base.RightToLeft == value) return;
                
				if (m_TextBox != null)
				{
					m_TextBox.RightToLeft = value;
				}

				base.RightToLeft = value;
			}
		}		

		/// <summary>
		/// Gets or sets the current text in the control.
		/// </summary>
		public override string Text
		{
			get {return m_TextBox.Text;}
			set
			{
				try
				{
					m_TextBox.Text = value;
					// Hint visibility is rechecked only when hint text exists. While focused, the
					// inner edit box shows the change, so no repaint is requested.
					if (m_HintText.Length != 0) CheckHintTextVisible();
					if (DesignMode || (!Focused)) Invalidate();
				}
				catch (Exception e)
				{
					throw e;
				}
			}
		}

		/// <summary>
		/// Sets cursor that is displayed when the mouse pointer is over the control.
		/// </summary>
		public override Cursor Cursor
		{
			get { return base.Cursor; }
			set
			{
				base.Cursor = value;
				m_originalCursor = value;
				// Cursors.Default on the control still gives the edit box an I-beam. The value is
				// also kept so mouse handlers can restore it after a button cursor.
				if (value == Cursors.Default)
					m_TextBox.Cursor = Cursors.IBeam;
				else
					m_TextBox.Cursor = value;
			}
		}

		/// <summary>
		/// OnInit
		/// </summary>
		protected override void OnInit()
		{
			if (Multiline) base.AutoSize = false;
			else base.AutoSize = m_AutoSize;
			base.OnInit();
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Indicates whether the Styles property should be persisted.
		/// </summary>
		[Description("Indicates whether the Styles property should be persisted.")]
		public bool ShouldSerializeStyles()
		{
			return m_Styles.HasSaveFlags();
		}

		/// <summary>
		/// ShouldSerializeHintTextStyle
		/// </summary>
		/// <returns></returns>
		public bool ShouldSerializeHintTextStyle()
		{
			if (m_HintTextStyle == null) return false;
			// A named style or changed flags are persisted. The untouched defaults from
			// AssignHintTextStyle are not.
			return m_HintTextStyle.GetSaveFlags() != 0 || m_HintTextStyle.Name.Length != 0;
		}

		/// <summary>
		/// ShouldSerializeValue
		/// </summary>
		/// <returns></returns>
		public bool ShouldSerializeValue()
		{
			// Only one of Value and Text is persisted: Value when a mask is set, Text when not.
			// Empty content is not persisted.
			return (m_TextBox.Mask.Length > 0 && Value.Length > 0);
		}

		/// <summary>
		/// ShouldSerializeText
		/// </summary>
		/// <returns></returns>
		public bool ShouldSerializeText()
		{
			return (m_TextBox.Mask.Length == 0 && Text.Length > 0);
		}

		#endregion

		/// <summary>
		/// Selects all text in the text box.
		/// </summary>
		[Description("Selects all text in the text box.")]
		public void SelectAll()
		{
            m_TextBox.SelectAll();
		}

		#region Button events

		/// <summary>
		/// Occurs when the user clicks combo button.
		/// </summary>
		[Category("Action")]
		[Description("Occurs when the user clicks combo button.")]
		public event UiControlButtonEventHandler ButtonClick 
		{
			add { ButtonClickEvent += value; }
			remove { ButtonClickEvent -= value; }
		}

		/// <summary>
		/// Raises the ButtonClick event.
		/// </summary>
		/// <param name="e">An UiControlButtonClickEventArgs containing event information.</param>
		protected virtual void OnButtonClick(UiControlButtonEventArgs e)
		{
			// Invoke the delegate
			if (ButtonClickEvent != null) ButtonClickEvent(this, e);
			Invalidate();
		}

		#endregion

		/// <summary>
		/// This member overrides Control.OnPaint.
		/// </summary>
		/// <param name="e">A PaintEventArgs that contains the event data.</param>
		protected override void OnPaint(PaintEventArgs e) 
		{
			if (Initializing) return;
			
			DrawState drawState = Enabled ? DrawState.Normal : DrawState.Disabled;
			if (GetEffectiveFlatStyle() == UiFlatStyle.Flat || GetEffectiveFlatStyle() == UiFlatStyle.Standard || GetEffectiveFlatStyle() == UiFlatStyle.Office2007)
				drawState = BackgroundDrawState;

			// While the hint shows, only the hint box is painted. The background, the caption and
			// the side buttons are all skipped.
			if (HintTextVisible)
			{
				PaintHintText(e.Graphics);
			}
			else
			{
				// Fetch styles
				UiStyle style = ButtonPainter.GetControlStyle(m_Styles.BackgroundStyle, drawState, this, false);

				// Prepare a Region for control
				if (GetEffectiveFlatStyle() != UiFlatStyle.Office2003)
				{
					Region = Drawing.CreateRoundedRegion(ClientRectangle, style);
				}
				else
				{
					Region = new Region(ClientRectangle);
				}

				// Call the draw behaviour class to paint the editor background
				m_EditorDrawer.DrawBackground(e.Graphics, new Rectangle(new Point(0, 0), Size), style, drawState);
								
				// When unfocused, or in the designer, the control draws the caption itself. When
				// focused, the inner edit box shows the live text, so only its frame and font are
				// updated.
				if (DesignMode || (!Focused)) 
				{
					if (PasswordChar == 0)
					{
						if (!Multiline) 
						{
							// A single-line box joins its lines with no separator, then formats
							// the result as a number with the style's custom format before
							// drawing.
							string sLinesText = string.Empty;
							foreach(string l in Lines) { sLinesText += l; }

							sLinesText = ButtonPainter.FormatNumericText(sLinesText, style.TextFormat.CustomFormat);
							ButtonPainter.DrawCaptionText(e.Graphics, m_EditorRectangle, this, style, sLinesText);
						}
						else
						{
							ButtonPainter.DrawControlCaption(e.Graphics, m_EditorRectangle, this, style);
						}
					}
					else
					{
						// The password mask is drawn one PasswordChar per character of Text, so an
						// unfocused box shows the length but not the content. For example, Text
						// "abc" with '*' draws "***".
						string sTempText = new string(PasswordChar, Text.Length);
						ButtonPainter.DrawCaptionText(e.Graphics, m_EditorRectangle, this, style, sTempText);
					}
				}
				else
				{		
					// Position the textbox					
					ButtonPainter.DrawEditorBackground(e.Graphics, this, EditorRectangle, Rectangle.Empty, style);			

					// Draw border
					if (GetEffectiveFlatStyle() == UiFlatStyle.System && Buttons.Count > 0)
					{
						// If render flat and background image exist we must draw 1 px border
						// around edit buttons
						if ((style.BackOptions.Image != null) || UseTransparency)
						{
							Pen pen = GDICache.GetPen(style.BackColor, 1);
							foreach(UiControlButton button in Buttons)
							{
								e.Graphics.DrawRectangle(pen, new Rectangle(button.Bounds.Location, new Size(button.Bounds.Width - 1, button.Bounds.Height - 1)));
							}
							GDICache.ReleasePen(pen);
						}					
					}

					ButtonPainter.ApplyTextBoxStyle(m_TextBox, style);

					//Hide text box borders
					Pen backPen = GDICache.GetPen(m_TextBox.BackColor, 1);

					// These two lines are drawn in the edit box's back colour along its top and
					// left edges, one pixel outside it, so the edge of the inner box blends into
					// the frame.
					e.Graphics.DrawLine(backPen, m_TextBox.Left - 1, m_TextBox.Top - 1,
						m_TextBox.Width + 1, m_TextBox.Top - 1);

					e.Graphics.DrawLine(backPen, m_TextBox.Left - 1, m_TextBox.Top - 1,
						m_TextBox.Left - 1, m_TextBox.Height + 1);

					GDICache.ReleasePen(backPen);

					// The previous cached font is released before a new one is fetched on every
					// focused paint, so only one FontRef is held at a time. Dispose releases
					// whatever is left.
					if (m_FontRef != null)
					{
						GDICache.ReleaseFont(m_FontRef);
						m_FontRef = null;
					}
					m_FontRef = GDICache.GetFont(style.FontData);
					if (m_FontRef != null)
					{
						m_TextBox.Font = m_FontRef.Font;
					}
					else
					{		
						m_TextBox.Font = Font;
					}
				}

				// The resolved style is disposed after use, as PaintButtons does for its
				// per-button styles.
				ButtonPainter.DisposeStyle(style);

				//to the combo button
				if (Buttons.Count > 0)
				{
					if (this.ShowButton == ShowButton.ShowButtonAlways ||
						(Focused && this.ShowButton == ShowButton.ShowButtonFocused))
					{
						PaintButtons(e.Graphics, drawState);
					}
				}
			}
			// The first paint after the hint is hidden puts the inner edit box back at its visible
			// position, but only when focused. Until then it may still sit off-screen where
			// CheckHintTextVisible parked it.
			if (m_bPosEditNeedInit)
			{
				m_bPosEditNeedInit = false;
				if (Focused)
				{
					m_TextBox.Location = m_PosEditShow;
				}

			}
			base.OnPaint(e);
		}


		#region Function onFocus, LostFocus, Layout 

		/// <summary>
		/// This parameter makes the same as DrawState, but determines background 
		/// states regardles flat style.
		/// </summary>
		protected internal override DrawState BackgroundDrawState
		{
			get
			{
				UiFlatStyle flatStyle = GetEffectiveFlatStyle();
				// Flat, PopUp and UltraFlat backgrounds show only Normal or Disabled, whatever the
				// hover or focus state. Other styles defer to the base rule.
				if (flatStyle == UiFlatStyle.Flat || flatStyle == UiFlatStyle.Popup || flatStyle == UiFlatStyle.System)
				{
					if (!Enabled) return DrawState.Disabled;
					return DrawState.Normal;
				}
				return base.BackgroundDrawState;
			}
		}

		/// <summary>
		/// ProcessDialogKey
		/// </summary>
		/// <param name="keyData"></param>
		/// <returns></returns>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			// Keys the base class handles are reported as handled. Arrow keys are then returned
			// unhandled so the inner edit box can move the caret instead of moving focus.
			bool			drawText = base.ProcessDialogKey(keyData);
			if (drawText) return drawText;

			Keys key			 = keyData;
			switch (key)
			{		
				case Keys.Up:
				case Keys.Down:
				case Keys.Left:
				case Keys.Right:
					return false;
			}
			base.ProcessDialogKey(keyData); return false;			
		}


		/// <summary>
		/// OnMouseDown
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);
			bool GotFocusByMouseDown=false; 
			// Focus is taken before the button hit test, so a click on a side button also focuses
			// the control. If focus was gained this way, Click is raised after the base handler
			// has run.
			if (!Focused)
			{
				Focus();
				GotFocusByMouseDown=true;
			}

			if (e.Button == MouseButtons.Left)
			{
				foreach(UiControlButton button in Buttons)
				{				
					if (button.Bounds.Contains(pt))
					{
						// For spin buttons the lower half tracks its pressed state in hotDrawState
						// and everything else in normalDrawState. OnMouseUp resets both from
						// Focused back to Normal.
						SpinButton spinButton = button.HitTestSpinButton(pt);

						// Redraw buttons
						if (spinButton == SpinButton.LowerButton)
							button.hotDrawState = DrawState.Focused;
						else
							button.normalDrawState = DrawState.Focused;

						OnButtonClickEvent(button, spinButton);
					}
					else
					{
						button.normalDrawState = DrawState.Normal;
						button.hotDrawState = DrawState.Normal;
					}
				}
				Invalidate();					

			}

			base.OnMouseDown (e);

			if (GotFocusByMouseDown)
			{
				OnClick(EventArgs.Empty);
			}
		}

		/// <summary>
		/// OnMouseMove
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);

			bool cursorIsSet = false;

			// Only a button with a cursor other than Default replaces the control cursor. Leaving
			// every button restores the cursor last set through the Cursor property.
			foreach(UiControlButton button in Buttons)
			{
				if (button.Bounds.Contains(pt))
				{
					if (button.Cursor != Cursors.Default)
					{
						cursorIsSet = true;
						base.Cursor = button.Cursor;
					}

					if (button.HitTestSpinButton(pt) == SpinButton.LowerButton)
					{
						// Invalidate runs only when the hot part actually changes, so plain mouse
						// movement does not trigger a repaint each time.
						if (button.hotDrawState != DrawState.Hot) Invalidate();

						button.hotDrawState = DrawState.Hot;
						button.normalDrawState = DrawState.Normal;
					}
					else
					{
						if (button.normalDrawState != DrawState.Hot) Invalidate();

						button.hotDrawState = DrawState.Normal;
						button.normalDrawState = DrawState.Hot;
					}
					
				}
				else
				{
					if (button.normalDrawState == DrawState.Hot ||
						button.hotDrawState == DrawState.Hot)
						Invalidate();
					
					button.normalDrawState = DrawState.Normal;
					button.hotDrawState = DrawState.Normal;
				}
			}


			if (!cursorIsSet && base.Cursor != m_originalCursor)
				base.Cursor = m_originalCursor;
			
			// The DrawState setter turns Hot into Focused while focused and into Disabled while
			// disabled.
			DrawState = DrawState.Hot;
			base.OnMouseMove (e);
		}

		/// <summary>
		/// OnMouseUp
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			foreach(UiControlButton button in Buttons)
			{	
				if (button.normalDrawState == DrawState.Focused) 
					button.normalDrawState = DrawState.Normal;
				
				if (button.hotDrawState == DrawState.Focused)
					button.hotDrawState = DrawState.Normal;
			}

			Invalidate();
			
			base.OnMouseUp (e);
		}

		/// <summary>
		/// OnMouseLeave
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseLeave(EventArgs e)
		{
			foreach(UiControlButton button in Buttons)
			{
				button.normalDrawState = DrawState.Normal;
				button.hotDrawState = DrawState.Normal;
			}

			if (base.Cursor != m_originalCursor)
				base.Cursor = m_originalCursor;
			
			DrawState = DrawState.Normal;
			Invalidate();
			base.OnMouseLeave (e);
		}

		/// <summary>
		/// Lays the edit box out in the editor area: as wide as the area and one line high,
		/// centred, or as high as the area when multi-line. Without the focus, or while the hint
		/// shows, it stands out of sight and the control draws the text.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			if (m_TextBox == null) return;

			Rectangle rc = EditorRectangle;
			m_EditorRectangle = rc;
			int height = m_TextBox.Multiline ? rc.Height : Math.Min(rc.Height, m_TextBox.PreferredHeight);
			height = Math.Max(1, height);
			m_TextBox.Size = new Size(Math.Max(1, rc.Width), height);
			m_PosEditShow = new Point(rc.Left, rc.Top + (rc.Height - height) / 2);
			m_PosEditHide = new Point(-(ClientRectangle.Width + 5), -(ClientRectangle.Height + 5));
			m_TextBox.Location = (Focused && !m_IsPaitingHintText) ? m_PosEditShow : m_PosEditHide;
		}

		/// <summary>
		/// OnEnter
		/// </summary>
		/// <param name="e"></param>
		protected override void OnGotFocus(EventArgs e)		
		{
			// Focus is handed to the inner edit box and the box is moved to its shown position.
			// With ShowButtonFocused the layout is redone so the buttons appear.
			if (m_TextBox != null)
			{
				m_TextBox.Focus();
			}
			m_TextBox.Location = m_PosEditShow;

			if (this.ShowButton == ShowButton.ShowButtonFocused)
				OnLayout(new LayoutEventArgs(this, "ShowButton"));

			CheckHintTextVisible();

			DrawState = DrawState.Focused;		
			base.OnGotFocus (e);
		}

		/// <summary>
		/// OnLeave
		/// </summary>
		/// <param name="e"></param>
		protected override void OnLostFocus(EventArgs e)
		{
			if (this.ShowButton == ShowButton.ShowButtonFocused)
				OnLayout(new LayoutEventArgs(this, "ShowButton"));

			// Assigning Text back to itself is done for its side effects: it rechecks the hint and
			// invalidates while the control is no longer focused. The edit box is then parked at
			// its hidden position.
			Text = m_TextBox.Text;
			m_TextBox.Location = m_PosEditHide;

			DrawState = DrawState.Normal;
			CheckHintTextVisible();
			
			Invalidate();						
			base.OnLostFocus (e);
		}

		/// <summary>
		/// OnFlatStyleChanged
		/// </summary>
		/// <param name="e"></param>
		protected override void OnFlatStyleChanged(EventArgs e) 
		{
			base.OnFlatStyleChanged (e);
			SetDrawerByFlatStyle();
		}

		/// <summary>
		/// OnParentChanged
		/// </summary>
		/// <param name="e"></param>
		protected override void OnParentChanged(EventArgs e)
		{
			// Outside the designer, parent changes are not passed to the base class.
			if (Site != null && Site.DesignMode) 
			{
				base.OnParentChanged(e);
			}
		}

		/// <summary>
		/// OnKeyDown
		/// </summary>
		/// <param name="e"></param>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);

			foreach(UiControlButton button in Buttons)
			{
				// A button with a Shortcut fires as if clicked, with no spin part. Only the first
				// matching button fires.
				if ((button.Shortcut != Keys.None) && (button.Shortcut == e.KeyData))
				{
					OnButtonClickEvent(button, SpinButton.None);
					break;
				}
			}
		}

		#endregion//Function onFocus, LostFocus

		#region Other Overrides
		
		/// <summary>
		/// ProcessMnemonic
		/// </summary>
		/// <param name="charCode"></param>
		/// <returns></returns>
		protected override bool ProcessMnemonic(char charCode)
		{
			// A mnemonic in the hint text, such as "&Name" matching Alt+N, moves focus here. The
			// hint is drawn with HotkeyPrefix.Show so the underline is visible.
			if (IsMnemonic(charCode, m_HintText))
			{
				this.Focus();
				return true;
			}
            
			return base.ProcessMnemonic (charCode);
		}

		#endregion

        protected override UiControlStylesBase ControlUIStyles
		{
			get { return m_Styles; }
		}

		protected override void OnStyleManagerChanged(EventArgs e)
		{
			if (StyleManager == null)
			{
				if (m_HintTextStyle != null) AssignHintTextStyle();
			}
			else 
			{
				// With a style manager, the hint style inherits from its "Window.HintTextStyle"
				// entry, and unsaved local values are reset first so the inherited ones take
				// effect. Without a manager the built-in hint defaults are reapplied.
				UiStyle style = StyleManager.Styles["Window.HintTextStyle"];
				if (style != null) 
				{
					ButtonPainter.ResetUnsavedProperties(HintTextStyle);
					HintTextStyle.BaseStyle = style;
				}
			}
			base.OnStyleManagerChanged (e);

		}	

		/// <summary>
		/// Releases the resources used by the control.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && m_TextBox != null)
			{
				if (m_FontRef != null)
				{
					GDICache.ReleaseFont(m_FontRef);
					m_FontRef = null;
				}

				m_TextBox.Dispose();
			}

			base.Dispose(disposing);
		}

		#endregion

		#region Overriden Functions

		/// <summary>
		/// Returns whether the control has inputfocus
		/// </summary>
		public override bool Focused
		{
			// The control counts as focused when either the outer control or the inner edit box
			// has focus. Painting, hint visibility and DrawState all depend on this.
			get { return m_TextBox.Focused || base.Focused; }
		}

		/// <summary>
		/// Skin refresh - hover button in edit control needed wihout this function
		/// </summary>
		public override void Refresh()
		{
			// A full layout pass is forced before the repaint so button bounds and the editor
			// rectangle are current.
			OnLayout(new LayoutEventArgs(this, "All"));

			base.Refresh();
		}

		public override string ToString()
		{
			if (Format.Length == 0)
			{
				return Text;
			}

			try
			{
				// Format is wrapped in braces to form a composite format item. For example, Format
				// "0:C" gives "{0:C}". A format that string.Format rejects falls back to Text.
				return string.Format("{" + Format + "}", Value);
			}
			catch (System.FormatException)
			{
				return Text;
			}
		}

		protected override void OnContextMenuChanged(EventArgs e)
		{
			base.OnContextMenuChanged (e);
			if (m_TextBox != null) m_TextBox.ContextMenu = this.ContextMenu;
		}

	
		#endregion	

		#region Private Methods

		/// <summary>
		/// SetDrawerByFlatStyle
		/// </summary>
		private void SetDrawerByFlatStyle()
		{
			switch(GetEffectiveFlatStyle())
			{
				case UiFlatStyle.Office2003:
					// The themed renderer is given the window Handle, so for Office2003 this call
					// creates the control's handle if it does not exist yet.
					m_EditorDrawer = new ThemedSpinRenderer(Handle, GDICache);
					break;
				case UiFlatStyle.Popup:
					m_EditorDrawer = new FlatSpinRenderer(GDICache);
					break;
				case UiFlatStyle.Flat:
					m_EditorDrawer = new PressableSpinButtonPainter(GDICache);
					break;
				case UiFlatStyle.Standard:
					m_EditorDrawer = new BorderedSpinButtonPainter(GDICache);
					break;
				case UiFlatStyle.System:
					m_EditorDrawer = new ArrowGlyphSpinButtonPainter(GDICache);
					break;
				default:
					m_EditorDrawer = new StandardSpinButtonPainter(GDICache);
					break;
			}
		}

		#region Events
		#region Attached to managed styles
		/// <summary>
		/// Called when a property value has changed on a UiStyle that TextBox has a reference to.
		/// </summary>
		private void OnBackgroundStyleChanged(object sender, UiStyleChangedEventArgs e)
		{
			if (m_Styles.BackgroundStyle.TryMeAsUniformStyle(DrawState.Normal))
			{
				UiStyle normal = m_Styles.BackgroundStyle.Normal;
				if (normal == e.Style) 
				{
					// Only changes to the uniform Normal background style are mirrored into the
					// matching control properties. An AlphaLevel other than 255 turns transparency
					// on.
					if ((e.ChangedProperties & StyleProperties.BackColor) != 0)
						BackColor = normal.BackColor;
					if ((e.ChangedProperties & StyleProperties.ForeColor) != 0)
						ForeColor = normal.ForeColor;					
					if ((e.ChangedProperties & StyleProperties.AlphaLevel) != 0)
						UseTransparency = !(normal.BackOptions.AlphaLevel == 255);					
					if ((e.ChangedProperties & StyleProperties.StyleManagerProperties) != 0 ||
						(e.ChangedProperties & StyleProperties.Border) != 0) 
					{
						OnLayout(new LayoutEventArgs(this,"Styles"));
					}

					// m_FontChanging stops the loop between this handler and the Font setter: each
					// one updates the other's font data.
					if ((!m_FontChanging) && (e.ChangedProperties & (StyleProperties.FontFamily | StyleProperties.FontSize | StyleProperties.FontStyle)) != 0)
					{
						m_FontChanging = true;
						Font font = ButtonPainter.CreateFontFromData(normal.FontData, Font);
						if (font != null) Font = font;
						m_FontChanging = false;
					}

					Invalidate();					
				}
			}
		}

		/// <summary>
		/// Called when one of the UiStyles defined here changes
		/// </summary>
		private void OnControlStyleChanged(object sender, UiControlStyleEventArgs e)
		{
			Invalidate();			
		}

		/// <summary>
		/// Called when Styles property has changed.
		/// </summary>
		/// <remarks>
		/// When Styles property is set a new StyleCollection is created.
		/// So we must reassign all delegates
		/// </remarks>
		private void OnStylesCreated(object sender, UiControlStyleEventArgs e)
		{
			// The handlers are attached to the Normal style of each style collection only when it
			// acts as a uniform style. Each new collection needs them attached again.
			if (m_Styles.BackgroundStyle.TryMeAsUniformStyle(DrawState.Normal))
			{
				m_Styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBackgroundStyleChanged);
				UpdateTransparency();
			}

			if (m_Styles.ComboButtonStyle.TryMeAsUniformStyle(DrawState.Normal))
				m_Styles.ComboButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(OnBackgroundStyleChanged);		

			OnLayout(new LayoutEventArgs(this, "Styles"));
			Invalidate();
		}

		#endregion

		#endregion

		#region Button Painting Code

		/// <summary>
		/// This method is called when a button is clicked.
		/// </summary>
		[Description("Generates a Click event for a button.")]
		private void OnButtonClickEvent(UiControlButton btn, SpinButton spinButton)
		{
			// A CheckBox button toggles its Value between 0 and 1. A RadioButton clears every
			// radio button in Buttons, itself included, then sets itself to 1, so at most one
			// stays selected.
			if (btn.ButtonType == ControlButtonType.CheckBox)
				btn.Value = (btn.Value == 0) ? 1 : 0;

			if (btn.ButtonType == ControlButtonType.RadioButton)
			{
				foreach(UiControlButton b in Buttons)
				{
					if (b.ButtonType == ControlButtonType.RadioButton)
						b.Value = 0;
				}
				btn.Value = 1;
			}

			// The value is updated before ButtonClick is raised, so handlers see the new state.
			OnButtonClick(new UiControlButtonEventArgs(btn, spinButton));

			Invalidate();
		}

		private DrawState DrawState
		{
			get {return m_DrawState;}
			set
			{
				//This sets the internal state value for the 
				//current button from Enabled and Focused.
				if (!Enabled) value = DrawState.Disabled;
				else if (Focused) value =  DrawState.Focused;
				if (m_DrawState == value) return;

				//Ok, at this point the requested state is different
				m_DrawState = value;
				//Re-calculate the editbox size and the button area too
				System.Drawing.Rectangle editorRect = EditorRectangle;
				// OnResize is called only when the editor rectangle has actually changed, so the
				// inner edit box and buttons are repositioned only when needed.
				if (m_EditorRectangle != editorRect)
				{
					m_EditorRectangle = editorRect;
					OnResize(EventArgs.Empty);
				}

				if (ShowButton != ShowButton.ShowButtonNever) Invalidate();
			}
		}

		/// <summary>
		/// Use CellButtonRenderer to draw the button and piont where the button were pressed.
		/// </summary>
		private void PaintButtons(Graphics g, DrawState drawState)
		{
			foreach (UiControlButton button in Buttons)
			{
				System.Drawing.Rectangle rect = GetActualButtonLocation(button);

				// Under Standard all buttons follow the control's draw state. Other styles use
				// each button's own hover or press state.
				DrawState buttonDrawState = 
                    GetEffectiveFlatStyle() == UiFlatStyle.Standard ? drawState : button.normalDrawState;

				UiStyle style = GetStyleForButton(button, buttonDrawState);

				switch(button.ButtonType)
				{
					case ControlButtonType.ComboDown:
						// A ComboDown button is drawn with the arrow painter only when an Up, Left
						// or Right combo button is also present, so all arrows match. Otherwise
						// the spin renderer draws it.
						bool hasArrows = false;
						foreach (UiControlButton b in Buttons)
						{
							if (b.ButtonType == ControlButtonType.ComboLeft ||
								b.ButtonType == ControlButtonType.ComboRight ||
								b.ButtonType == ControlButtonType.ComboUp)
							{
								hasArrows = true;
								break;
							}
						}

						if (hasArrows)
						{
							IScrollBarRenderer ap = ArrowPainter;
							ap.DrawButton(g, rect, style, ArrowGlyph.Down, buttonDrawState);
						}
						else
							m_EditorDrawer.DrawButton(g, rect, style, SpinButton.None, buttonDrawState);
						
						break;
					case ControlButtonType.ComboUp:
					case ControlButtonType.ComboLeft:
					case ControlButtonType.ComboRight:
						IScrollBarRenderer ap2 = ArrowPainter;
						ArrowGlyph arrowGlyph = (button.ButtonType == ControlButtonType.ComboLeft) ?
							ArrowGlyph.Left :
							(button.ButtonType == ControlButtonType.ComboRight) ? ArrowGlyph.Right : ArrowGlyph.Up;
						ap2.DrawButton(g, rect, style, arrowGlyph, buttonDrawState);
						break;
					case ControlButtonType.Button:
					case ControlButtonType.Ellipse:
						ITextBackgroundRenderer bp = ButtonBackgroundRenderer;
						string txt = (button.ButtonType == ControlButtonType.Ellipse) ? "..." : button.Key;
						bp.DrawBackground(g, rect, txt, style, buttonDrawState);
						break;
					case ControlButtonType.Delete:
					case ControlButtonType.OK:
					case ControlButtonType.Plus:
					case ControlButtonType.Minus:
						ITextBackgroundRenderer smallBp = ButtonBackgroundRenderer;
						smallBp.DrawBackground(g, rect, "", style, buttonDrawState);

						if (button.ButtonType == ControlButtonType.Delete)
						{
							ButtonPainter.DrawCrossMark(g, rect, style.ForeColor);
						}
						else if (button.ButtonType == ControlButtonType.OK)
						{
							Rectangle tickRect = DrawingHelpers.AlignImageRectangle(rect, new Size(10, 10), ImageAlignment.MiddleCenter);
							tickRect.Y -= 1;
							DrawingHelpers.DrawCheckMark(g, tickRect, style.ForeColor);
						}
						else if (button.ButtonType == ControlButtonType.Plus)
						{
							ButtonPainter.DrawPlusMark(g, rect, style.ForeColor);
						}
						else if (button.ButtonType == ControlButtonType.Minus)
						{
							ButtonPainter.DrawMinusMark(g, rect, style.ForeColor);
						}
						break;
					case ControlButtonType.SpinButtons:
						// An odd height gives the extra pixel to the lower half. For example,
						// height 21 gives an upper half of 10 and a lower half of 11.
						int halfHeight = rect.Height / 2;
						Rectangle upperRect = new Rectangle(rect.Left, rect.Top, rect.Width, halfHeight);
						Rectangle lowerRect = new Rectangle(rect.Left, rect.Top + halfHeight, rect.Width, halfHeight + (rect.Height % 2));

						m_EditorDrawer.DrawButton(g, upperRect, style, SpinButton.UpperButton, button.normalDrawState);

						// The lower half gets its own style only when its state differs. The first
						// style is disposed before it is replaced so nothing is leaked.
						if (button.normalDrawState != button.hotDrawState)
						{
							ButtonPainter.DisposeStyle(style);
							style = GetStyleForButton(button, button.hotDrawState);
						}

						m_EditorDrawer.DrawButton(g, lowerRect, style, SpinButton.LowerButton, button.hotDrawState);
						break;
					case ControlButtonType.CheckBox:
					case ControlButtonType.RadioButton:
						ICheckBoxRenderer checkRenderer = (button.ButtonType == ControlButtonType.RadioButton) ?
							CheckRadioDrawer : CheckBoxDrawer;
						// Check and radio glyphs are shifted 2 pixels to the right inside the
						// button bounds.
						rect.X += 2;
						CheckState checkState = (button.Value == 0) ? CheckState.Unchecked : CheckState.Checked;
						checkRenderer.DrawCheckBox(g, rect, style, BackColor, checkState, buttonDrawState);
						break;
				}
				ButtonPainter.DisposeStyle(style);
			}
		}

		private UiStyle GetStyleForButton(UiControlButton btn, DrawState buttonDrawState)
		{
			UiStyle style;
			//DetermineButtonStyle
			if (btn.HasStyle())
				style = btn.Style.ResolvedStyle;
			else
				style = ButtonPainter.ResolveDrawStyle(m_Styles.ComboButtonStyle, buttonDrawState, this);

			// Defaults fill in empty values: OffSet becomes MiddleCenter, an empty back colour
			// becomes Control, and an empty fore colour becomes WindowText.
			if (style.ImageAlignment == ImageAlignment.OffSet) style.ImageAlignment = ImageAlignment.MiddleCenter;
			if (style.BackColor == System.Drawing.Color.Empty) style.BackColor = System.Drawing.SystemColors.Control;
			if (style.ForeColor == System.Drawing.Color.Empty) style.ForeColor = System.Drawing.SystemColors.WindowText;

			//Determine the button image
			switch(buttonDrawState)
			{
				// A missing Hot, Down or Disabled image falls back to NormalImage. Focused is the
				// pressed state and uses DownImage.
				case DrawState.Normal:
					style.Image = btn.NormalImage;
					break;
				case DrawState.Hot:
					if (btn.HotImage == null)
						style.Image = btn.NormalImage;
					else
						style.Image = btn.HotImage;
					break;
				case DrawState.Focused:
					if (btn.DownImage == null)
						style.Image = btn.NormalImage;
					else

						style.Image = btn.DownImage;
					break;
				case DrawState.Disabled:
					if (btn.DisabledImage == null)
						style.Image = btn.NormalImage;
					else
						style.Image = btn.DisabledImage;
					break;

			}
			return style;
		}

		private System.Drawing.Rectangle GetActualButtonLocation(UiControlButton btn)
		{
			//Rectangle control for button position
			UiFlatStyle flatStyle = GetEffectiveFlatStyle();
			Rectangle buttonRect = btn.Bounds;

			// Standard and Flat buttons below the top edge are grown 2 pixels in height and moved
			// up 1, and shifted 1 pixel outward toward their side. PopUp buttons are shrunk by 2
			// and moved inward instead.
			if (flatStyle == UiFlatStyle.Standard || flatStyle == UiFlatStyle.Flat)
			{
				if (buttonRect.Top > 0) 
				{
					if (btn.ButtonAlignment == ButtonAlignment.Right)
						return new Rectangle(buttonRect.Left + 1, buttonRect.Top - 1, buttonRect.Width, buttonRect.Height + 2);
					else
						return new Rectangle(buttonRect.Left - 1, buttonRect.Top - 1, buttonRect.Width, buttonRect.Height + 2);
				}
			}

			else if (flatStyle == UiFlatStyle.Popup && buttonRect.Top > 0) 
			{
				if (btn.ButtonAlignment == ButtonAlignment.Right)
					return new Rectangle(buttonRect.Left - 1, buttonRect.Top + 1, buttonRect.Width, buttonRect.Height - 2);
				else
					return new Rectangle(buttonRect.Left + 1, buttonRect.Top + 1, buttonRect.Width, buttonRect.Height - 2);
			}

			return buttonRect;
		}

		/// <summary>
		/// A new renderer instance is returned on every access. ButtonBackgroundRenderer,
		/// CheckBoxDrawer, CheckRadioDrawer and ArrowPainter all behave this way.
		/// </summary>
		private ITextBackgroundRenderer ButtonBackgroundRenderer
		{
			get
			{
				switch(GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Office2003:
						return new ThemedButtonDrawer();
					case UiFlatStyle.Popup:
						return new FlatButtonDrawer();
					case UiFlatStyle.Flat:
						return new StandardButtonDrawer();
					case UiFlatStyle.Standard:
						return new ThemedButtonPainter();
					case UiFlatStyle.System:
						return new FlatButtonPainter();
					default:
						return new ButtonBasePainter();
				}
			}
		}

		private ICheckBoxRenderer CheckBoxDrawer
		{
			get
			{
				switch(GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Office2003:
						return new XpCheckBoxPainter();
					case UiFlatStyle.System:
						return new FlatCheckBoxPainter();
					case UiFlatStyle.Popup:
						return new FlatCheckBoxPainter();
					case UiFlatStyle.Flat:
						return new StatefulCheckBoxRenderer();
					case UiFlatStyle.Standard:
						return new FlatCheckBoxRenderer();
					default:
						return new ContentCheckBoxRenderer();
				}
			}
		}

		private ICheckBoxRenderer CheckRadioDrawer
		{
			get
			{
				switch(GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Office2003:
						return new ThemedRadioPainter();
					case UiFlatStyle.System:
						return new SystemRadioPainter();
					case UiFlatStyle.Popup:
						return new SystemRadioPainter();
					case UiFlatStyle.Flat:
						return new PopupRadioPainter();
					case UiFlatStyle.Standard:
						return new FlatRadioPainter();
					default:
						return new StandardRadioPainter();
				}
			}
		}

		private IScrollBarRenderer ArrowPainter
		{
			get
			{
				switch(GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Office2003:
						return new XPThemeScrollBarRenderer();
					case UiFlatStyle.Popup:
						return new DefaultColorPainter();
					case UiFlatStyle.Flat:
						return new DisabledAwarePainter();
					case UiFlatStyle.Standard:
						return new ClassicPainter();
					case UiFlatStyle.System:
						return new FlatPainter();
					default:
						return new StandardPainter();
				}
			}
		}
		#endregion

		#region HintText

		private bool HintTextVisible
		{
			// The hint shows only when hint text is set, the clipped value is empty (prompt and
			// literal characters do not count), and the control is unfocused.
			get {return m_HintText.Length != 0 && m_TextBox.ClippedText.Length == 0 && !this.Focused;}
		}

		/// <summary>
		/// Returns true only when hint visibility has changed. When the hint appears, the edit box
		/// is moved off-screen so the painted hint is not covered. When it hides, OnResize puts the
		/// box back.
		/// </summary>
		private bool CheckHintTextVisible()
		{
			//Current state
			bool wasPainting = HintTextVisible;

			//Requested state is the same
			if (m_IsPaitingHintText == wasPainting)
				return false;

			//Ok, state changed...
			m_IsPaitingHintText = wasPainting;

			if (m_IsPaitingHintText)
			{
				// The hidden position is computed once, from the first size seen while X is still
				// 0. For example, a 100x21 client area gives (-105, -26).
				if (m_PosEditHide.X == 0)
				{
					m_PosEditHide.X = -(this.ClientRectangle.Width + 5);
					m_PosEditHide.Y = -(this.ClientRectangle.Height + 5);
				}

				m_TextBox.Location = m_PosEditHide;
			}
			else
			{
				OnResize(EventArgs.Empty);
			}
			
			Invalidate();

			return true;
		}

		private void PaintHintText(Graphics g)
		{
			// The getter builds a default style on first use, so this check does not stop
			// painting.
			if (HintTextStyle == null) return;

			//Calculate the whole area for hint text painting
			Rectangle rect = new Rectangle(0, 0, this.Bounds.Width, this.Bounds.Height);

			//Resolve the hint text style
			UiStyle style = HintTextStyle.ResolvedStyle;
			//Draw background
			ButtonPainter.DrawFrameAndGetContent(g, rect, style, GDICache);

			//Get style information object
			UiStyleInfo styleInfo = new UiStyleInfo(style);
			//Determine text painting rect.
			//Take into account the border width
			rect = styleInfo.GetContentRectangle(rect);

			//Determine painting color, font etc
			Color color = style.ForeColor == Color.Empty ? SystemColors.ControlText : style.ForeColor;
			FontRef fntRef = GDICache.GetFont(style.FontData);
			Font font = (fntRef != null)? fntRef.Font : Font;
			SolidBrush br = GDICache.GetSolidBrush(color);
			
			//Determine StringFormat for hint text
			StringFormat sf = ButtonPainter.CreateStringFormat(style, this);

			//This creates tab stob for 4 spaces(no idea why this doesn't work if 
			//there is no tabkey separated words in text...)
			float spByWidth = (g.MeasureString(" ", font).Width * 4.0f);
			sf.SetTabStops(0, new float[]{spByWidth});
			
			sf.HotkeyPrefix = HotkeyPrefix.Show;

			//Draw hint text
			g.DrawString(m_HintText, font, br, rect, sf);

			//Commit resources, comboStyle is always New instance (no harm to destroy it)
			GDICache.ReleaseSolidBrush(br);
			GDICache.ReleaseFont(fntRef);
			style.Dispose();
		}

		private void AssignHintTextStyle()
		{
			// Defaults inherit from the Normal background style, then override the colours and
			// border. ResetSaveFlags marks the defaults as unsaved, so
			// ShouldSerializeHintTextStyle stays false until the user changes something.
			m_HintTextStyle.BaseStyle = m_Styles.BackgroundStyle.Normal;
			m_HintTextStyle.BackColor			  = System.Drawing.Color.Gainsboro;
            m_HintTextStyle.BackOptions.Style     = FillStyle.Gradient;
			m_HintTextStyle.Border.Color = System.Drawing.Color.DarkGray;
            m_HintTextStyle.Border.Style          = DataDynamics.Shared.BorderStyle.InlineFilleted;
            m_HintTextStyle.Border.Width          = 1;
			m_HintTextStyle.ForeColor			  = System.Drawing.Color.Red;
			m_HintTextStyle.ResetSaveFlags();
		}

		private void OnChangeHintTextStyle(object sender, UiStyleChangedEventArgs e)
		{
			if (m_HintText.Length != 0) Invalidate();
		}
		#endregion

		#endregion

		#region TopLabel

		/// <summary>
		/// Held for a form's designer: the text box has no label of its own.
		/// </summary>
		[DefaultValue(false)]
		public bool TopLabel { get; set; }

		#endregion

		#region ICellEditor Implementation
		/// <summary>
		/// Attach this cell editor to a cell.
		/// </summary>
		/// <param name="host">Where to host this cell editor. Providers common routines for every cell editor</param>
		/// <param name="initData">Initial data passed by host on when this cell editor is created. Can be null</param>
		protected internal override void AttachTo(ICellEditorHost host, object initData)
		{
			m_CellHost = host;

			// Modify multiline property if CellStyle has WordWrapping enabled
			if (m_CellHost.CurrentCellStyle != null &&
                m_CellHost.CurrentCellStyle.TextFormat.WordWrap == WordWrapping.Wrap) 
				Multiline = true;

			Name = "UiTextBoxButtonCellEditor";
			
			TabIndex = 0;
			Text = "";
			AutoSize = false;

			base.AttachTo (host, initData);

			// The inner edit box routes key decisions through this editor, so WillProcessKey
			// decides which keys stay in the cell.
			m_TextBox.SetProcessKey(this);

			// notify the event sink that the cell editor is created
			m_CellHost.CellEditorEventsSink.OnCellEditorCreated();
		}

		/// <summary>
		/// Gets the underlying cell data value.
		/// </summary>
		/// <param name="version">Specifies which part(s) of data is needed.</param>
		/// <returns>Underlying data value.</returns>
		protected internal override Value GetData(ValueVersion version)
		{
			return new Value() { V = Value };
		}

		/// <summary>
		/// Sets the underlying cell data value. This method is called before BeginEdit().
		/// </summary>
		/// <param name="data">Data value to be set to the cell editor.</param>
		/// <param name="version">Specifies which part(s) of data is needed.</param>
		protected internal override void SetData(Value data, ValueVersion version)
		{
			string str = string.Empty;		
			if (!data.IsNull())
			{
				// With translation on, the stored value is shown as its display value. A value
				// with no matching item is shown as its plain string. A null cell gives an empty
				// string.
				if (ValueItems != null && ValueItems.Translate == ValueItemsTranslate.Translate)
				{
					ValueItem item = ValueItems.Items.FromDataValue(data.V);
					if (item == null)
					{
						str = data.V.ToString();
					}
					else
					{
						 str = item.DisplayValue.ToString();
					}

				}
				else
				{
					str = data.V.ToString();
				}
			}

			// Without a mask the full Text is set. With a mask the clipped Value is set. Either
			// way the content is selected so typing replaces it.
			if (Mask.Length == 0)
			{
				Text = str;
				SelectAll();
			}
			else
			{
				Value = str;
				SelectAll();
			}
		}

		/// <summary>
		/// Determines whether the key is handled by the cell editor itself.
		/// </summary>
		protected override bool WillProcessKey(Keys keyData)
		{
			bool add = true;

			switch (keyData)
			{
				case Keys.Right:
					// Right at the end of the text, or with everything selected, is left to the
					// grid so the cell moves. Left at the start works the same way.
					if (this.SelectionLength == Text.Length || this.SelectionStart == Text.Length)
						add = false;
					break;
				case Keys.Left:
					if (this.SelectionLength == Text.Length || this.SelectionStart == 0)
						add = false;
					break;
				// Navigation and commit keys always go to the grid. Clear, End, Home and Delete
				// always stay in the editor.
				case Keys.Tab:
				case Keys.Enter:
				case Keys.Escape:
				case Keys.PageDown:
				case Keys.PageUp:
				case Keys.Up:
				case Keys.Down:
				case Keys.BrowserBack:
				case Keys.BrowserForward:
					add = false;
					break;
				case Keys.Clear:
				case Keys.End:
				case Keys.Home:
				case Keys.Delete:
					break;
				default:
					add = base.WillProcessKey(keyData);
					break;
			}	
			return add;
		}       
	
		#endregion ICellEditor Implementation

		/// <summary>
		/// Creates the accessibility object for the control.
		/// </summary>
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new UiTextBoxAccessibility(this);
		}

		// Controls
		private class UiTextBoxAccessibility:System.Windows.Forms.Control.ControlAccessibleObject
		{
			public UiTextBoxAccessibility(UiTextBox textbox ): base(textbox)
			{
			}

			#region	 User Init

			#region User Init Properties

			public override System.Windows.Forms.AccessibleRole Role
			{
				get
				{ 
					return System.Windows.Forms.AccessibleRole.Text;
				}
			}
			
			public override System.Windows.Forms.AccessibleStates State
			{
				get 
				{
					AccessibleStates states = base.State;
					// An invisible owner returns only Invisible, with no focus flags added.
					if (!Owner.Visible) 
					{
						return states | AccessibleStates.Invisible;
					}

					// A password box is reported as Protected, and Value returns an empty string
					// so the text is not exposed.
					if (((UiTextBox)Owner).PasswordChar != (char)0) 
					{
						states |= AccessibleStates.Protected;
					}

					if (((UiTextBox)Owner).ReadOnly) 
					{
						states |= AccessibleStates.ReadOnly;
					}

					if (((UiTextBox)Owner).Focused) 
					{
						return states | AccessibleStates.Focused;
					}
					else
					{
						return states | AccessibleStates.Focusable;
					}
				}
			}

			/// <summary>
			/// Gets a string value that identifies this object's value.
			/// </summary>
			public override string Value
			{
				get
				{
					UiTextBox textBox = Owner as UiTextBox;
					if (textBox.PasswordChar != (char)0) 
					{
						return string.Empty;
					}
					return textBox.Text;
				}
			}

			#endregion

			#endregion
		}
	}
}
