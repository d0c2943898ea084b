/*
 * Enum button for a hatch pattern that previews each pattern as a swatch in the edited style's
 * colors, for the current value and, through the registered sample painter, for list rows.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiHatchStyleButtonCtrl : UiEnumButtonCtrl
	{
		public UiHatchStyleButtonCtrl()
		{
			SampleWidth = 28;
		}

        protected override void ResetValue()
		{
			if(EditedStyle != null)
			{
				// Reads the hatch pattern stored in the edited style's background options.
				EnumValue = (int)EditedStyle.BackOptions.HatchStyle;
			}
		}
		
        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			DrawStyledContent(gr, dr, rcContent, style);
			SetItemPainter(new ItemSamplePainter(DrawHatchStyleSample));
			if(EditedStyle != null)
			{
				// Inset one pixel on every side before drawing.
				rcContent.Inflate(-1, -1);
				DrawHatchStyleSample(gr, rcContent, EnumValue, EditedStyle);
			}
		}

		#region DrawHatchStyleSample

		internal static void DrawHatchStyleSample(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle)
		{
			HatchStyle hatchStyle = (HatchStyle)enumValue;
			
			// ControlDark is the back color when there is no style or its back color is empty; the
			// fore color then stays Color.Empty.
			Color backClr = SystemColors.ControlDark;
			Color foreClr = Color.Empty;
			if (editedStyle != null)
			{
				if (!editedStyle.BackColor.IsEmpty)
					backClr = editedStyle.BackColor;
				if (!editedStyle.ForeColor.IsEmpty)
					foreClr = editedStyle.ForeColor;
			}

			// The integer is cast straight to HatchStyle, with the fore color for the hatch lines
			// and the back color for the gaps.
			Brush brush = new HatchBrush(hatchStyle, foreClr, backClr);
			try
			{
				gr.FillRectangle(brush, rcContent);
				brush.Dispose();
			}
			finally
			{
				((IDisposable)brush).Dispose();
			}
		}

		#endregion
	}
}
