namespace DataDynamics.SharpUI.Input {

	#region namespaces used

	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	using DataDynamics.Shared;


	#endregion

	/// <summary>
	/// Represents a Windows control implementing the basic functionality required by
	/// a drop-down or spin-buttons control.
	/// </summary>
	[
	DesignerAttribute(@"DataDynamics.SharpUI.Input.Design.UiControlStylesDesigner"),
	Description("Implements the basic functionality required by controls with combo or spin buttons."), ToolboxItem(false)]
	public class UiControlWithButtonBase : UiControlBase
	{

		#region private members
		/// <summary>
		/// Also used as the initial width of the original size.
		/// </summary>
		private const int BUTTON_WIDTH		= 17; //the width of the combo or spin button in pixels.
		private Size         _originalSize  = new Size(BUTTON_WIDTH, 5);
		private ButtonAlignment _buttonAlignment = ButtonAlignment.Right;
		private ShowButton _showButton			=	ShowButton.ShowButtonAlways;
		#endregion

		/// <summary>
		/// AutoSize, kept in the FixedHeight style, starts on, and the control is as wide as a
		/// combo box.
		/// </summary>
		public UiControlWithButtonBase() : base()
		{
			SetStyle(ControlStyles.FixedHeight, true);
			Width = 121;
		}

		#region Public Control properties
		/// <summary>
		/// Returns or sets whether the control is automatically resized to display its entire contents.
		/// </summary>
		[Category("Behavior"), Browsable(true), Description("Enables automatic resizing based on font size."), DefaultValue(true)]
		public bool AutoSize
		{
			get
			{
				// The FixedHeight style flag is used as the storage for AutoSize.
				return this.GetStyle( ControlStyles.FixedHeight );
			}
			set
			{
				bool old = this.AutoSize;
				// Returning early when the value is unchanged avoids an extra resize.
				if (old == value) return;
				
				SetStyle(ControlStyles.FixedHeight, value );
				this.AdjustSize();
			}
		}

		/// <summary>
		/// Returns or sets whether and when the combo button is shown.
		/// </summary>
		/// <seealso cref="ShowButton"/>
		[Category("Appearance"), DefaultValue(ShowButton.ShowButtonAlways), Browsable(true), Description("Returns or sets whether and when the combo button is shown.")]
		protected ShowButton ShowButton 
		{
			get
			{
				return this._showButton;
			}
			set
			{
				try
				{
					if(!Enum.IsDefined(typeof(ShowButton) ,value))
					{
						throw new System.ComponentModel.InvalidEnumArgumentException("ShowButton", (int)value, typeof(ShowButton));
					}
					if (this._showButton == value) return;

					this._showButton = value;
					// A resize is raised so the content and button layout are recalculated for the
					// new visibility.
					this.OnResize(EventArgs.Empty);
					Invalidate();
				}
				catch(Exception exc)
				{
					throw exc;
				}
			}
		}

		/// <summary>
		/// Determines button's horizontal position.
		/// </summary>
		/// <seealso cref="ButtonAlignment"/>
		[Category("Appearance"), DefaultValue(ButtonAlignment.Right), Description("Determines button's horizontal position.")]
		public ButtonAlignment ButtonAlignment
		{
			get
			{
				return _buttonAlignment;
			}
			set
			{
				if(!Enum.IsDefined(typeof(ButtonAlignment) ,value))
				{
					throw new System.ComponentModel.InvalidEnumArgumentException("ButtonAlignment", (int)value, typeof(ButtonAlignment));
				}
				_buttonAlignment = value;
				// Layout runs AdjustSize before the repaint.
				this.OnLayout(new LayoutEventArgs(this, "ButtonAlignment"));
				this.Refresh();
			}
		}

		public override RightToLeft RightToLeft 
		{
			get
			{
				return base.RightToLeft;
			}
			set
			{
				if (base.RightToLeft == value)
					return;
				base.RightToLeft = value;
				OnLayout(new LayoutEventArgs(this, "RightToLeft"));
			}
		}
		#endregion

