/*
 * Shared behaviour for button, checkbox and radio-button controls. It tracks a DrawState from
 * mouse, Space key and mnemonic input: Normal, Hot under the pointer, and Focused used as the
 * pressed look. Because standard click handling is turned off, the click is raised here when the
 * press is released. It also mirrors TextAlign, BackColor, ForeColor, Font and BackgroundImage
 * into the Normal entry of the first style in ControlUIStyles. Getters prefer the style's value
 * and fall back to the base control's value. An accessibility object reports the role and checked
 * state for each derived kind.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Implements the basic functionality of button, checkbox and radio-button control.
	/// </summary>
	[Description("Implements the basic functionality of button, checkbox and radio-button control.")]
	[ToolboxItem(false)]
	public class UiButtonBase : UiControlBase
	{
		private ContentAlignment _TextAlign = ContentAlignment.MiddleLeft;

		/// <summary>
		/// Focused here means pressed: PressButton sets it, and the drawers show it as a pushed
		/// face.
		/// </summary>
		private DrawState _drawState = DrawState.Normal;
		private char _shortcut = ' ';
		/// <summary>
		/// True while a press that started with the left mouse button is in progress, so mouse-up
		/// ends it; keyboard and mnemonic presses leave it false.
		/// </summary>
		private bool _mouseOut = false;

		/// <summary>
		/// Set while a font is being copied between the control and its style, so the Font setter
		/// and the style-changed handler in UiButton do not feed each other.
		/// </summary>
		internal bool fontUpdating = false;

		#region Constructors

		[Description("Initializes a new instance of the UiButtonBase class.")]
		public UiButtonBase() : base()
		{
			this.SetStyle(ControlStyles.Selectable, true);
			this.SetStyle(ControlStyles.StandardClick, false);
		}

		#endregion

		#region Properties

		[DefaultValue(ContentAlignment.MiddleLeft)]
		[Category("Appearance")]
		[Description("Indicates how the text should be aligned.")]
		public ContentAlignment TextAlign
		{
			get
			{
				// An alignment set in the style wins; Unknown or no style falls back to the stored
				// field.
				UiControlStyle bs = BackgroundStyle;
				if (bs!=null && bs.IsAvailable(DataDynamics.SharpUI.Input.DrawState.Normal))
				{
					if (bs.Normal.TextFormat.TextAlignment==Alignment.Unknown)
					{
						return _TextAlign;
					}
					else
					{
						return ButtonPainter.TextAlignToContentAlignment(bs.Normal.TextFormat.TextAlignment);
					}
				}
				return _TextAlign;
			}

			set
			{
                if ( !Enum.IsDefined(typeof(ContentAlignment), value) )
                {
                    throw new InvalidEnumArgumentException("TextAlign",(int)value,typeof(ContentAlignment));
                }
                // The change check uses the stored field, not the getter, so a value equal to the
                // style's but different from the field is still stored and written through.
                if (_TextAlign!=value)
				{
					_TextAlign=value;
					
					UiControlStyle bs = BackgroundStyle;
					if (bs!=null)
					{
						Alignment ta = ButtonPainter.ContentToTextAlignment(_TextAlign);
						if (ta!=bs.Normal.TextFormat.TextAlignment)
						{
							bs.Normal.TextFormat.TextAlignment=ta;
						}
					}
					
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Indicates whether the TextAlign property should be persisted.
		/// </summary>
		[Description("Indicates whether the TextAlign property should be persisted.")]
		public bool ShouldSerializeTextAlign()
		{
			return _TextAlign!=DefualtTextAlign;
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get
			{
				// A transparent control always reports Color.Transparent, whatever colour is
				// stored.
				if (this.UseTransparency)
				{
					return Color.Transparent;
				}
				else
				{
					UiControlStyle bs = BackgroundStyle;
					if (bs.IsAvailable(DataDynamics.SharpUI.Input.DrawState.Normal) && bs.Normal.BackColor != Color.Empty)
					{
						return bs.Normal.BackColor;
					}
					else
					{
						return base.BackColor;
					}
				}
			}

			set
			{ 
				if (value==Color.Empty)
				{
					// Empty is replaced by SystemColors.Control and goes through this setter once
					// more.
					BackColor=SystemColors.Control;
				}
				else
				{
					base.BackColor=value;
					UiControlStyle bs = BackgroundStyle; 
					if (bs.Normal.BackColor != value)
					{
						bs.Normal.BackColor = value;
						this.Invalidate();
					}
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Image BackgroundImage
		{
			get 
			{ 
				UiControlStyle bs = BackgroundStyle;
				if (!bs.IsAvailable(DrawState.Normal))
				{
					return base.BackgroundImage;
				}
 
				// When a Normal style exists the image lives in its background options, not in the
				// base control.
				return bs.Normal.BackOptions.Image;
			}
			set
			{ 
				UiControlStyle bs = BackgroundStyle;
				bs.Normal.BackOptions.Image = value;
				this.Invalidate();

				// The change event is raised on every set, even when the image is unchanged.
				OnBackgroundImageChanged(new EventArgs());
			}
		}

		public override Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
                if (value==null)
                {
                    // Null becomes the default font through one more pass of this setter.
                    Font = Control.DefaultFont;
                }
                else
                {
                    if (base.Font!=value)
                    {
                        // FontData is updated before base.Font changes, so the old font is still
                        // available as the third argument; this is skipped when the style itself
                        // is driving the change.
                        if (!fontUpdating)
                        {
                            fontUpdating = true;
                            ButtonPainter.UpdateFontData(this.BackgroundStyle.Normal.FontData,value,base.Font);
                            fontUpdating = false;
                        }
                        base.Font = value;
                        Invalidate();
                    }
                }
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor 
		{
			get 
			{
				UiControlStyle bs = BackgroundStyle;
				if (!bs.IsAvailable(DrawState.Normal) || bs.Normal.ForeColor == Color.Empty)
				{
					return base.ForeColor;
				}
				else
				{
					return bs.Normal.ForeColor;
				}
			}
			set
			{
				if (value==Color.Empty)
				{
					ForeColor = SystemColors.ControlText;
				}
				else
				{
					UiControlStyle bs = BackgroundStyle;
					if (bs.Normal.ForeColor != value)
					{
						bs.Normal.ForeColor = value;
						// The change event and repaint happen only when the style's colour
						// actually changes; the base colour is set either way.
						OnForeColorChanged( new System.EventArgs() ); 
						Invalidate();
					}
					base.ForeColor = value;
				}
			}
		}

		public override String Text 
		{
			get 
			{
				return base.Text;
			}
			set 
			{
				string newValue = value;
				if (newValue == base.Text)
					return;
				
				base.Text=newValue;

				// The mnemonic is the character after the first '&', and the loop stops one short
				// of the end so i + 1 stays in range. "&Save" gives 'S'; "Save&" leaves the space.
				_shortcut = ' ';
				if (newValue != null) 
				{
					for (int i = 0; i < newValue.Length - 1; i++) 
					{
                        if (newValue[i] == '&') 
						{
							_shortcut = newValue[i + 1];
							break;
						}
					}
				}

				Invalidate();
			}
		}

		/// <summary>
		/// The default alignment of the text.
		/// </summary>
		protected internal virtual ContentAlignment DefualtTextAlign
		{
			get
			{
				return ContentAlignment.MiddleLeft;
			}
		}

		/// <summary>
		/// The actual background style defined in <c>ControlUIStyles</c>.
		/// </summary>
		protected virtual UiControlStyle BackgroundStyle
		{
			get
			{
				UiControlStylesBase styles = ControlUIStyles;
				if (styles==null)
					return null;
				// Index 0 of the style set is the background style.
				return styles[0]; // Background style
			}
		}
		#endregion

		#region Protected Members

		protected virtual DrawState DrawState
		{
			get
			{
 				return _drawState;
			}
		}

		/// <summary>
		/// Presses the button.
		/// </summary>
		protected virtual void PressButton()
		{
			// Pressing only changes the look; the click waits for OnMouseUpFinished.
			_drawState = DrawState.Focused;
			Invalidate();
		}

		#endregion

		#region Paint Overrides

		protected override void OnPaintBackground(PaintEventArgs e)
		{
            if (BackgroundImage!=null)
            {
                e.Graphics.Clear(this.BackColor);
                return;
            }

            base.OnPaintBackground (e);
		}

		#endregion

		#region Override Event Members

		protected override bool ProcessDialogKey(Keys keyData)
		{ 
			Keys key = keyData;
			switch (key)
			{
				case Keys.Up:
				case Keys.Down:
				case Keys.Right:
				case Keys.Left:
					// Arrow keys go to ProcessBaseDialogKey instead of the usual dialog-key
					// handling.
					return ProcessBaseDialogKey(keyData);
			}
			return base.ProcessDialogKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Space)
			{
				// Space down shows the pressed face, and the matching key-up in OnKeyUp completes
				// the press.
				PressButton();
			}
			
			base.OnKeyDown (e);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp (e);
			
			if (e.KeyCode == Keys.Space)
			{
				OnMouseUpFinished();
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{			
			if (e.Button == MouseButtons.Left)
			{
				if (this.GetStyle( ControlStyles.Selectable ))
				{
					this.Focus();
				}
				PressButton();
				// Marks the press as mouse-started, so OnMouseUp completes it and
				// OnMouseUpFinished skips the click if the pointer is released outside.
				_mouseOut = true;
			}

			base.OnMouseDown (e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			// While the left button is held, dragging off a pressed button drops it to Normal, and
			// dragging back on presses it again.
			if (_drawState == DataDynamics.SharpUI.Input.DrawState.Focused &&
                e.Button == MouseButtons.Left )
			{
				if (!this.ClientRectangle.Contains(e.X, e.Y))
				{
					_drawState = DataDynamics.SharpUI.Input.DrawState.Normal;
					Invalidate();
				}
			}
			else if( _drawState == DataDynamics.SharpUI.Input.DrawState.Normal && 
                e.Button == MouseButtons.Left)
			{
				if (this.ClientRectangle.Contains(e.X, e.Y))
				{
					_drawState = DataDynamics.SharpUI.Input.DrawState.Focused;
					Invalidate();
				}
			}

			base.OnMouseMove (e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left && _mouseOut)
			{
				// OnMouseUpFinished still sees the flag set, so it can skip the click when the
				// pointer is released outside; the flag is cleared only afterwards.
				OnMouseUpFinished();
				_mouseOut = false;
			}

			base.OnMouseUp (e);
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			_drawState = DataDynamics.SharpUI.Input.DrawState.Hot;
			Invalidate();
			base.OnMouseEnter (e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			// Leaving always resets to Normal, even in the middle of a press.
			_drawState = DataDynamics.SharpUI.Input.DrawState.Normal;
			Invalidate();
			base.OnMouseLeave (e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			Invalidate();
			base.OnGotFocus (e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			Invalidate();
			base.OnLostFocus (e);
		}

		/// <summary>
		/// Processes mnemonic character.
		/// </summary>
		/// <param name="charCode"></param>
		/// <returns></returns>
		protected override bool ProcessMnemonic(char charCode) 
		{
			if (Enabled && Control.IsMnemonic(charCode, Text))
			{
				PressButton();
				Invalidate();
				object container = GetContainerControl();
				// No mouse press is pending here, so OnMouseUpFinished raises the click even when
				// the pointer is elsewhere; returning true marks the mnemonic as handled.
				OnMouseUpFinished();
				Invalidate();
				return true;
			}
			return base.ProcessMnemonic(charCode);
		}

		#endregion

		#region Event Helper Methods

		/// <summary>
		/// <c>OnMouseUp()</c> and <c>OnKeyUp()</c> are actually finished up via this method.
		/// </summary>
		private void OnMouseUpFinished()
		{
			// Both rectangles are in screen coordinates. A release over the button clicks and
			// returns to Hot. Off the button, only a keyboard or mnemonic press still clicks, and
			// the state returns to Normal.
			if (RectangleToScreen(ClientRectangle).Contains(MousePosition)) 
			{
				_drawState = DataDynamics.SharpUI.Input.DrawState.Hot;
				OnClick(new System.EventArgs());
			}
			else 
			{
				if (!_mouseOut)
				{
					OnClick(new System.EventArgs());
				}
				_drawState = DataDynamics.SharpUI.Input.DrawState.Normal;
			}	

			Invalidate();
		}

		#endregion

		#region AccessibleObject

        private class ButtonAccessibleObject : Control.ControlAccessibleObject
        {
            public ButtonAccessibleObject(UiButtonBase buttonBase) : base(buttonBase) { }

            public override AccessibleStates State
            {
                get
                {
                    // Checkboxes and radio buttons add the Checked flag only while Checked is
                    // true.
                    if (Owner is UiCheckBox)
                    {
                        switch (((UiCheckBox)Owner).Checked)
                        {
                            case true:
                                return base.State | AccessibleStates.Checked;
                        }
                    }
                    else if (Owner is UiRadioButton)
                    {
                        switch (((UiRadioButton)Owner).Checked)
                        {
                            case true:
                                return base.State | AccessibleStates.Checked;
                        }
                    }
                    return base.State;
                }
            }

            public override AccessibleRole Role
            {
                get
                {
                    if (Owner is UiButton)
                    {
                        return AccessibleRole.PushButton;
                    }
                    else if (Owner is UiCheckBox)
                    {
                        return AccessibleRole.CheckButton;
                    }
                    else if (Owner is UiRadioButton)
                    {
                        return AccessibleRole.RadioButton;
                    }
                    return AccessibleRole.Default;
                }
            }
        }

        protected override AccessibleObject CreateAccessibilityInstance()
        {
            return new ButtonAccessibleObject(this);
        }
        #endregion
	}
}
