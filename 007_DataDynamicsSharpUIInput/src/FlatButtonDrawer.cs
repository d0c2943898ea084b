/*
 * Paints a UiButton's face, borders, image and text for one DrawState, and UpdateButtonDrawer in
 * UiButton picks this renderer for the Standard flat style. The Focused state is the pressed look.
 * It fills the surface, draws a two-pixel shadow outline, the image and a focus rectangle, then
 * shifts the text rectangle by one pixel. In the other states it fills the surface and draws a
 * raised face, adding a two-pixel etched border first when the owner has focus or is the default
 * button. Text is drawn last in every state, with a separate call for Disabled.
 */
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.Shared;
using DD=DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Draws the background, borders and text of the button.
	/// </summary>
	internal class FlatButtonDrawer : ITextBackgroundRenderer
	{
		/// <summary>
		/// GDI object cache passed to every Drawing and ContentPainter call: the owner's cache, or
		/// ButtonPainter's shared default when no owner was given.
		/// </summary>
		private DD.GDIObjectCache gdi;
		private UiButton _owner = null;

		public FlatButtonDrawer()
		{
			gdi = ButtonPainter.DefaultGdiCache;
		}

		/// <summary>
		/// With this constructor the owner's Focused and IsDefault flags decide the extra borders;
		/// the parameterless one leaves _owner null, so those borders are never drawn.
		/// </summary>
		public FlatButtonDrawer(UiButton control)
		{
			_owner = control;
			this.gdi = control.GDICache;
		}

		#region ITextBackgroundRenderer Members

		public void DrawBackground(Graphics g, Rectangle rc, string s, UiStyle style, DrawState drawState)
		{
			Color backColor = ButtonPainter.GetEffectiveBackColor(style, _owner);
			Color foreColor = ButtonPainter.GetEffectiveForeColor(style, _owner);
			UiStyleInfo styleInfo = new UiStyleInfo(style);

			// Text area: rc shrunk by 2 pixels left and right and 3 top and bottom, then reduced
			// by the style's own content rules, so a 75x23 button starts from a 71x17 rectangle.
			Rectangle rcContent = styleInfo.GetContentRectangle(Rectangle.Inflate(rc, -2, -3));
			Color shadowColor = ColorHelper.GetBorderColor(backColor);

			// Image area: one pixel right of the text area with the same right edge. Rectangle is
			// a value type, so the pressed offset applied to rcContent later moves only the text
			// and not the image.
			Rectangle rcHilight2 = new Rectangle(
				rcContent.X + 1,
				rcContent.Top,
				rcContent.Width - 1,
				rcContent.Height);

			Drawing drawing = new Drawing(gdi);

			if (drawState == DrawState.Focused)
			{
				// Draw surface using Focus color
				drawing.DrawBackground(g, style, Rectangle.Inflate(rc,-2,-2));

				// Draw Darker Outline
				ButtonPainter.DrawBorderWithWidth(g, rc, 2, Color.Empty, shadowColor, style);

				// Draw image
				ContentPainter.DrawImage(g, rcHilight2, style, -1, gdi);

				// Draw Focus Lines
				System.Windows.Forms.ControlPaint.DrawFocusRectangle( g, Rectangle.Inflate(rc,-4,-4),
					foreColor, backColor );

				// Shift the content while pushed
				rcContent.Offset( 1, 1 );

				// Determine where border lines should be drawn
				if (_owner != null && (_owner.Focused || _owner.IsDefault))
				{
					// The border changes go on a clone so the caller's style keeps its own border,
					// and the clone is disposed right after drawing.
					UiStyle nstyle = style.Clone() as UiStyle;
					nstyle.Border.Color = foreColor;
					nstyle.Border.Width = 1;
					nstyle.Border.Style = DataDynamics.Shared.BorderStyle.Etched;

					drawing.DrawBorders( g, nstyle, rc );
					nstyle.Dispose();
				}
			}
			else
			{
				drawing.DrawBackground(g, style, Rectangle.Inflate(rc,-2,-2));
				if (_owner!=null && (_owner.Focused || _owner.IsDefault))
				{
					UiStyle nstyle = style.Clone() as UiStyle;
					nstyle.Border.Color = foreColor;
					nstyle.Border.Width = 2;
					nstyle.Border.Style = DataDynamics.Shared.BorderStyle.Etched;

					drawing.DrawBorders( g, nstyle, rc );
					nstyle.Dispose();
					// rc is a local copy, so shrinking it by one pixel only moves the raised face
					// inside the two-pixel etched border just drawn.
					rc.Inflate(-1, -1);
					ButtonPainter.DrawRaisedFaceByState(g, rc, backColor, drawState, style);
					if (_owner.Focused)
					{
						System.Windows.Forms.ControlPaint.DrawFocusRectangle( g, Rectangle.Inflate(rc,-3,-3),
							foreColor, backColor );
					}
				}
				else
				{
					ButtonPainter.DrawRaisedFaceByState(g, rc, backColor, drawState, style);
				}
				ContentPainter.DrawImage(g, rcHilight2, style, -1, gdi);
			}

			// The text goes on top of everything painted above, and Disabled uses the flat or
			// disabled text routine.
			if (drawState!=DrawState.Disabled)
			{
				ContentPainter.DrawText(g,_owner,rcContent,s,style);
			}
			else
			{
				ContentPainter.DrawTextFlatOrDisabled(g,_owner,rcContent,s,style,true);
			}
		}

		#endregion
	}
}