		#region protected properties (used in inherited controls too)
		/// <summary>
		/// Returns the rectangle that represents the bounds of a control's combo or spin 
		/// button, taking in concideration whether the drop-down button should be shown.
		/// </summary>
		/// <remarks>Use the <b>ContentRectangle</b> property to get the rectangle that represents a control's content area</remarks>
		protected virtual Rectangle ButtonRectangle
		{
			get
			{
				// A hidden button returns an empty rectangle, so callers subtract no width.
				if(this.ShowButton==ShowButton.ShowButtonNever || 
					(this.ShowButton==ShowButton.ShowButtonFocused && !this.Focused))
					return Rectangle.Empty;

				int borderSize = HasBorders ? 1 : 0;
				Rectangle rect;
				switch (this.GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Flat:
					case UiFlatStyle.Standard:
						// Flat and Standard place the button flush against the client edge, so
						// left alignment uses X = 0.
						rect = new Rectangle(this.ClientRectangle.Width - BUTTON_WIDTH,0, BUTTON_WIDTH, this.ClientRectangle.Height);
						borderSize = 0;
						break;

					case UiFlatStyle.Office2007:
						// Office 2007 insets the button twice the border vertically. With a
						// one-pixel border on a 100 x 20 control this gives (82, 2, 16, 16).
						rect = new Rectangle(this.ClientRectangle.Width - (BUTTON_WIDTH) - borderSize, borderSize*2, BUTTON_WIDTH - borderSize, this.ClientRectangle.Height - (borderSize*4));
						borderSize *= 2;
						break;

					case UiFlatStyle.System:
					case UiFlatStyle.Popup:
						rect = new Rectangle(this.ClientRectangle.Width - (BUTTON_WIDTH) - borderSize, borderSize, BUTTON_WIDTH, this.ClientRectangle.Height - (borderSize * 2));
						break;

					// Other styles take their insets from the resolved style. With no style, the
					// button is placed with a one-pixel border inset.
					default:
					{
						UiStyle styleTmp = this.DesignTimeStyle;
						if (styleTmp == null)
							rect = new Rectangle(this.ClientRectangle.Width - (BUTTON_WIDTH) - borderSize, borderSize, BUTTON_WIDTH, this.ClientRectangle.Height - (borderSize * 2));
						else
						{
							UiStyleInfo info = new UiStyleInfo(styleTmp);
							rect = new Rectangle(this.ClientRectangle.Width - (BUTTON_WIDTH) - info.ContentOffsetRight, info.ContentOffsetTop, BUTTON_WIDTH, this.ClientRectangle.Height - (info.ContentOffsetTop + info.ContentOffsetBottom));
							borderSize = info.ContentOffsetLeft;
							styleTmp.Dispose();
						}
						break;
					}
				}
				// This honors RightToLeft, so a Right alignment may resolve to the left side.
				if (ButtonPainter.ResolveButtonAlignment(this, this.ButtonAlignment) == ButtonAlignment.Left)
				{
					rect.X = borderSize;
				}
				return rect;
			}
		}

		/// <summary>
		/// Returns the rectangle that represents the bounds of a control's content, taking in concideration whether the drop-down
		/// button should be shown and what is its position (left or right).
		/// </summary>
		/// <remarks>Use the <b>EditorRectangle</b> property to get the rectangle that represents a control's editor area</remarks>
		/// <seealso cref="ContentRectangle"/>
		/// <seealso cref="EditorRectangle"/>
		protected override Rectangle ContentRectangle
		{
			get
			{
				// During initialization, styles and layout may not be ready, so the whole client
				// area is returned.
				if (this.Initializing)
					return this.ClientRectangle;

				bool hasBorders = HasBorders;
				Rectangle rect = this.ClientRectangle;
				switch (this.GetEffectiveFlatStyle())
				{
					case UiFlatStyle.Flat:
					case UiFlatStyle.Standard:
					case UiFlatStyle.Popup:
					case UiFlatStyle.System:
						if (hasBorders) rect.Inflate(-1, -1);
						return this.AdjustRectBySpinOrButton(rect);

					case UiFlatStyle.Office2007:
						// Office 2007 borders take two pixels on each side.
						if (hasBorders) rect.Inflate(-2, -2);
						return this.AdjustRectBySpinOrButton(rect);

					// When no style is resolved, the whole client rectangle is returned without
					// removing the button area.
					default:
					{
						UiStyle style = DesignTimeStyle;
						if (style != null)
						{
							UiStyleInfo info = new UiStyleInfo(style);
							rect = info.GetContentRectangle(this.ClientRectangle);
							rect = AdjustRectBySpinOrButton(rect);
							style.Dispose();
						}
						return rect;
					}
				}
			}
		}

