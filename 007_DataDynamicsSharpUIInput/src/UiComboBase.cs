using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	using Shared;

	/// <summary>
	/// Basic functionality common to combo box controls.
	/// </summary>
	[ToolboxItem(false)]
	[Description("Implements the basic functionality common to combo box controls.")]
	[DefaultEvent("ButtonClick")]
	public abstract class UiComboBase : UiControlWithButtonBase
	{
		#region fields

		private EventHandler m_buttonClickHandler;
		private EventHandler m_closeUpHandler;
		private EventHandler m_dropDownHandler;
		private DropDownWindowBase m_dropDownWindow;
		private bool m_dropDown;
		private Size m_dropDownSize;
		private DrawState m_buttonState;
		private DrawState m_drawState;
		private LeftRightAlignment m_dropDownAlignment;
		private UiComboBoxStyles m_styles;
		private bool m_updatingFont;
		private ISpinButtonRenderer m_drawManager;
		private bool m_buttonOver;
		private Rectangle m_clipRectangle;
		private Rectangle m_buttonRectangle;

		#endregion

		#region Constructor

		/// <summary>
		/// A combo starts with its drop-down 187 by 157, styles with a list drop-down (a control
		/// with another drop-down sets its own), and the renderer of its flat style.
		/// </summary>
		protected UiComboBase() : base()
		{
			m_dropDownSize = new Size(187, 157);
			UiComboBoxStyles styles = new UiComboBoxStyles();
			styles.DropDownStyles = new UiListBoxStyles();
			BaseStyles = styles;
			AdjustManager();
		}

		~UiComboBase()
		{
			this.Dispose(false);
		}

		#endregion

		#region public properties

		/// <summary>
		/// Gets or sets the alignment of the drop-down window on the combo control.
		/// </summary>
		/// 
		/// <value>The <see cref="LeftRightAlignment"/> value indicating the alignment of the 
		/// drop-down window on the combo control.</value>
		[Category("Behavior")]
		[DefaultValue(LeftRightAlignment.Left)]
		[Description("Gets or sets the alignment of the drop-down window on the combo control.")]
		[Browsable(true)]
		public LeftRightAlignment DropDownAlignment
		{
			get { return m_dropDownAlignment; }
			set
			{
				if (!Enum.IsDefined(typeof(LeftRightAlignment), value))
				{
					throw new InvalidEnumArgumentException("LeftRightAlignment", (int)value, typeof(LeftRightAlignment));
				}

				m_dropDownAlignment = value;
			}
		}

		[Browsable(false)]
		[DefaultValue(false)]
		[Description("Returns true if the control's drop-down window is open.")]
		internal bool IsDropDownOpened
		{
			get { return m_dropDown; }
			set { m_dropDown = value; }
		}

		[Description("Returns or sets size of the control's drop-down window.")]
		[Browsable(false)]
		public virtual Size DropDownSize
		{
			get { return m_dropDownSize; }
			set { m_dropDownSize = value; }
		}

		public bool ShouldSerializeDropDownSize()
		{
			// DropDownSize is serialized only when it differs from 187 × 157; a size of 187 × 157
			// is left out of the designer code.
			return !
				(this.DropDownSize.Width == 187 			// default width
				&& this.DropDownSize.Height == 157);		// default height
		}

		/// <summary>
		/// This property is overriden so that the back color follows the Normal
		/// state of the control's background style.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get
			{
				// While transparency is on, callers always see Transparent, whatever colour the
				// style holds.
				if (this.UseTransparency)
					return Color.Transparent;

				if (m_styles == null)
					return base.BackColor;

				UiControlStyle backgroundStyle = m_styles.BackgroundStyle;
				// Falls back to the control's own colour when the style has no Normal state or
				// leaves its colour as Empty.
				if (!backgroundStyle.IsDrawStateDefined(DrawState.Normal) || backgroundStyle.Normal.BackColor == Color.Empty)
					return base.BackColor;
				return backgroundStyle.Normal.BackColor;
			}
			set
			{
				// Empty is mapped to SystemColors.Window through the property itself, so the style
				// is also updated on the recursive call.
				if (value == Color.Empty)
				{
                    BackColor = SystemColors.Window;
					return;
				}

				base.BackColor = value;
				// This setter writes into BaseStyles, so it expects styles to be assigned already;
				// the getter, by contrast, checks m_styles for null.
				UiControlStyle backgroundStyle = this.BaseStyles.BackgroundStyle;
				// The changed event is raised only when the style value really differs, so the
				// Changed handler that calls back into this setter does not loop.
				if (backgroundStyle.Normal.BackColor != value)
				{
					backgroundStyle.Normal.BackColor = value;
					OnBackColorChanged(EventArgs.Empty);
					Invalidate();
				}
			}
		}

		/// <summary>
		/// this property is required because we want that setting property on
		/// Normal state of the control's background style change the background property
		/// of the control.
		/// </summary>
		public override Image BackgroundImage
		{
			get
			{
				UiControlStyle backgroundStyle = this.BaseStyles.BackgroundStyle;
				if (!backgroundStyle.IsDrawStateDefined(DrawState.Normal))
					return base.BackgroundImage;
				return backgroundStyle.Normal.BackOptions.Image;
			}
			set
			{
				UiControlStyle backgroundStyle = this.BaseStyles.BackgroundStyle;
				// The image is stored in the Normal background style and not in
				// base.BackgroundImage; the getter reads it back from the style when a Normal
				// state exists.
				backgroundStyle.Normal.BackOptions.Image = value;
				Invalidate();
				OnBackgroundImageChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// This property is overriden because combo font style can emedded font
		/// information in its background and foreground style.
		/// </summary>
		public override Font Font
		{
			get { return base.Font; }
			set
			{
				// A null Font is replaced with the default font through a recursive call, so the
				// style's font data is updated on that pass.
				if (value == null)
				{
					Font = Control.DefaultFont;
					return;
				}

				if (base.Font != value)
				{
					// When the change comes from the style handler, the style already holds the
					// new font data and must not be overwritten with it again.
					if (m_updatingFont == false)
					{
						m_updatingFont = true;
						// The old base.Font is passed along with the new font, so UpdateFontData
						// can compare the two.
						ButtonPainter.UpdateFontData(BaseStyles.BackgroundStyle.Normal.FontData, value, base.Font);
						m_updatingFont = false;
					}
					// base.Font is assigned after the style is updated, so that while the style is
					// updated base.Font still holds the previous font.
					base.Font = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// this property is overriden for the same reason as stated in BackColor property
		/// overriding
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get
			{
				if (m_styles == null)
					return base.ForeColor;

				UiControlStyle backgroundStyle = m_styles.BackgroundStyle;
				if (!backgroundStyle.IsDrawStateDefined(DrawState.Normal) || backgroundStyle.Normal.ForeColor == Color.Empty)
					return base.ForeColor;
				return backgroundStyle.Normal.ForeColor;
			}
			set
			{
				// Empty is mapped to SystemColors.WindowText, following the same pattern as
				// BackColor.
				if (value == Color.Empty)
				{
					ForeColor = SystemColors.WindowText;
					return;
				}

				base.ForeColor = value;
				UiControlStyle backgroundStyle = this.BaseStyles.BackgroundStyle;
				if (backgroundStyle.Normal.ForeColor != value)
				{
					backgroundStyle.Normal.ForeColor = value;
					OnForeColorChanged(EventArgs.Empty);
					Invalidate();
				}
			}
		}
		#endregion

		#region public events

		/// <summary>
		/// Occurs when the user clicks combo button.
		/// </summary>
		[Category("Action")]
		[Description("Occurs when the user clicks combo button.")]
		public event EventHandler ButtonClick
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_buttonClickHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_buttonClickHandler -= value; }
		}

		/// <summary>
		/// Occurs when the drop-down window is dismissed and disappears.
		/// </summary>
		[Description("Occurs when the drop-down window is dismissed and disappears.")]
		[Category("Action")]
		public event EventHandler CloseUp
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_closeUpHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_closeUpHandler -= value; }
		}

		/// <summary>
		/// Occurs when the drop-down window is shown.
		/// </summary>
		[Category("Action")]
		[Description("Occurs when the drop-down window is shown.")]
		public event EventHandler DropDown
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_dropDownHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_dropDownHandler -= value; }
		}


		/// <summary>
		/// Opens control's drop down.
		/// </summary>
		[Description("Opens control's drop down.")]
		public abstract void OpenDropDown();

		/// <summary>
		/// Called when the drop-down window is shown.
		/// </summary>
		/// <param name="e">An <see cref="EventArgs"/> containing event data.</param>
		protected virtual void OnDropDown(EventArgs e)
		{
			// The open flag is set before handlers run, so they already see the control as dropped
			// down.
			m_dropDown = true;
			// The button state is fixed when the drop-down opens; mouse-move and mouse-enter do
			// not change it while it stays open.
			m_buttonState = this.ButtonDrawState;

			EventHandler handler = m_dropDownHandler;
			if (handler != null)
				handler(this, e);
		}

		/// <summary>
		/// Close and clean the drop down window.
		/// </summary>
		[Description("Close and clean the drop down window.")]
		public virtual void CloseDropDown()
		{
			// The method returns early only when there is no window and the control is not flagged
			// as open; either one alone is enough to continue.
			if (m_dropDownWindow == null && !IsDropDownOpened)
				return;

			try
			{
				// The flag is cleared before focus returns to the combo, so focus handlers running
				// during Focus() see the drop-down as closed.
				IsDropDownOpened = false;
				this.Focus();
				// The window's current size is kept so the next open can reuse a size the user may
				// have changed.
				if (m_dropDownWindow != null)
				{
					m_dropDownSize = m_dropDownWindow.Bounds.Size;
					m_dropDownWindow.Close();
					m_dropDownWindow = null;
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
			// CloseUp is raised only after the window is closed and the reference is cleared.
			OnCloseUp(new EventArgs());
		}

		/// <summary>
		/// If the user press the escape key then on this event list box
		/// should be undo its value to its previous value.this method
		/// override in the DropDownListbox Class
		/// </summary>
		protected virtual void Undo()
		{
		}

		/// <summary>
		/// Processes the keys that toggle or close the drop down.
		/// </summary>
		/// <param name="keyData"></param>
		/// <returns></returns>
		internal bool ProcessComboKey(Keys keyData)
		{
			// Alt+Down and F4 toggle the drop-down the same way a button click does, including
			// raising ButtonClick.
			if (keyData == (Keys.Down | Keys.Alt) || keyData == Keys.F4)
			{
				OnButtonClick(EventArgs.Empty);
				return true;
			}
			switch (keyData)
			{
				case Keys.Tab:
					CloseDropDown();
                    // The drop-down is closed first, then Tab is sent again so focus moves on as
                    // if the drop-down had not taken the key.
                    SendKeys.SendWait("{TAB}");
					return true;
				case Keys.Escape:
					CloseDropDown();
					// Undo runs after closing, so a derived class restores its value with the
					// drop-down already gone.
					Undo();
					return true;
				case Keys.Shift | Keys.Tab:
					CloseDropDown();
					SendKeys.SendWait("+{TAB}");
					return true;
				default:
					break;
			}
			return false;
		}

		/// <summary>
		/// this methos is called to draw the selected text in the combo
		/// </summary>
		/// <param name="g">Graphics in which combo will be drawn</param>
		/// <param name="caption">What to draw</param>
        /// <param name="style">UIStyle to be used.</param>
		protected virtual void DrawComboText(
            Graphics g, string caption, UiStyle style)
		{
			try
			{
				StringFormat drawtextFormat = ButtonPainter.CreateStringFormat(style, this);
				// NoWrap is forced so the caption stays on one line within the editor rectangle,
				// whatever the style specifies.
				if ((drawtextFormat.FormatFlags & StringFormatFlags.NoWrap) == 0)
					drawtextFormat.FormatFlags |= StringFormatFlags.NoWrap;

				Rectangle rect = EditorRectangle;

				SolidBrush brush = this.GDICache.GetSolidBrush(
					style.ForeColor == Color.Empty ? ForeColor : style.ForeColor);

				FontRef fontref = this.GDICache.GetFont(style.FontData);
				// When the cache has no font for the style data, the control's own Font is used.
				Font font = (fontref == null) ? Font : fontref.Font;

				// The dotted focus cue is drawn only while focused with the drop-down closed.
				if (this.Focused && !this.IsDropDownOpened)
				{
					Pen p = this.GDICache.GetPen(style.ForeColor, 1, System.Drawing.Drawing2D.DashStyle.Dot);

					g.DrawString(caption, font, brush, rect, drawtextFormat);

					// draw the cue focus.
					rect.Width -= 1;
					// The width and height are reduced by one pixel because DrawRectangle draws
					// one pixel past the right and bottom edges.
					rect.Height -= 1;

					g.DrawRectangle(p, rect);
					this.GDICache.ReleasePen(p);
				}
				else
				{
					g.DrawString(caption, font, brush, rect, drawtextFormat);
				}
				// The cached font, pen and brush are released after drawing; each Get call here
				// has a matching Release.
				this.GDICache.ReleaseFont(fontref);
				this.GDICache.ReleaseSolidBrush(brush);
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}


		#endregion

		#region class methods

		/// <summary>
		/// this methos is called to either get/set the base style
		/// of the combo box with which it will be draw.
		/// </summary>
		protected virtual UiComboBoxStyles BaseStyles
		{
			// this function set the ui default style of the combo box control.
			// here it simply change the base style member variable.
			set
			{
                // Assigning null or the same collection does nothing, so handlers are not attached
                // twice for the same styles.
                if (value == null || m_styles == value)
                {
                    return;
                }

                m_styles = value;


                // Handlers are attached to the new collection before the style manager is applied,
                // so changes made while the manager is applied reach this control.
                this.attachStyleList();
                this.ApplyStyleManager();

				//generate the event that style has been changed
				OnLayout(new LayoutEventArgs(this, "Styles"));
			}
            get { return m_styles; }
		}

		/// <summary>
		/// This method generates and handles the button click event of the combo button.
		/// </summary>
		/// <param name="e">EventArgs</param>
		protected virtual void OnButtonClick(EventArgs e)
		{
			EventHandler handler = m_buttonClickHandler;
			if (handler != null)
				handler(this, e);

			// Handlers run before the toggle, so they see the state from before the click: open
			// means it is about to close.
			if (m_dropDown)
				CloseDropDown();
			else
				OpenDropDown();
			RefreshButtonOrEditor();
		}

		

		/// <summary>
		/// this method generates and handles the close up event of the
		/// dropdown window
		/// </summary>
		/// <param name="e">EventArgs</param>
		protected virtual void OnCloseUp(EventArgs e)
		{
			m_dropDown = false;

			EventHandler handler = m_closeUpHandler;
			if (handler != null)
				handler(this, e);

			// After closing, the button shows Hot if the cursor is still over it, so it does not
			// flash to Normal while the mouse is on it.
			m_buttonState = (IsCursorOverButton()) ? DrawState.Hot : DrawState.Normal;
			AdjustButtonDrawState();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			// Nothing is painted while Initializing, because the button rectangle and the renderer
			// may not be set up yet.
			if (this.Initializing)
				return;
			
			DrawState drawState = (this.Enabled) ? DrawState.Normal : DrawState.Disabled;

			// The effective flat style decides the draw state: Popup and Delphi use
			// BackgroundDrawState, and Flat uses the hover and focus state for both the background
			// and the button.
			if (GetEffectiveFlatStyle() == UiFlatStyle.Popup || GetEffectiveFlatStyle() == UiFlatStyle.Office2003)
			{
				drawState = this.BackgroundDrawState;
			}

			// if the control is in flat style and having mouse over or focus then change their draw state
			if (GetEffectiveFlatStyle() == UiFlatStyle.Flat)
			{
				drawState = FlatDrawState;
				m_buttonState = drawState;
			}

			UiStyle backgroundStyle = ButtonPainter.GetControlStyle(
				m_styles.BackgroundStyle, drawState, this, false);
			// A style alpha below 255 turns transparency on. Paint never turns it back off; that
			// is done only by the style handlers.
			if (backgroundStyle.BackOptions.AlphaLevel != 255)
				this.UseTransparency = true;

			// m_drawManager is set only by AdjustManager, which runs from OnFlatStyleChanged, so
			// painting depends on that having happened first.
			m_drawManager.DrawBackground(
				e.Graphics,
				new Rectangle(new Point(0, 0), this.Size),
				backgroundStyle,
				drawState);

			// The resolved style is disposed right after drawing, so it must not be kept past this
			// call.
			ButtonPainter.DisposeStyle(backgroundStyle);

			// if the editor in always show mode then 
			if (this.ShowButton == DataDynamics.SharpUI.Input.ShowButton.ShowButtonAlways ||
				(this.ShowButton == DataDynamics.SharpUI.Input.ShowButton.ShowButtonFocused && (this.Focused || this.IsDropDownOpened)))
			{
				// A disabled control always draws a disabled button, whatever state it last
				// tracked.
				drawState = (this.Enabled) ? m_buttonState : DrawState.Disabled;

				UiControlStyle comboButtonStyle = m_styles.ComboButtonStyle;
				UiStyle drawStyle = ButtonPainter.ResolveDrawStyle(
					comboButtonStyle, drawState, this);

				m_drawManager.DrawButton(
					e.Graphics,
					m_buttonRectangle,
					drawStyle,
					SpinButton.None,
					drawState);

				ButtonPainter.DisposeStyle(drawStyle);
			}

			base.OnPaint(e);
		}
		#endregion

		#region user event handling
		/// <summary>
		/// when the visible part of the control is clicked the focusing
		/// should pass to the edit half
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			Point p = new Point(e.X, e.Y);
			if (!this.Focused)
				this.Focus();

			// A click on the button opens the drop-down only while it is closed; a click while it
			// is open does not toggle it from here.
			if (m_buttonRectangle.Contains(p) && !IsDropDownOpened)
			{
				m_buttonState = DrawState.Focused;
				OnButtonClick(EventArgs.Empty);
			}
			base.OnMouseDown(e);
		}

		/// <summary>
		/// when the mouse is move over the combo control then if the mouse
		/// is over to a combo button then show the button
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			// this validation only if the the combo is not shown and no mouse
			// button is pressed so that the combo button will not have any
			// affect when the combo is pop-upped
			if (!m_dropDown && e.Button == MouseButtons.None)
			{
				AdjustButtonDrawState();

				// here we generate the mouse just enter or mouse just exit events
				// of the combo button
				if (m_buttonOver)
				{
					if (!m_buttonRectangle.Contains(e.X, e.Y))
						OnButtonMouseLeave();
				}
				else if (m_buttonRectangle.Contains(e.X, e.Y))
				{
					OnButtonMouseEnter();
				}
			}
			base.OnMouseMove(e);
		}

		/// <summary>
		/// This method changes the state of the combo button by forcing it to be draw
		/// normally.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			// In Delphi and Flat styles the button state is worked out from hover and focus
			// elsewhere, so it is not forced to Hot on release.
			if (GetEffectiveFlatStyle() != UiFlatStyle.Office2003 &&
				GetEffectiveFlatStyle() != UiFlatStyle.Flat)
			{
				m_buttonState = DrawState.Hot;
				Invalidate();
			}
			// The press's capture is let go here, so a drop-down that takes the capture after this
			// keeps it: Mono's Windows Forms releases the pointer after OnMouseUp whoever holds it.
			Capture = false;
			base.OnMouseUp(e);
		}

		/// <summary>
		/// This method handles the MouseEnter event to update the NCPainting
		/// and to update internal state
		/// </summary>
		protected override void OnMouseEnter(EventArgs e)
		{
			if (!m_dropDown)
			{
				AdjustButtonDrawState();
				Invalidate();
			}
			base.OnMouseEnter(e);
		}

		/// <summary>
		/// This method handles the MouseLeave event to update the NCPainting
		/// and to update internal state
		/// </summary>
		protected override void OnMouseLeave(EventArgs e)
		{
			// by right if the mouse leave the datetimecombo then it
			// should not become the normal state but if the drop down
			// window is open then it should be show the state of the
			// combo while opening the drop down window. thats while the
			// second requirement is to check if the button state is not 
			// normal annd the button is popup combo then the state chages
			// of the combo and the datetimecombo becomes normal
			if (!m_dropDown && this.Enabled == true)
				if (!(m_buttonState == DrawState.Normal && m_drawState == DrawState.Normal))
				{
					m_buttonState = DrawState.Normal;
					m_drawState = DrawState.Normal;
					Invalidate();
				}
			base.OnMouseLeave(e);
		}

		#endregion

		#region Control's Virtual Overridden Event Handling Methods
		/// <summary>
		/// this call back method handles the first event that is generated when
		/// any key is been pressed off the keyboard while the datetime combo has
		/// focus. flowing keys are handled if the current state is editing
		/// as well as also when the combo editor is dropped down with the drop down window
		/// </summary>
		/// <param name="keyData">param respond the value of the key pressed and
		/// metakey pressed if any</param>
		/// <returns>true if the key is consumed othewise false</returns>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			// The toggle keys are ignored when the button is never shown, so they fall through to
			// normal dialog key handling.
			if (keyData == (Keys.Down | Keys.Alt) || keyData == Keys.F4)
			{
				if (ShowButton != DataDynamics.SharpUI.Input.ShowButton.ShowButtonNever)
				{
					OnButtonClick(EventArgs.Empty);
					return true;
				}
			}

			// proceesing base class processdialog key first.
			bool result = base.ProcessDialogKey(keyData);

			// return result if base class has handled key.
			if (result)
				return result;

			switch (keyData)
			{
				case Keys.Enter:
					CloseDropDown();
					return base.ProcessDialogKey(keyData);
				case Keys.Escape:
					CloseDropDown();
					return base.ProcessDialogKey(keyData);

				case Keys.Tab:
				case Keys.Shift | Keys.Tab:
					CloseDropDown();
					return base.ProcessDialogKey(keyData);

				// check this keys first if they are avaible in the numerical editor
				// increment and decrement values
				case Keys.Right:
				case Keys.Left:
				case Keys.Up:
				case Keys.Down:
					// Arrow keys are reported as not handled so that derived editors or the
					// focused child can use them, for example to step values.
					return false;
				default:
					break;
			}
			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// updates the button state when the control gets focus
		/// </summary>
		protected override void OnGotFocus(EventArgs e)
		{

			if (!m_dropDown)
				AdjustButtonDrawState();
			// The button state is read again after adjusting, because AdjustButtonDrawState can
			// change m_buttonState in Flat style.
			m_buttonState = this.ButtonDrawState;
			Invalidate();
			base.OnGotFocus(e);
		}

		/// <summary>
		/// updates the button state when the control looses focus
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
			if (!m_dropDown)
				AdjustButtonDrawState();
			m_buttonState = this.ButtonDrawState;
			Invalidate();
			base.OnLostFocus(e);
		}

		/// <summary>
		/// Adapts the child control according to the specified FlatStyle.The style of the dropdown and the style of the dropdown button is changed.
		/// </summary>
		/// <param name="e">An EventArgs that contains the event data.</param>
		protected override void OnFlatStyleChanged(EventArgs e)
		{
			// While Initializing, the layout values cannot be computed yet, but a renderer is
			// still created so that a later paint has one.
			if (!this.Initializing)
			{
				m_buttonRectangle = ButtonRectangle;
				AdjustDrawState(m_drawState);
				m_buttonState = this.ButtonDrawState;
			}

			AdjustManager();
			base.OnFlatStyleChanged(e);
		}

		// <summary>
		// call to ensure the proper cleanup of the resources before
		// control is disposed off.
		// <p><b>Parameters</b></p>
		// <param name='disposing'>true if are disposing unmanaged resources as well.</param>
		// </summary>
		protected override void Dispose(bool disposing)
		{
			// The drop-down window is disposed on both paths, including from the finalizer when
			// disposing is false.
			if (m_dropDownWindow != null)
				m_dropDownWindow.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// called by the control framework when the layout occurs on the combo
		/// box controls and its owner. Call back method calls the base class method
		/// first in case if user do whatnot modify the calculate control size
		/// or position and then its base class sets the position of the drop down
		/// window.
		/// </summary>
		protected override void OnLayout(LayoutEventArgs e)
		{
			// Layout raised only because the parent changed does not change the button geometry,
			// so the rectangle is not recalculated.
			if (!this.Initializing && e.AffectedProperty != "Parent")
			{
				m_buttonRectangle = ButtonRectangle;
			}
			base.OnLayout(e);
		}

		protected override void OnResize(EventArgs e)
		{
			if (!Initializing)
			{
				m_buttonRectangle = ButtonRectangle;
			}
			base.OnResize(e);
		}

		/// <summary>
		/// this method overrides the base class implementation in order to supply
		/// its own draw state i.e only three states.
		/// </summary>
		protected internal override DrawState BackgroundDrawState
		{
			// A disabled control always draws as Disabled, whatever state was last tracked.
			get { return (this.Enabled) ? m_drawState : DrawState.Disabled; }
		}

		protected override UiControlStylesBase ControlUIStyles
		{
			get { return m_styles; }
		}

		#endregion

		#region Control Public Overridden Methods

		/// <summary>
		/// Wraps the base implementation. Refreshes the control drawing
		/// </summary>
		public override void Refresh()
		{
			AdjustDrawState(m_drawState);
			base.Refresh();
		}
		#endregion

		#region Control's internal variables accessability methods
		internal DropDownWindowBase DropDownWindow
		{
			get { return m_dropDownWindow; }
			set
			{
				m_dropDownWindow = value;
				// Hooking Disposed clears the reference when the window is disposed from outside,
				// so CloseDropDown and Dispose do not use a dead window.
				if (m_dropDownWindow != null)
					m_dropDownWindow.Disposed += new EventHandler(DropDownWindowDisposed);
			}
		}

		internal bool IsCursorOverEditor()
		{
			Point mousePos = Cursor.Position;
			// The editor is taken as the full width minus the button width, clamped at zero for a
			// control narrower than its button.
			Size sz = new Size(Math.Max(Width - m_buttonRectangle.Width, 0), Height);
			Rectangle rect = new Rectangle(PointToScreen(new Point(0, 0)), sz);
			if (rect.Contains(mousePos))
				return true;
			else
				return false;
		}

		/// <summary>
		/// returns true if the mouse cursor is over the combo button
		/// </summary>
		internal bool IsCursorOverButton()
		{
			try
			{
				Point mousePos = Cursor.Position;
				Point controlPos = PointToScreen(new Point(0, 0));
				// The button's left offset is added to the control's screen origin, but its top is
				// not, so the button is taken to start at the top of the control.
				controlPos.X += m_buttonRectangle.Left;
				Rectangle buttonRect = new Rectangle(controlPos, m_buttonRectangle.Size);
				if (buttonRect.Contains(mousePos))
					return true;
				else
					return false;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
		#endregion

		#region private methods
		/// <summary>
		/// this method is called to change the state of the combo button
		/// as the mouse has entered the button.
		/// </summary>
		private void OnButtonMouseEnter()
		{
			m_buttonOver = true;
			m_buttonState = DrawState.Hot;
			Invalidate();
		}

		private void OnButtonMouseLeave()
		{
			m_buttonOver = false;
			m_buttonState = DrawState.Normal;
			Invalidate(m_buttonRectangle);
		}

		/// <summary>
		/// this method is called to change the state of the combo to 
		/// as the combo needs to drawn on the name. This method also try
		/// to adjust the state of the combo button while changing the state
		/// of the combo it self.
		/// </summary>
		private DrawState AdjustButtonDrawState()
		{
			// Popup and Standard always yield Normal while enabled; only Flat and Profile respond
			// to hover and the open drop-down.
			DrawState drawState = DrawState.Normal;
			if (!Enabled)
			{
				drawState = DrawState.Disabled;
				m_buttonState = DrawState.Disabled;
			}
			else
				switch (GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Popup:
					case UiFlatStyle.Standard:
						break;
					case UiFlatStyle.Flat:
						if (IsDropDownOpened)
							drawState = DrawState.Focused;
						else if (this.IsCursorInside() || this.Focused)
							drawState = DrawState.Hot;
						m_buttonState = this.ButtonDrawState;
						break;
					case UiFlatStyle.System:
						if (IsDropDownOpened)
							drawState = DrawState.Focused;
						else
						{
							if (IsCursorInside())
								drawState = DrawState.Hot;
						}
						break;
					default:
						drawState = base.BackgroundDrawState;
						break;
				}

			// AdjustDrawState repaints and can call OnResize, so it is called only on an actual
			// change.
			if (drawState != m_drawState)
				AdjustDrawState(drawState);

			return drawState;
		}

		/// <summary>
		/// get the button state on the basis of the currnet state flatStyle and
		/// is_drop down open.
		/// </summary>
		private DrawState ButtonDrawState
		{
			get
			{
				// Flat follows the background state; Standard, Profile and Office2003 keep the
				// tracked state; other styles show Focused while the drop-down is open.
				switch (GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Flat:
						return this.BackgroundDrawState;
					case UiFlatStyle.Standard:
					case UiFlatStyle.System:
					case UiFlatStyle.Office2003:
						return m_buttonState;
				}

				if (IsDropDownOpened)
					return DrawState.Focused;

				return m_buttonState;
			}
		}

		/// <summary>
		/// Gets the draw state of the combo control when it in the flat style.
		/// </summary>
		private DrawState FlatDrawState
		{
			get
			{
				if (IsDropDownOpened)
					return DrawState.Focused;
				if (IsCursorInside() || Focused)
					return DrawState.Hot;
				return DrawState.Normal;
			}
		}

		private void AdjustDrawState(DrawState newDrawState)
		{
			m_drawState = newDrawState;

			Rectangle cliprect = this.EditorRectangle;
			m_buttonRectangle = ButtonRectangle;

			// OnResize is raised only when the editor rectangle has moved or resized, which keeps
			// the two rectangles in step.
			if (m_clipRectangle != cliprect)
			{
				m_clipRectangle = cliprect;
				OnResize(EventArgs.Empty);
			}

			UiFlatStyle fs = GetEffectiveFlatStyle();
			// With the button never shown, Standard and Office2003 skip the repaint, because their
			// look does not depend on the draw state then.
			if (ShowButton == DataDynamics.SharpUI.Input.ShowButton.ShowButtonNever)
			{
				if (fs == UiFlatStyle.Standard || fs == UiFlatStyle.Office2003)
					return;
			}
			Invalidate();
		}

		/// <summary>
		/// this method is called after the combo is created or the flatstyle is changed
		/// </summary>
		private void AdjustManager()
		{
			switch (GetEffectiveFlatStyle())
			{
				case UiFlatStyle.System:
					// The themed renderer needs a window handle, so this call creates the handle
					// if it does not exist yet.
					m_drawManager = new ThemedSpinRenderer(this.Handle, this.GDICache);
					break;
				case UiFlatStyle.Standard:
					m_drawManager = new FlatSpinRenderer(this.GDICache);
					break;
				case UiFlatStyle.Popup:
					m_drawManager = new PressableSpinButtonPainter(this.GDICache);
					break;
				case UiFlatStyle.Flat:
					m_drawManager = new BorderedSpinButtonPainter(this.GDICache);
					break;
				case UiFlatStyle.Office2003:
					m_drawManager = new ArrowGlyphSpinButtonPainter(this.GDICache);
					break;
				default:
					m_drawManager = new StandardSpinButtonPainter(this.GDICache);
					break;
			}
		}

		/// <summary>
		/// this method is called to redraw the control after the combo button was clicked
		/// </summary>
		private void RefreshButtonOrEditor()
		{
			if (GetEffectiveFlatStyle() == UiFlatStyle.Flat && m_buttonState == DrawState.Focused)
			{
				Invalidate();
				return;
			}
			Invalidate();
		}
		#endregion

		#region style and style-collection dependent method and event handlers
		/// <summary>
		/// this method is called when there is a change in the current base style
		/// being applied.
		/// </summary>
		private void UiStyleChange(object sender, UiStyleChangedEventArgs e)
		{
			// Without a Normal state there are no colours or font to copy from the style, so only
			// a repaint is needed.
			if (!BaseStyles.BackgroundStyle.IsDrawStateDefined(DrawState.Normal))
			{
				Invalidate();
				return;
			}

			UiStyle backgroundDrawStyle = BaseStyles.BackgroundStyle.Normal;

			// Color.Empty in the style means "not set", so the control's own colour is left as it
			// is rather than cleared.
			Color clr = backgroundDrawStyle.BackColor;
			if (clr != Color.Empty)
			{
				// Comparing first avoids going through the BackColor setter, which writes the
				// value back into this same style and raises BackColorChanged.
				if (clr != this.BackColor)
					this.BackColor = backgroundDrawStyle.BackColor;
			}

			clr = backgroundDrawStyle.ForeColor;
			if (clr != Color.Empty)
			{
				if (clr != this.ForeColor)
					this.ForeColor = backgroundDrawStyle.ForeColor;
			}

			// Transparency is recomputed only when the transparency part of the style changed, so
			// other style edits keep the current UseTransparency value.
			if ((e.ChangedProperties & StyleProperties.TransparencyModifier) != 0)
				this.UseTransparency = (backgroundDrawStyle.BackOptions.AlphaLevel != 255);

			// m_updatingFont is set both here and in the Font setter, so a font change from the
			// style pushes into Font, and a Font change pushes into the style, without each
			// triggering the other again.
			if ( 
				m_updatingFont == false && 
				(e.ChangedProperties & (					// update the font have to do it carfully
						StyleProperties.FontItalic | 		// because it having color get and set update
						StyleProperties.FontStrike |			// the control style
						StyleProperties.FontUnderline |
						StyleProperties.FontWeight |
						StyleProperties.FontName |
						StyleProperties.FontSize |
						StyleProperties.FontUnit )) != 0)
			{
				// The flag must be raised before this.Font is assigned, because the Font setter
				// writes back into the same FontData this handler is reacting to.
				m_updatingFont = true;
				Font font = ButtonPainter.CreateFontFromData(backgroundDrawStyle.FontData, this.Font);
				// this condition if some one change the font using ButtonPainter class
				// then dont asign the resulted font
				if (font != null)
					this.Font = font;
				// The flag is cleared only on the normal path; if CreateFontFromData or the Font
				// setter throws, it stays set and later font changes from the style are ignored.
				m_updatingFont = false;
			}

			// this condition is just hack that if the layout is not called then it
			// recalculates the textbody and button size
			if (((e.ChangedProperties | (StyleProperties.Padding | StyleProperties.Margin)) != 0) ||
			  ((e.ChangedProperties | (StyleProperties.ContentAlignment | StyleProperties.HorizontalAlignment |
			  StyleProperties.TextAlignment | StyleProperties.VerticalAlignment)) != 0) ||
			  ((e.ChangedProperties | (StyleProperties.WordWrap | StyleProperties.LineAlignment |
			  StyleProperties.Trimming | StyleProperties.FormatFlags)) != 0) ||
			  ((e.ChangedProperties | (StyleProperties.ImageAlign | StyleProperties.ImageAlpha |
			  StyleProperties.ImagePadding | StyleProperties.ImageSpacing)) != 0))
				OnLayout(new LayoutEventArgs(this, "Styles"));

			Invalidate();
		}

		/// <summary>
		/// this method is called whenever there is change in the properties of
		/// the style being used.
		/// </summary>
		private void StyleChanged(object sender, UiControlStyleEventArgs e)
		{
			Invalidate();
		}

		/// <summary>
		/// this method is called whenever the styles of the style collection
		/// being used are created.
		/// </summary>
		private void StyleCreated(object sender, UiControlStyleEventArgs e)
		{
			// Newly created styles need their change handlers; attachStyleList adds handlers again
			// to styles that already had them.
			attachStyleList();
			OnLayout(new LayoutEventArgs(this, "Styles"));
			Invalidate();
		}

		#region private utility methods.
		/// <summary>
		/// this method hooks the change events of the current styles so that
		/// the control is updated whenever they change.
		/// </summary>
		private void attachStyleList()
		{
			if (m_styles == null)
				return;

			// now hook all styles
			if (m_styles.BackgroundStyle.IsDrawStateDefined(DrawState.Normal))
			{
				m_styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(this.UiStyleChange);
				this.UseTransparency = (m_styles.BackgroundStyle.Normal.BackOptions.AlphaLevel != 255);
			}
			if (m_styles.ComboButtonStyle.IsDrawStateDefined(DrawState.Normal))
				m_styles.ComboButtonStyle.Normal.Changed += new UiStyleChangedEventHandler(this.UiStyleChange);

			m_styles.StylesCreated += new UiControlStyleEventHandler(this.StyleCreated);
			m_styles.StyleChanged += new UiControlStyleEventHandler(this.StyleChanged);
		}

		private void DropDownWindowDisposed(object sender, EventArgs e)
		{
			// Mouse capture is released on the window before the reference is dropped.
			if (m_dropDownWindow != null)
				m_dropDownWindow.Capture = false;
			m_dropDownWindow = null;
		}
		#endregion
		#endregion

		#region Control Mandatory Accessiblity Interfaces are here
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new ComboAccessibleObject(this);
		}
		#endregion
	}
}
