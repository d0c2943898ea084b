/*
 * Paints a flat button. The style background is drawn one pixel inside the edge, then a flat face
 * for the current state. The image goes 4 pixels inside, and a focus rectangle is added when the
 * owner is focused or the default button. Finally the text is drawn in the content rectangle,
 * nudged by one pixel for the Focused state.
 */
using DataDynamics.SharpUI.Input;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using System.Drawing;
using System.Drawing.Text;

namespace DataDynamics.SharpUI.Input
{
	internal class FlatButtonPainter : ITextBackgroundRenderer
	{
		DataDynamics.InternalClasses.GDIObjectCache gdiCache;

		/// <summary>
		/// Stays null with the parameterless constructor. The focus rectangle is then skipped, and
		/// a null control is passed to the text helpers.
		/// </summary>
		UiButton owner = null;
		public FlatButtonPainter()
		{
			this.gdiCache = ButtonPainter.DefaultGdiCache;
		}
		public FlatButtonPainter(UiButton control)
		{
			owner = control;
			this.gdiCache = control.GDICache;
		}

		#region ITextBackgroundRenderer Members
		public void DrawBackground(Graphics g, Rectangle rc, string s, DataDynamics.Shared.UiStyle style, DrawState drawState)
		{
			Color backColor = ButtonPainter.GetEffectiveBackColor(style,owner);
			Color foreColor = ButtonPainter.GetEffectiveForeColor(style,owner);

			DataDynamics.Shared.Drawing draw = new DataDynamics.Shared.Drawing(this.gdiCache);
			draw.DrawBackground(g, style, Rectangle.Inflate(rc, -1, -1));

			ButtonPainter.DrawFlatFaceByState(g, rc, backColor, drawState, style);

			ContentPainter.DrawImage(g, rc, style, -4, this.gdiCache);

			// Paint a focus rectangle on the button if it has the focus or is the dialog's default button.
			if (null != this.owner)
			{
				if (this.owner.Focused || this.owner.IsDefault)
				{
					// The focus rectangle sits 4 pixels inside the button edge.
					System.Windows.Forms.ControlPaint.DrawFocusRectangle(g,
						Rectangle.Inflate(rc, -4,-4),foreColor,backColor);
				}
			}

			// Render an indication that the control is being clicked.
			if (drawState == DrawState.Focused)
				rc.Offset(1, 1);

			// Draw the text
			DataDynamics.Shared.UiStyleInfo info = new DataDynamics.Shared.UiStyleInfo(style);
			// The one-pixel offset applied above carries into the content rectangle used for the
			// text.
			rc = info.GetContentRectangle(rc);
			if(drawState != DrawState.Disabled)
			{				
				ContentPainter.DrawText(g, owner, rc, s, style);
			}
			else
			{
				ContentPainter.DrawTextFlatOrDisabled(g, owner, rc, s, style, true);
			}
		}
		
		#endregion
	}
}