		/// <summary>
		/// Returns the rectangle that represents the bounds of a control's editor (text) area, taking in concideration
		/// whether the drop-down button should be shown and what is its position (left or right)
		/// and whether the optional image (graphic) is displayed and what is its position (left or right).
		/// </summary>
		/// <seealso cref="ContentRectangle"/>
		/// <seealso cref="ButtonRectangle"/>
		protected virtual Rectangle EditorRectangle
		{
			get
			{
				//Get the content rectangle
				Rectangle returnValue = this.ContentRectangle;
				// A one-pixel inset from the content area leaves room for the edit control's
				// frame.
				Rectangle textRect = Rectangle.Inflate(returnValue,-1, -1);//The rectangle where the actual edit control is drawn, in the ContentRectangle
				//Get the rectangle where the image is drawn
				Rectangle pictureRect = this.PictureRectangle;
				if(pictureRect!=Rectangle.Empty)
				{
					UiStyle commonStyle = this.DesignTimeStyle;
					ImageAlignment backImageAlign = (commonStyle == null ? ImageAlignment.TopLeft : commonStyle.ImageAlignment);
					// With no style there are no rounded corners to keep the text clear of.
					if(commonStyle != null && ((commonStyle.Corners.RoundedCorners & RoundedCornerFlags.TopLeft)>0 || (commonStyle.Corners.RoundedCorners & RoundedCornerFlags.BottomLeft)>0))
					{
						textRect.Width -= commonStyle.Corners.RadiusX;
						textRect.X += commonStyle.Corners.RadiusX;
					}
					ButtonPainter.DisposeStyle(commonStyle);
					StringAlignment hPicture = ButtonPainter.ImageAlignToStringAlignmentRtl(backImageAlign, this.RightToLeft);
					if(hPicture == StringAlignment.Near)
					{
						// The picture width is capped by the text width so the width never goes
						// negative, and near-aligned images push the text to the right.
						textRect.X += Math.Min(pictureRect.Width, textRect.Width);
						textRect.Width -= Math.Min(pictureRect.Width, textRect.Width);
					}
					else if (hPicture == StringAlignment.Far)
					{
						textRect.Width -= Math.Min(pictureRect.Width, textRect.Width);
					}

				}
				else
				{
					UiStyle commonStyle = this.DesignTimeStyle;
					if(commonStyle != null && ((commonStyle.Corners.RoundedCorners & RoundedCornerFlags.TopLeft)>0 || (commonStyle.Corners.RoundedCorners & RoundedCornerFlags.BottomLeft)>0))
					{
						textRect.Width -= commonStyle.Corners.RadiusX;
						textRect.X += commonStyle.Corners.RadiusX;
					}
					ButtonPainter.DisposeStyle(commonStyle);
				}
				// Clamped so that small controls never yield a negative size.
				textRect.Width = Math.Max(0, textRect.Width);
				textRect.Height = Math.Max(0, textRect.Height);
				return textRect;
			}
		}

		/// <summary>
		/// Returns the rectangle that represents the bounds (area where it is drawn) of a control's image,
		/// taking in concideration whether it should be displayed.
		/// </summary>
		/// <remarks>Use the <b>EditorRectangle</b> property to get the rectangle that represents a control's editor area</remarks>
		/// <seealso cref="ContentRectangle"/>  
		protected virtual Rectangle PictureRectangle
		{
			get
			{
				// A zero picture width means no image is shown, which is the base behavior.
				if (this.PictureSize.Width == 0)
					return Rectangle.Empty;
				Rectangle clientRect = this.ContentRectangle;
				clientRect.Inflate(-1, -1);
				UiStyle commonStyle = DesignTimeStyle;
				ImageAlignment imageAlign = (commonStyle == null ? ImageAlignment.TopLeft : commonStyle.ImageAlignment );
				ButtonPainter.DisposeStyle(commonStyle);
				return ButtonPainter.AlignSizeToImage(clientRect, this.PictureSize, imageAlign, RightToLeft);
			}
		}

		/// <summary>
		/// Returns a value, based on which dimensions, the entire control's contents is drawn.
		/// </summary>
		protected virtual Size PictureSize
		{
			get
			{
				return Size.Empty;
			}
		}

		/// <summary>
		/// A missing style counts as bordered. A zero border width or a None border style counts as
		/// no border.
		/// </summary>
		private bool HasBorders
		{
			get
			{
				UiStyle style = DesignTimeStyle;
				if(style == null)
					return true;
				bool hasBoarders  = true;
				if ((style.Border.Width == 0)||(style.Border.Style == DataDynamics.Shared.BorderStyle.None))
					hasBoarders = false;
				style.Dispose();
				return hasBoarders;
			}
		}

		/// <summary>
		/// Returns the rectangle, that is distributed among the textbox control (within its bounds) and the spinbutton
		/// </summary>
		/// <param name="clientRect"></param>
		/// <returns></returns>
		private Rectangle AdjustRectBySpinOrButton(Rectangle clientRect)
		{
			// By default, the entire content rectangle of the control is taken, so return it.
			if (this.ShowButton != ShowButton.ShowButtonAlways && !(this.ShowButton == ShowButton.ShowButtonFocused && this.Focused))
				return clientRect;

			// When the button should be shown (e.g. when the .ShowButton field is of
			// values Always or Focused (while the control has focus)) the space
			// of the button is taken out of the content rectangle

			Rectangle buttonRect = this.ButtonRectangle;
			if(ButtonPainter.ResolveButtonAlignment(this, this.ButtonAlignment) == ButtonAlignment.Left)
			{
				clientRect.Width -= buttonRect.Width;
				clientRect.X = buttonRect.Right;
			}
			else
			{
				// For right alignment, the width is cut off at the button's left edge rather than
				// reduced by the button's width.
				clientRect.Width = buttonRect.Left - clientRect.Left;
			}

			return clientRect;
		}

