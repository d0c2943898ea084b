/*
 * Draws a spin control: a styled background plus an upper and a lower spin button, with hover and
 * press feedback and a repeating step while a button is held down. Two header renderers paint
 * captioned headers, one as a raised two-tone frame and one flat that switches to the raised look
 * when hot. The constructor builds the style set, hooks its events, picks a spin renderer from the
 * effective flat style, splits ButtonRectangle into two button rectangles and creates a repeat
 * timer. A press marks one button Focused, runs one step at once and starts the timer; each tick
 * calls OnUpperButtonClick or OnLowerButtonClick, which subclasses override, until mouse up resets
 * the states and the interval. Style edits flow back into BackColor, ForeColor and Font, and
 * m_IsChangingIndirectly keeps font updates from bouncing between the Font property and the
 * style's font data.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.Drawing.Design ;
using System.Drawing.Drawing2D;
using System.ComponentModel.Design;
using DataDynamics.Shared;
using System.Timers;
using System.Security;
using System.Security.Permissions;

namespace DataDynamics.SharpUI.Input
{
	#region RaisedHeaderPainter

	/// <summary>
	/// Paints a header as a raised frame whose light and dark edges come from the style's back
	/// color, then draws the caption and arrows on top.
	/// </summary>
	internal class RaisedHeaderPainter : IHeaderRenderer
	{
		#region IHeaderRenderer Members

		/// <summary>
		/// When the style has a border, a one-pixel two-tone frame is drawn first and the fill area
		/// is shrunk inside it; with BorderStyle.None the fill covers the whole rectangle.
		/// </summary>
		public void DrawBackground (Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
		{
			if(style.Border.Style != DataDynamics.Shared.BorderStyle.None)
			{
				ButtonPainter.DrawTwoToneBorder (g, rc,
					Color.Empty,
					SystemColors.ControlDark, 
					SystemColors.ControlLightLight,style );
				// Shrinks by one pixel on each side, e.g. (0,0,100,20) becomes (1,1,98,18), so the
				// background fill leaves the frame just drawn intact.
				rc.Inflate (-1, -1);
			}
			
			DataDynamics.Shared.Drawing drawObj = 
				new DataDynamics.Shared.Drawing (ButtonPainter.DefaultGdiCache); 
			UiStyleInfo styleInfo = new UiStyleInfo(style);

			drawObj.DrawBackground (g, style, rc);
		}

		/// <summary>
		/// The frame is drawn before the caption and arrows so the text and glyphs stay visible on
		/// top of it.
		/// </summary>
		public void DrawHeader (Graphics g, Rectangle rc, string s, UiStyle style, 
			HeaderPosition position, DrawState drawState)
		{
			Color col = style.BackColor;

			Color lightColor	 = ControlPaint.LightLight (col);
			// LightLight gives a much lighter shade of the back color, and Light of Dark gives a
			// shade slightly below it; these become the two frame tones.
			Color darkLightColor = ControlPaint.Light (ControlPaint.Dark (col));

			ButtonPainter.DrawTwoToneBorder(g, rc, col, lightColor, darkLightColor, style);
		
			CalendarCellPainter.DrawCaption (g, rc, s, style, ButtonPainter.DefaultGdiCache);
			CalendarCellPainter.DrawHeaderArrows (g, rc, position, style.ForeColor);

		}
		#endregion
	}
	
	#endregion

	#region FlatHeaderPainter

	/// <summary>
	/// Paints a header flat, with a plain fill or a single border, and uses the raised look while
	/// the header is hot.
	/// </summary>
	internal class FlatHeaderPainter : IHeaderRenderer
	{
		#region IHeaderRenderer Members

		public void DrawBackground (Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
		{
			ButtonPainter.DrawFrameAndGetContent(g, rc, style, ButtonPainter.DefaultGdiCache);
		}
		
		public void DrawHeader (Graphics g, Rectangle rc, string s, UiStyle style, 
			HeaderPosition position, DrawState drawState)
		{
			// In the Hot state all drawing goes through a new RaisedHeaderPainter. The caption and
			// arrows below are drawn in both branches.
			if (drawState == DrawState.Hot)
			{
				IHeaderRenderer raisedPainter = new RaisedHeaderPainter();
				raisedPainter.DrawHeader (g, rc, s, style, position, drawState);
			}
			else
			{
				if(style.Border.Style == DataDynamics.Shared.BorderStyle.None)
				{
					
					// The brush is borrowed from the shared GDI cache and handed back with
					// ReleaseSolidBrush instead of being disposed here.
					SolidBrush brush = ButtonPainter.DefaultGdiCache.GetSolidBrush(style.BackColor); 
					g.FillRectangle (brush, rc);
					ButtonPainter.DefaultGdiCache.ReleaseSolidBrush (brush);
				}
				else
					ButtonPainter.DrawSingleBorder(g, rc, style.BackColor, 
						style.Border.Color, style);
	
			}
			CalendarCellPainter.DrawCaption (g, rc, s, style, ButtonPainter.DefaultGdiCache);
			CalendarCellPainter.DrawHeaderArrows (g, rc, position, style.ForeColor);

		}
		#endregion
	}

	#endregion

	#region UiSpinBase

	[ToolboxItem (false)]
	public partial class UiSpinBase : UiControlWithButtonBase
	{
		#region constructor

		/// <summary>
		/// The order matters: m_styles must exist before handlers are attached and before the
		/// renderer is chosen, and the button layout is taken from ButtonRectangle as it stands
		/// now. OnPaint re-splits that layout when ButtonRectangle changes.
		/// </summary>
		public UiSpinBase ()
		{
			// Clears ControlStyles.Selectable. OnMouseDown still calls Focus explicitly when a
			// button area is pressed.
			SetStyle (ControlStyles.Selectable, false);
			m_styles = new UiSpinBoxStyles ();
			m_styles.StylesCreated += new UiControlStyleEventHandler (OnStylesCreated);
			m_styles.StyleChanged += new UiControlStyleEventHandler (OnControlStyleChanged);
			
			AttachStyleHandlers ();
			// Picks the spin renderer for the current flat style. The Standard case reads Handle,
			// which in Windows Forms forces creation of the window handle.
			OnCreateBackgroundStyle ();

			m_lastClick	   = SpinButtonLayout.FromRectangle ( ButtonRectangle );
			m_timer		   = new System.Timers.Timer(DELAY);
			// With SynchronizingObject set to this control, System.Timers raises Elapsed on the
			// control's thread, so timer_Elapsed may touch the control and call the step hooks
			// directly.
			m_timer.SynchronizingObject = this;
			m_timer.Elapsed += new ElapsedEventHandler(timer_Elapsed);
			ShowButton = ShowButton.ShowButtonAlways;
		}
		#endregion
		
		#region public override Color BackColor

		/// <summary>
		/// The getter checks in a fixed order: transparency first, then a missing style set, then a
		/// background style with no Normal state. Only after those does it use the Normal back
		/// color, and only if that color is not Empty; otherwise it returns the base value.
		/// </summary>
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
		public override Color BackColor
		{
			get 
			{ 
				if(UseTransparency)
					return Color.Transparent; 
				if((null == m_styles))
				{
					return base.BackColor;
				}

				UiControlStyle style = m_styles.BackgroundStyle;
				if(!style.Has(DrawState.Normal))
				{
					return base.BackColor;
				}
				if(Color.Empty != style.Normal.BackColor)
				{
					return style.Normal.BackColor;
				}
				return base.BackColor;
			}
			// Color.Empty is turned into SystemColors.Window by a recursive set. Other values go
			// to both the base control and the Normal background style. The change event and
			// repaint are raised only when the style's color actually differs, which stops the
			// round trip through OnStyleChanged from repeating.
			set 
			{ 
                if (value == Color.Empty) BackColor = SystemColors.Window;
                else
                {
                    base.BackColor = value;

                    UiControlStyle style = BaseStyles.BackgroundStyle;
                    if (style.Normal.BackColor != value)
                    {
                        style.Normal.BackColor = value;
                        OnBackColorChanged(EventArgs.Empty);
                        Invalidate();

                    }
                }
			}
		}
		#endregion

		#region public override Image BackgroundImage

		/// <summary>
		/// The image is kept in the background style's Normal back options rather than on the base
		/// control, except that the getter falls back to the base value when there is no Normal
		/// state.
		/// </summary>
		public override System.Drawing.Image BackgroundImage
		{
			get 
			{ 
				UiControlStyle style = BaseStyles.BackgroundStyle;
				if(!style.Has(DrawState.Normal))
				{
					return base.BackgroundImage;
				}
				return style.Normal.BackOptions.Image;
			}
			set 
			{ 
				UiControlStyle style = BaseStyles.BackgroundStyle;
				style.Normal.BackOptions.Image = value;
				Invalidate ();
				OnBackgroundImageChanged (EventArgs.Empty);
			}
		} 
		#endregion

		#region public override Font Font

		/// <summary>
		/// A null font becomes Control.DefaultFont through a recursive set. The flag guard means a
		/// user-set font is written into the style's font data, but a font set from OnStyleChanged,
		/// which raises the flag first, is not written back.
		/// </summary>
		public override Font Font
		{
			get 
			{ 
				return base.Font; 
			}
			set 
			{ 
				if(null == value)
				{
					Font = System.Windows.Forms.Control.DefaultFont;
					return;
				}
				if(Font != value)
				{
					if(!m_IsChangingIndirectly)
					{
						m_IsChangingIndirectly = true;
						ButtonPainter.UpdateFontData (BaseStyles.BackgroundStyle.Normal.FontData, value, Font);
						m_IsChangingIndirectly = false;
					}
					base.Font = value;
					Invalidate ();
				}
			}
		}
		#endregion

		#region public override Color ForeColor

		/// <summary>
		/// Follows the same precedence as BackColor, but has no transparency case; an Empty value
		/// on set becomes SystemColors.WindowText.
		/// </summary>
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
		public override Color ForeColor
		{
			get 
			{ 
				if(null == m_styles)
				{
					return base.ForeColor;
				}
				UiControlStyle style = m_styles.BackgroundStyle;
				if(!style.Has(DrawState.Normal))
				{
					return base.ForeColor;
				}
				if(Color.Empty != style.Normal.ForeColor)
				{
					return style.Normal.ForeColor;
				}
				return base.ForeColor;
			}
			set 
			{
				if(value== Color.Empty)
					ForeColor = SystemColors.WindowText ;
				else
				{
					base.ForeColor = value;

					UiControlStyle style = BaseStyles.BackgroundStyle;
					if(style.Normal.ForeColor != value)
					{
						style.Normal.ForeColor = value;
						OnForeColorChanged (EventArgs.Empty);
						Invalidate ();
					}
			}
		}
		}
		#endregion

		#region protected virtual void OnUpperButtonClick()
		/// <summary>
		/// Step hook for the upper button. It runs once on press and then on every timer tick while
		/// the button stays pressed. It is empty here, so stepping does nothing until a subclass
		/// overrides it.
		/// </summary>
		protected virtual void OnUpperButtonClick()
		{
		}
		#endregion // protected virtual void OnUpperButtonClick()

		#region protected virtual void OnLowerButtonClick()
		/// <summary>
		/// Step hook for the lower button, called like OnUpperButtonClick; empty unless overridden.
		/// </summary>
		protected virtual void OnLowerButtonClick()
		{
		}
		#endregion // protected virtual void OnLowerButtonClick()

		#region Styles

		#region protected virtual UiSpinBoxStyles BaseStyles

		/// <summary>
		/// Setting null or the current instance is ignored. A new style set gets the StylesCreated
		/// and StyleChanged handlers, handlers on its Normal styles, the style manager, and a
		/// layout pass.
		/// </summary>
		protected virtual UiSpinBoxStyles BaseStyles
		{
			get
			{
				return m_styles;
			}
			set
			{
				if((null == value) || (m_styles == value))
				{
					return;
				}

				m_styles = value;
				m_styles.StylesCreated += new UiControlStyleEventHandler(OnStylesCreated);
				m_styles.StyleChanged += new UiControlStyleEventHandler (OnControlStyleChanged);
				
				AttachStyleHandlers ();
				ApplyStyleManager ();
				OnLayout(new LayoutEventArgs(this, "Styles"));
			}
		}
		#endregion

		#region OnPaint

		/// <summary>
		/// Nothing is painted while Initializing. Otherwise the background is drawn across the
		/// whole client area, then the two buttons if ShowButton allows it, then base painting.
		/// </summary>
		protected override void OnPaint (PaintEventArgs e)
		{
			if(Initializing)
			{
				return;
			}

			DrawState drawState = Enabled ? DrawState.Normal : DrawState.Disabled;

			// Fix to make background text boxes appear as disabled
			// This is at direct odds with the way controls are supposed
			// to work. Whatever
			//
			if(GetEffectiveFlatStyle() == UiFlatStyle.System || GetEffectiveFlatStyle() == UiFlatStyle.Flat || GetEffectiveFlatStyle() == UiFlatStyle.Office2007)
			{
				drawState = BackgroundDrawState;
			}
			// Each UiStyle obtained from GetControlStyle or ResolveDrawStyle is passed to
			// DisposeStyle right after it is drawn.
			UiStyle style = ButtonPainter.GetControlStyle (m_styles.BackgroundStyle, drawState, this, false);
			m_backgroundObject.DrawBackground (e.Graphics, 
				new Rectangle(new Point(0, 0), Size), style, drawState);
			ButtonPainter.DisposeStyle (style);

			if(ShowButton == ShowButton.ShowButtonAlways || (ShowButton == ShowButton.ShowButtonFocused && Focused))
			{
				DrawState upperDrawState = m_lastClick.UpperButtonState;
				DrawState lowerDrawState = m_lastClick.LowerButtonState;

				// Hot buttons should show only on hot
				// Note that it is not necessary to test
				// for background=Hot, since we need only
				// test the current draw state which is in
				// the backgound draw parameter.
				//
				if(GetEffectiveFlatStyle()==UiFlatStyle.Flat &&
					drawState == DrawState.Hot)
				{
					// In Flat style with a hot background, buttons in the Normal state are shown
					// Hot. A pressed (Focused) button keeps its state.
					upperDrawState = upperDrawState == DrawState.Normal ?
						DrawState.Hot : upperDrawState;

					lowerDrawState = lowerDrawState == DrawState.Normal ?
						DrawState.Hot : lowerDrawState;
				}

				if(!Enabled)
				{
					upperDrawState = DrawState.Disabled;
					lowerDrawState = DrawState.Disabled;
				}

				// Re-splits the button rectangles when ButtonRectangle has moved or resized since
				// the last paint, so mouse hit tests use the current layout. m_lastClick is a
				// struct field, so this assignment changes the field in place.
				if(m_lastClick.ButtonArea!=ButtonRectangle)
				{
					m_lastClick.ButtonArea = ButtonRectangle;
				}

				
				// 
				// Draw the upper button
				//
				UiStyle upperStyle =  ButtonPainter.ResolveDrawStyle (m_styles.UpperButtonStyle, upperDrawState, this); 
				m_backgroundObject.DrawButton (e.Graphics, 
					m_lastClick.UpperButtonRect, 
					upperStyle, SpinButton.UpperButton, upperDrawState);
				ButtonPainter.DisposeStyle (upperStyle);

				//
				// Draw the lower button
				//
				UiStyle lowerStyle =  ButtonPainter.ResolveDrawStyle (m_styles.LowerButtonStyle, lowerDrawState, this); 
				m_backgroundObject.DrawButton (e.Graphics, 
					m_lastClick.LowerButtonRect, 
					lowerStyle, SpinButton.LowerButton, lowerDrawState);
				ButtonPainter.DisposeStyle (lowerStyle);
			}
			base.OnPaint (e);
		}
		#endregion // OnPaint

		#region Mouse and Focus Processing

		#region OnMouseDown
		/// <summary>
		/// Presses are hit-tested against the upper rectangle first, then the lower one; a press
		/// outside both only takes focus. Focused marks the pressed button, and timer_Elapsed reads
		/// that mark. The direct call gives the first step at once and also lowers Interval from
		/// 450 to 400, so the first repeat comes 400 ms after the press.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			System.Drawing.Point pt = new Point(e.X, e.Y);
			if (!Focused) 
				Focus();

			if ( m_lastClick.UpperButtonRect.Contains(pt) )
			{
				m_lastClick.UpperButtonState = DrawState.Focused;
				UpdateButtonState ();
			
		
				timer_Elapsed(null, null);
				m_timer.Enabled = true;
			}
			else if(m_lastClick.LowerButtonRect.Contains(pt))
			{
				m_lastClick.LowerButtonState = DrawState.Focused;
				UpdateButtonState ();
		
				timer_Elapsed(null, null);
				m_timer.Enabled = true;
			}
			
			base.OnMouseDown(e);
		}
		#endregion

		#region OnMouseMove
		/// <summary>
		/// Hover tracking runs only while no mouse button is held, so a pressed button keeps its
		/// Focused state during a drag.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
 
			if(MouseButtons.None == e.Button)
			{
				GetDrawState();
				CheckButtons();
			}
			base.OnMouseMove(e);
		}
		#endregion

		#region OnMouseUp
		/// <summary>
		/// States are cleared first, then CheckButtons gives the hover highlight back to a button
		/// still under the cursor. The timer is stopped and its interval restored to DELAY so the
		/// next press starts slowly again.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			m_lastClick.ResetStates();
			CheckButtons();
			m_timer.Enabled = false;
			m_timer.Interval= DELAY;
			UpdateButtonState ();

			base.OnMouseUp(e);
		}
		#endregion

		#region OnMouseLeave
		/// <summary>
		/// In Flat style with focus, the button states are kept on leave. Otherwise an enabled
		/// control refreshes its background state, clears both button states and repaints.
		/// </summary>
		protected override void OnMouseLeave(EventArgs e)
		{
			// Note - do not know why this is here ... causes flashing otherwise
			if(! ( ( GetEffectiveFlatStyle() == UiFlatStyle.Flat ) && Focused))
			{
				if(Enabled)
				{
					GetDrawState();
					m_lastClick.ResetStates();
					Invalidate();
				}
			}
			base.OnMouseLeave(e);
		}
		#endregion

		#region OnMouseEnter
		/// <summary>
		/// Refreshes the cached background state on enter; GetDrawState repaints only on a change,
		/// and the extra Invalidate repaints regardless.
		/// </summary>
		protected override void OnMouseEnter(EventArgs e)
		{
			GetDrawState();
			Invalidate ();
			base.OnMouseEnter(e);
		}
		#endregion

		#region OnGotFocus
		protected override void OnGotFocus(EventArgs e)
		{
			GetDrawState();
			base.OnGotFocus (e);
		}
		#endregion

		#region OnLostFocus
		/// <summary>
		/// In Flat style the button states are cleared on focus loss, and a repaint is requested
		/// only when ResetStates reports that a state changed.
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
			GetDrawState();

			// This is to fix the temporary Mouse up 
			// where clicking on the button causes it to flash
			// the change in display broken by control focus.
			//
			if(	GetEffectiveFlatStyle() == UiFlatStyle.Flat &&
				m_lastClick.ResetStates() )
			{
				Invalidate ();
			}
			base.OnLostFocus (e);
		}
		#endregion

		#endregion

		#region draw state

		#region protected internal override DrawState BackgroundDrawState

		/// <summary>
		/// Returns Disabled whenever the control is disabled, whatever is cached; otherwise returns
		/// the value last stored by GetDrawState.
		/// </summary>
		protected internal override DrawState BackgroundDrawState
		{
			get
			{
				if(!Enabled)
				{
					return DrawState.Disabled;
				}
				return m_backgroundDrawState;
			}
		}
		#endregion

		#region GetDrawState
		/// <summary>
		/// System and Popup stay Normal. Flat and Standard are Hot when the cursor is inside or the
		/// control has focus. Other flat styles take the base class's state. The cache is updated,
		/// and the control repainted, only when the result differs from the cached value.
		/// </summary>
		private DrawState GetDrawState()
		{

			DrawState newDrawState = DrawState.Normal;

			if(Enabled == false)
				newDrawState = DrawState.Disabled;
			else if (GetEffectiveFlatStyle() == UiFlatStyle.System)
			{}
			else if(GetEffectiveFlatStyle() == UiFlatStyle.Popup)
			{}
			else if((GetEffectiveFlatStyle() == UiFlatStyle.Flat)||(GetEffectiveFlatStyle() == UiFlatStyle.Standard))
			{
				if(IsCursorInside() || Focused)
				{
					newDrawState = DrawState.Hot;
				}
				else
				{
					newDrawState = DrawState.Normal;
				}
			}
			else
				newDrawState = base.BackgroundDrawState ;

			if(newDrawState != m_backgroundDrawState)
			{
				m_backgroundDrawState = newDrawState;
				InvalidateBackgroundDrawState (newDrawState);
			}
			return newDrawState;
		}
		#endregion

		#region InvalidateBackgroundDrawState
		/// <summary>
		/// Repaints the whole control after a background state change.
		/// </summary>
		private void InvalidateBackgroundDrawState (DrawState newDrawState)
		{
			Invalidate ();
		}
		#endregion // InvalidateBackgroundDrawState(drawStyle)

		#endregion

		#region OnFlatStyleChanged 
		/// <summary>
		/// Builds a new renderer so the next paint matches the new flat style.
		/// </summary>
		protected override void OnFlatStyleChanged(EventArgs e)
		{
			base.OnFlatStyleChanged (e);
			OnCreateBackgroundStyle ();
		}
		#endregion
	
		#region protected override UiControlStylesBase ControlUIStyles

		/// <summary>
		/// Gives the base class the same style set that this control paints from.
		/// </summary>
		protected override UiControlStylesBase ControlUIStyles
		{
			get
			{
				return m_styles;
			}
		}
		#endregion

		#region private void timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		/// <summary>
		/// Runs on the UI thread, since the timer's SynchronizingObject is this control;
		/// OnMouseDown also calls it directly with null arguments for the first step. Each
		/// tick shortens the interval by 50 ms until it is 50 or less, so holding a button repeats
		/// faster: 450, 400, 350 … down to 50 ms.
		/// </summary>
		private void timer_Elapsed(object sender, ElapsedEventArgs e)
		{
			if(m_timer.Interval > 50) m_timer.Interval = m_timer.Interval - 50;

			// Focused here means pressed in OnMouseDown. OnMouseDown sets only one of the two, and
			// the upper button is checked first.
			if ( m_lastClick.UpperButtonState == DrawState.Focused ) 
				OnUpperButtonClick();
			else if ( m_lastClick.LowerButtonState == DrawState.Focused ) 
				OnLowerButtonClick();
		}
		#endregion // private void timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)

		#region CheckButtons
		/// <summary>
		/// When the cursor is over the button area, the button under it becomes Hot and the other
		/// Normal; the upper rectangle is tested first, and any other spot in the area counts as
		/// the lower button. Outside the area both states are cleared and the repeat timer is
		/// stopped and reset. Layout and repaint work runs only when a state actually changed.
		/// </summary>
		private void CheckButtons()
		{
			bool res = false;
			if ( CheckHover(m_lastClick.ButtonArea) )
			{
				if ( CheckHover(m_lastClick.UpperButtonRect) )
				{
					res = m_lastClick.SetUpperHot();
				}
				else
				{
					res = m_lastClick.SetLowerHot();
				}
			}
			else
			{
				res = m_lastClick.ResetStates();
				m_timer.Enabled = false;
				m_timer.Interval= DELAY;
			}

			if (res) 
			{
				// When the editor rectangle differs from the last one seen, it is stored and
				// OnResize is raised so dependent layout follows.
				Rectangle newRect = EditorRectangle ;
				if(rectEditor!=newRect)
				{
					rectEditor = newRect;
					OnResize (EventArgs.Empty);
				}
				UpdateButtonState();
			}
		}
		#endregion // CheckButtons()

		#region CheckHover
		/// <summary>
		/// Builds the screen rectangle from the control's screen origin plus rect.Left, using
		/// rect's size. For example, with the control at screen (200,100) and rect (80,10,16,10),
		/// the result is (280,100,16,10).
		/// </summary>
		private bool CheckHover(Rectangle rect)
		{
			try
			{
				Point cursorPosition = Cursor.Position;
				Point areaOrigin= PointToScreen(new Point(0, 0));
				areaOrigin.X += rect.Left;
				Rectangle r = new Rectangle(areaOrigin, rect.Size);
				
				return r.Contains(cursorPosition);
			}
			catch(Exception ex)
			{
				throw ex;
			}
		}
		#endregion

		#region UpdateButtonState
		/// <summary>
		/// Both branches repaint the whole control.
		/// </summary>
		private void UpdateButtonState()
		{
			if ( GetEffectiveFlatStyle() == UiFlatStyle.Flat )
				Invalidate();
			else
				Invalidate ();
		}
		#endregion // UpdateButtonState()

		#region OnCreateBackgroundStyle

		/// <summary>
		/// Each flat style gets its own renderer. The Standard renderer also receives the window
		/// handle; Office2007 and any other value fall to StandardSpinButtonPainter.
		/// </summary>
		private void OnCreateBackgroundStyle ()
		{
			switch(GetEffectiveFlatStyle())
			{
				case UiFlatStyle.Standard:
					m_backgroundObject = new ThemedSpinRenderer (Handle, GDICache);
					break;

				case UiFlatStyle.Office2003:
					m_backgroundObject = new ArrowGlyphSpinButtonPainter (GDICache);
					break;

				case UiFlatStyle.Popup:
					m_backgroundObject = new FlatSpinRenderer (GDICache);
					break;

				case UiFlatStyle.System:
					m_backgroundObject = new PressableSpinButtonPainter (GDICache);
					break;

				case UiFlatStyle.Flat:
					m_backgroundObject = new BorderedSpinButtonPainter (GDICache);
					break;

				default:
					m_backgroundObject = new StandardSpinButtonPainter (GDICache);
					break;
			}

		}
		#endregion // OnCreateBackgroundStyle

		#region OnStyleChanged

		/// <summary>
		/// Attached to the Normal style of the background and of both buttons, so a change to any
		/// of them lands here. Colors are always read from the background's Normal style. Nothing
		/// but a repaint happens when the background has no Normal state.
		/// </summary>
		private void OnStyleChanged (object sender, UiStyleChangedEventArgs e)
		{
			if(!m_styles.BackgroundStyle.Has(DrawState.Normal))
			{
				Invalidate ();
				return;
			}
			UiStyle style = BaseStyles.BackgroundStyle.Normal;

			Color color = style.BackColor;
			if(Color.Empty != color && color != BackColor)
			{
				BackColor = style.BackColor;
			}
			color = style.ForeColor;
			if(Color.Empty != color && color != ForeColor)
			{
				ForeColor = style.ForeColor;
			}
			// Runs only when the alpha level is among the changed properties: 255 turns
			// transparency off, and any other level, e.g. 128, turns it on.
			if( 0 != ( e.ChangedProperties & StyleProperties.AlphaLevel ) )
			{
				UseTransparency = (255 != style.BackOptions.AlphaLevel);
			}
			// The flag is raised while Font is set so the Font setter does not write the font back
			// into FontData. The check also skips this block when the change was itself caused by
			// the Font setter. A null result from CreateFontFromData leaves the font as it is.
			if( !m_IsChangingIndirectly && 
				0 != ( e.ChangedProperties & ( StyleProperties.FontData
				| StyleProperties.FontFamily
				| StyleProperties.FontSize
				| StyleProperties.FontWeight
				| StyleProperties.FontWidth ) ) )
			{
				m_IsChangingIndirectly = true;
				Font newfont = ButtonPainter.CreateFontFromData(style.FontData, Font);
				if(null != newfont)
				{
					Font = newfont;
				}
				m_IsChangingIndirectly = false;
			}

			Invalidate ();
		}
		#endregion

		#region OnStylesCreated

		/// <summary>
		/// After the style set creates new style objects, handlers are attached to their Normal
		/// styles and the control relayouts and repaints.
		/// </summary>
		private void OnStylesCreated (object sender, UiControlStyleEventArgs e)
		{
			AttachStyleHandlers ();
			OnLayout(new LayoutEventArgs(this, "Styles"));
			Invalidate ();
		}
		#endregion

		#region OnControlStyleChanged

		private void OnControlStyleChanged (object sender, UiControlStyleEventArgs e)
		{
			Invalidate ();
		}
		#endregion

		#region AttachStyleHandlers

		/// <summary>
		/// Each Has check is needed because a style may lack a Normal state. Transparency is
		/// refreshed only from the background style.
		/// </summary>
		private void AttachStyleHandlers ()
		{
			if(m_styles.BackgroundStyle.Has (DrawState.Normal))
			{
				m_styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler (OnStyleChanged);
				UpdateTransparency ();
			}
			if(m_styles.LowerButtonStyle.Has (DrawState.Normal))
			{
				m_styles.LowerButtonStyle.Normal.Changed += new UiStyleChangedEventHandler (OnStyleChanged);
			}
			if(m_styles.UpperButtonStyle.Has (DrawState.Normal))
			{
				m_styles.UpperButtonStyle.Normal.Changed += new UiStyleChangedEventHandler (OnStyleChanged);
			}
		}
		#endregion

		#region CreateAccessibilityInstance
		/// <summary>
		/// Supplies the SpinAccessibleObject defined below as this control's accessibility object.
		/// </summary>
		protected override AccessibleObject CreateAccessibilityInstance() 
		{
			return new SpinAccessibleObject(this);
		}
		#endregion

		#region SpinButtonLayout

		private partial struct SpinButtonLayout 
		{
			/// <summary>
			/// Button geometry and per-button draw state. This is a mutable struct, so changes must
			/// go through the m_lastClick field itself; changing a copied local would not be seen
			/// by the control.
			/// </summary>
			private Rectangle m_upperButtonRectangle;
			private Rectangle m_lowerButtonRectangle;
			private Rectangle m_buttonRectangle;
			private DrawState m_upperState;
			private DrawState m_lowerState;

			/// <summary>
			/// The buttons of a spin area: the upper one takes the top half, the lower one the
			/// rest; both start in the normal state.
			/// </summary>
			public SpinButtonLayout(int x, int y, int width, int height)
			{
				m_buttonRectangle = new Rectangle(x, y, width, height);
				m_upperButtonRectangle = new Rectangle(x, y, width, height / 2);
				// Odd heights give the extra pixel to the lower button: with y=0 and height 21,
				// the upper button is rows 0–9 (height 10) and the lower button starts at 10 with
				// height 11.
				m_lowerButtonRectangle = new Rectangle(x, y + height / 2, width, height - height / 2);
				m_upperState = DrawState.Normal;
				m_lowerState = DrawState.Normal;
			}

			#region public Rectangle ButtonArea

			public Rectangle ButtonArea
			{
				get
				{
					return m_buttonRectangle;
				} 
				set
				{
					// The buttons share the new area as the constructor splits it.
					SpinButtonLayout layout = FromRectangle(value);
					// Setting a new area re-splits both button rectangles. The button states are
					// left as they were.
					m_buttonRectangle = value;
					m_upperButtonRectangle = layout.m_upperButtonRectangle;
					m_lowerButtonRectangle = layout.m_lowerButtonRectangle;
				}
			}
			#endregion // public Rectangle ButtonArea

			#region public Rectangle UpperButtonRect

			public Rectangle UpperButtonRect
			{
				get
				{
					return m_upperButtonRectangle;
				} 
			}
			#endregion // public Rectangle UpperButtonRect

			#region public Rectangle LowerButtonRect

			public Rectangle LowerButtonRect
			{
				get
				{
					return m_lowerButtonRectangle;
				} 
			}
			#endregion // public Rectangle LowerButtonRect

			#region public DrawState UpperButtonState

			public DrawState UpperButtonState
			{
				get
				{
					return m_upperState;
				}
				set
				{
					m_upperState = value;
				}
			}
			#endregion // public DrawState UpperButtonState

			#region public DrawState LowerButtonState

			public DrawState LowerButtonState
			{
				get
				{
					return m_lowerState;
				}
				set
				{
					m_lowerState = value;
				}
			}
			#endregion // public DrawState LowerButtonState

			#region OverallState

			/// <summary>
			/// Any state other than Normal on either button, including Focused or Disabled, reports
			/// Hot.
			/// </summary>
			public DrawState OverallState
			{
				get 
				{
					if ( ((m_upperState == DrawState.Normal) && (m_lowerState == DrawState.Normal)) )    
					{
						return DrawState.Normal;
					}
					else
					{
						return DrawState.Hot;
					}
				}
			}

			#endregion

			#region ResetStates

			/// <summary>
			/// Returns true when either button was not Normal beforehand, so callers can skip
			/// repaints when nothing changed.
			/// </summary>
			public bool ResetStates()
			{
				bool res = false;
				if ( ( ( m_upperState != DrawState.Normal ) || ( m_lowerState != DrawState.Normal ) ) )
				{
					res = true;
				}
				m_upperState = m_lowerState = DrawState.Normal;

				return res;
			}
			#endregion

			#region SetUpperHot

			/// <summary>
			/// Returns true only when the upper button was not already Hot. Resetting the lower
			/// button does not count toward the result.
			/// </summary>
			public bool SetUpperHot()
			{
				bool res = m_upperState != DrawState.Hot;
				m_lowerState = DrawState.Normal;
				m_upperState = DrawState.Hot;

				return res;
			}
			#endregion

			#region SetLowerHot

			/// <summary>
			/// Mirror of SetUpperHot: returns true only when the lower button was not already Hot.
			/// </summary>
			public bool SetLowerHot()
			{
				bool res = m_lowerState != DrawState.Hot;
				m_upperState = DrawState.Normal;
				m_lowerState = DrawState.Hot;

				return res;
			}
			#endregion
		
			#region FromRectangle
			/// <summary>
			/// Builds a new layout from a rectangle, splitting it into upper and lower halves as
			/// the constructor does.
			/// </summary>
			public static SpinButtonLayout FromRectangle (Rectangle rc)
			{
				return new SpinButtonLayout(rc.X, rc.Y, rc.Width, rc.Height);
			}
			#endregion
		}
		
		#endregion // SpinButtonLayout

		#endregion

		#region private members
		/// <summary>
		/// Cached background state, written by GetDrawState and read through BackgroundDrawState.
		/// </summary>
		private DrawState						m_backgroundDrawState	= DrawState.Normal;
		private SpinButtonLayout				m_lastClick;
		private System.Timers.Timer				m_timer;
		/// <summary>
		/// Renderer for the background and buttons, replaced whenever the flat style changes.
		/// </summary>
		private ISpinButtonRenderer				m_backgroundObject;
		private UiSpinBoxStyles					m_styles;
		/// <summary>
		/// Initial repeat interval in milliseconds; it is restored on mouse up and whenever the
		/// cursor leaves the button area.
		/// </summary>
		private	const int						DELAY	= 450;
		/// <summary>
		/// Last editor rectangle seen by CheckButtons, used to detect when OnResize is needed.
		/// </summary>
		private	Rectangle						rectEditor =  Rectangle.Empty ;
		/// <summary>
		/// Reentrancy flag shared by the Font setter and OnStyleChanged to stop font updates from
		/// looping.
		/// </summary>
		private bool							m_IsChangingIndirectly = false;
		#endregion
		
		#region For Accessibility

		#region SpinAccessibleObject

		/// <summary>
		/// Reports the control as a spin button. For the two known value-holding subclasses it
		/// subscribes to ValueChanged and raises an accessibility Focus event on every value
		/// change.
		/// </summary>
		private class SpinAccessibleObject : System.Windows.Forms.Control.ControlAccessibleObject
		{
			public SpinAccessibleObject(UiSpinBase spin)
				: base(spin) 
			{
				if(spin is UiNumericEditBox)
				{
					((UiNumericEditBox)spin).ValueChanged += new EventHandler(OnValueChanged);
				}
				else if(spin is UiTimePicker)
				{
					((UiTimePicker)spin).ValueChanged += new EventHandler(OnValueChanged);
				}
			}

			#region Role

			public override AccessibleRole Role 
			{
				get 
				{
					return AccessibleRole.SpinButton; 
				}
			}
			#endregion

			#region State

			/// <summary>
			/// Invisible takes precedence and returns at once, so an invisible control never also
			/// reports Focused. A visible control reports Focused or else Focusable.
			/// </summary>
			public override AccessibleStates State 
			{
				get 
				{
					#region impl

					AccessibleStates states = base.State;
					
					if (!((UiSpinBase)Owner).Visible) 
						return states | AccessibleStates.Invisible;
					
					if (((UiSpinBase)Owner).Focused) 
						return states | AccessibleStates.Focused;
					
					return states | AccessibleStates.Focusable;
					#endregion
				}
			}
			#endregion

			#region Name

			/// <summary>
			/// The accessible name is the owner's Text.
			/// </summary>
			public override string Name 
			{
				get 
				{
					UiSpinBase txt = Owner as UiSpinBase;
					return txt.Text;
				}
			}
			#endregion

			#region OnValueChanged()
			/// <summary>
			/// Raises an AccessibleEvents.Focus notification for this control each time the value
			/// changes.
			/// </summary>
			public void OnValueChanged(object sender, EventArgs e)
			{
				this.NotifyClients(AccessibleEvents.Focus);
			}
			#endregion

		}
		
		#endregion

		#endregion // *** For Accessibility
	}
	#endregion
}
