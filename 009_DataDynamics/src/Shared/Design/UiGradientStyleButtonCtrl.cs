/*
 * Enum button for a gradient direction that previews each choice by painting the edited style's
 * background with that gradient, for the current value and for list rows through the registered
 * sample painter.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiGradientStyleButtonCtrl : UiEnumButtonCtrl
	{
		public UiGradientStyleButtonCtrl()
		{
			SampleWidth = 28;
		}

        protected override void ResetValue()
		{
			if(EditedStyle != null)
			{
				// Reads the gradient style nested in the edited style's background options.
				EnumValue = (int)EditedStyle.BackOptions.GradientOptions.Style;
			}
		}
		
        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			DrawStyledContent(gr, dr, rcContent, style);
			SetItemPainter(new ItemSamplePainter(DrawGradientStyleSample));
			if(EditedStyle != null)
			{
				rcContent.Inflate(-1, -1);
				DrawGradientStyleSample(gr, rcContent, EnumValue, EditedStyle);
			}
		}

		#region DrawGradientStyleSample

		internal static void DrawGradientStyleSample(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle)
		{
			// Without a style nothing is drawn.
			if (editedStyle != null)
			{
				// The preview is built on the clone: any image is removed, the fill is forced to
				// Gradient with the requested direction, and empty start or end colors are
				// replaced by ControlLight and ControlDark so the gradient has two visible ends.
				using(UiStyle style = (UiStyle)editedStyle.Clone())
				{
					if (style.BackOptions.Image != null)
						style.BackOptions.Image = null;
					style.BackOptions.Style = FillStyle.Gradient;
					GradientOptions go = style.BackOptions.GradientOptions;
					go.Style = (GradientStyle)enumValue;
					if (go.StartColor.IsEmpty) go.StartColor = SystemColors.ControlLight;
					if (go.EndColor.IsEmpty) go.EndColor = SystemColors.ControlDark;
					Drawing drawing = new Drawing();
					drawing.DrawBackground(gr, style, rcContent);
					style.Dispose();
				}
			}
		}

		#endregion
	}
}