		/// <summary>
		/// Design mode always draws as Normal so the designer surface stays static. The order is
		/// disabled, then focused, then hot.
		/// </summary>
		protected internal virtual DrawState BackgroundDrawState 
		{
			get 
			{
				if (DesignMode) 
				{
					return DrawState.Normal;
				}

				if(!this.Enabled) 
				{
					return DrawState.Disabled;
				}

				if(this.Focused) 
				{
					return DrawState.Focused;
				}

				// check if the current cursor is in this cell's rect
				Point mousePos = Cursor.Position;  
				// Compared in screen coordinates because Cursor.Position is a screen point.
				Rectangle bounds = new Rectangle(PointToScreen(new Point(0, 0)), this.Size);
				if(bounds.Contains(mousePos)) 
				{
					return DrawState.Hot;
				} 

				return DrawState.Normal;
			}
		}

		internal bool IsCursorInside()
		{
			try
			{
				Point mousePos = Cursor.Position;  
				Rectangle bounds = new Rectangle(PointToScreen(new Point(0, 0)), this.Size);
				return bounds.Contains(mousePos);
			}
			catch(Exception exc)
			{
				throw exc;
			}

		}
		#endregion
		#region protected properties/methods used for rendering and not only


		protected override void OnLayout(LayoutEventArgs e)
		{
			// Changes to Parent are skipped, presumably because sizing depends on the parent being
			// settled.
			if (!Initializing && e.AffectedProperty != "Parent")
				this.AdjustSize();

			base.OnLayout (e);
		}

		protected override void OnFontChanged(EventArgs e)
		{
			if (!Initializing)
				this.AdjustSize();
			base.OnFontChanged(e);
		}

		/// <summary>
		/// Reinitializes the control and causes it to be redrawn.
		/// </summary>
		public override void Refresh()
		{
			this.AdjustSize();
			base.Refresh();
		}

		/// <summary>
		/// Automatically adjusts the height of the control based on the size of the 
		/// font being used.
		/// </summary>
		/// <returns></returns>
		private int AdjustSize()
		{
			// With AutoSize off, the current height is kept.
			if (!this.AutoSize) return this.Height;

			// The height is at least 15 pixels of text, plus what the border and content insets
			// use. For example, a font height of 13 with 6 pixels of borders gives 21.
			int calcHeight = Math.Max(Font.Height, 15);
			Rectangle editorRect = base.ContentRectangle;
			int spaceUsagedByBorders = ButtonPainter.GetFlatStyleBorderWidth(GetEffectiveFlatStyle()) + (base.Bounds.Height - editorRect.Height);

			// A taller picture can also raise the height.
			this.Height = Math.Max(calcHeight + spaceUsagedByBorders, PictureSize.Height + spaceUsagedByBorders);
			return this.Height;
		}


		/// <summary>
		/// Sizes an inner edit box to the editor area: as wide as the area and one line of its
		/// font high, centred. Gives where the box stands while the control has the focus and,
		/// out of sight, while the control draws the text itself.
		/// </summary>
		internal void PlaceEditor(Control editor, out Point focused, out Point unfocused)
		{
			Rectangle rc = EditorRectangle;
			TextBoxBase textBox = editor as TextBoxBase;
			int lineHeight = (textBox != null) ? textBox.PreferredHeight : editor.Font.Height;
			int height = Math.Max(1, Math.Min(rc.Height, lineHeight));
			editor.Size = new Size(Math.Max(1, rc.Width), height);
			focused = new Point(rc.Left, rc.Top + (rc.Height - height) / 2);
			unfocused = new Point(-(ClientRectangle.Width + 5), focused.Y);
		}

		private UiStyle DesignTimeStyle
		{
			get 
			{
				// The style depends on the draw state, so the result can change with focus and
				// mouse position. Callers dispose the returned style.
				DrawState state = this.BackgroundDrawState;
				UiControlStylesBase styles = ControlUIStyles;
				if(styles == null) return null;//for sure
				return ButtonPainter.ResolveControlStyle(styles[0], state, this, false, PartFlags.All);
			}
		}

		#endregion
	}
}
