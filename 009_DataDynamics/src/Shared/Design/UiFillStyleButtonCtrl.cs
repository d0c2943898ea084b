/*
 * Enum button for a style's fill mode that paints a small swatch of each mode, both for the
 * current value and, through the registered sample painter, for the entries of the drop-down list.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiFillStyleButtonCtrl : UiEnumButtonCtrl
	{
		public UiFillStyleButtonCtrl()
		{
			SampleWidth = 28;
		}

        /// <summary>
        /// Loads the fill mode stored in the edited style into EnumValue; without a style the value
        /// is kept.
        /// </summary>
        protected override void ResetValue()
		{
			if(EditedStyle != null)
			{
				EnumValue = (int)EditedStyle.BackOptions.Style;
			}
		}
		
        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			DrawStyledContent(gr, dr, rcContent, style);
			SetItemPainter(new ItemSamplePainter(DrawFillStyleSample));
			if(EditedStyle != null)
			{
				// The swatch sits one pixel inside the content rectangle on every side.
				rcContent.Inflate(-1, -1);
				DrawFillStyleSample(gr, rcContent, EnumValue, EditedStyle);
			}
		}

		#region DrawFillStyleSample

		internal static void DrawFillStyleSample(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle)
		{
			FillStyle fillStyle = (FillStyle)enumValue;
			
			Color backClr = SystemColors.ControlDark;
			Color foreClr = Color.Empty;
			// Without a style, or where a style color is empty, the swatch uses ControlDark as the
			// back color and Color.Empty as the fore color.
			if (editedStyle != null)
			{
				if (!editedStyle.BackColor.IsEmpty)
					backClr = editedStyle.BackColor;
				if (!editedStyle.ForeColor.IsEmpty)
                    foreClr = editedStyle.ForeColor;                    
			}

			Brush brush = null;

			// Solid fills with the back color, Hatched mixes fore and back at 50 percent, Gradient
			// runs horizontally from two pixels left of the rectangle to its right edge, and
			// Custom uses a diagonal brick hatch with the colors swapped; any other value draws
			// nothing.
			switch (fillStyle)
			{
				case FillStyle.Solid: brush = new SolidBrush(backClr); break; 
				case FillStyle.Hatched: brush = new HatchBrush(HatchStyle.Percent50, foreClr, backClr); break; 	
                case FillStyle.Gradient: brush = new LinearGradientBrush(new Point(rcContent.Left - 2, rcContent.Top), new Point(rcContent.Right, rcContent.Top), backClr, foreClr); break; 	
                case FillStyle.Custom: brush = new HatchBrush(HatchStyle.DiagonalBrick, backClr, foreClr); break; 															
			}
			if(brush != null)
			{
				gr.FillRectangle(brush, rcContent);
				brush.Dispose();
			}
		}

		#endregion
	}
}
