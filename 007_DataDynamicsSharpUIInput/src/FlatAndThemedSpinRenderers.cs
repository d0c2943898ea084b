/*
 * Draws the background and buttons of spin and combo controls in two ways behind
 * ISpinButtonRenderer. FlatSpinRenderer paints with ButtonPainter and Drawing, using the GDI
 * object cache given to its constructor or the painter's default cache. ThemedSpinRenderer passes
 * its theme handle to an XPThemes wrapper and converts each DrawState to a native button state. In
 * both renderers, a SpinButton other than UpperButton or LowerButton is drawn as a combo drop-down
 * button.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using DataDynamics.SharpUI.Input;

namespace DataDynamics.SharpUI.Input
{    
	internal class FlatSpinRenderer : ISpinButtonRenderer
	{
		
		InternalClasses.GDIObjectCache m_cache;
		
		public FlatSpinRenderer()
		{
			m_cache = ButtonPainter.DefaultGdiCache;
		}
		
		public FlatSpinRenderer(InternalClasses.GDIObjectCache cache)
		{
			m_cache = cache;
		}
		
		#region ISpinButtonRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, Shared.UiStyle style, DrawState drawState)
		{
			ButtonPainter.DrawFlatStyleBorder(g, rc, style, Shared.UiFlatStyle.Standard, drawState, m_cache);
		}

		public void DrawButton(Graphics g, Rectangle rc, Shared.UiStyle style, SpinButton spinButton, DrawState drawState)
		{
			Drawing drawing = new Drawing(m_cache);
			Color clr = style.BackColor;			
			// An unset style back color falls back to the system control color.
			if (clr.IsEmpty)
				clr = SystemColors.Control;

			switch (spinButton)
			{
				case SpinButton.UpperButton:
					ButtonPainter.DrawRaisedFaceByState(g, rc, clr, drawState, style);					
					// The up arrow is lifted one pixel. When focused, both arrows shift by (1,1)
					// to look pressed, so an up rectangle at (10,20) ends at (11,20).
					rc.Offset(0, -1);
					if (drawState == DrawState.Focused)
						rc.Offset(1, 1);
					// A style image takes the place of the arrow glyph.
					if (null == style.Image)
						ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Up, m_cache);
					else
						drawing.DrawForeground(g, style, rc, string.Empty);
					break;
				case SpinButton.LowerButton:					
					ButtonPainter.DrawRaisedFaceByState(g, rc, clr, drawState, style);
					if (drawState == DrawState.Focused)
						rc.Offset(1, 1);
					if (null == style.Image)
						ButtonPainter.DrawScrollArrow(g, rc, style.ForeColor, ScrollButton.Down, m_cache);
					else
						drawing.DrawForeground(g, style, rc, string.Empty);
					break;
				default:
					if (null == style.Image)
						ButtonPainter.DrawArrowButtonByState(g, rc, ArrowGlyph.Down, clr, style.ForeColor, drawState, style);
					else 
					{
						// With an image, the arrow is drawn with an empty fore color. The image
						// goes into the rectangle inset 2 pixels per side, so 16x16 at (0,0)
						// becomes 12x12 at (2,2).
						ButtonPainter.DrawArrowButtonByState(g, rc, ArrowGlyph.Down, clr, Color.Empty, drawState, style);
						rc.Inflate(-2, -2);
						drawing.DrawForeground(g, style, rc, string.Empty);
					}
					break;
			}
		}
		#endregion
	}
	
	internal class ThemedSpinRenderer : ISpinButtonRenderer
	{
		IntPtr m_hTheme = IntPtr.Zero;
		XPThemes m_ThemesWrapper = new XPThemes();
		InternalClasses.GDIObjectCache m_cache;
		
		public ThemedSpinRenderer()
		{
			m_cache = ButtonPainter.DefaultGdiCache;
		}
		
		public ThemedSpinRenderer(IntPtr handle, InternalClasses.GDIObjectCache cache)
		{
			m_hTheme = IntPtr.Zero;
			m_cache = cache;
		}
		
		#region ISpinButtonRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, UiStyle style, DrawState drawState)
		{
			ButtonPainter.DrawFlatStyleBorder(g, rc, style, Shared.UiFlatStyle.System, drawState, m_cache);
		}

		public void DrawButton(Graphics g, Rectangle rc, UiStyle style, SpinButton spinButton, DrawState drawState)
		{
			switch (spinButton)
			{
				case SpinButton.UpperButton:
					m_ThemesWrapper.DrawSpinButton(m_hTheme, g, rc, NativeMethods.SpinPart.SPNP_UP, GetButtonState(drawState));
					break;
				case SpinButton.LowerButton:
					m_ThemesWrapper.DrawSpinButton(m_hTheme, g, rc, NativeMethods.SpinPart.SPNP_DOWN, GetButtonState(drawState));
					break;
				default:
					m_ThemesWrapper.DrawComboButton(m_hTheme, g, rc, GetButtonState(drawState));
					break;
			}
		}
		#endregion

		/// <summary>
		/// Maps Focused to Pressed, so the focused spin part looks pushed. Any state other than
		/// Focused, Hot or Disabled draws as Normal.
		/// </summary>
		NativeMethods.ButtonState GetButtonState(DrawState drawState)
		{
			switch (drawState)
			{
				case DrawState.Focused:
					return NativeMethods.ButtonState.Pressed;
				case DrawState.Hot:
					return NativeMethods.ButtonState.Hot;
				case DrawState.Disabled:
					return NativeMethods.ButtonState.Disabled;
				default:
					return NativeMethods.ButtonState.Normal;
			}
		}
	}
}
