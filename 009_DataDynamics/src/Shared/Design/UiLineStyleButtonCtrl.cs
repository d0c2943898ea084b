/*
 * A style-editor button for a border line style. Its samples come from DrawLineSample, which draws
 * a short 3-pixel top border in the chosen style. The same static painter draws both the button
 * face and, once registered as the item painter, the entries of its list.
 */
namespace DataDynamics.Shared.Design
{
	using System.Drawing;

	/// <summary>
	///	Summary description for UiLineStyleButtonCtrl.
	/// </summary>
	[System.ComponentModel.ToolboxItem(false)]
	public class UiLineStyleButtonCtrl : UiEnumButtonCtrl
	{
		public UiLineStyleButtonCtrl()
		{
			SampleWidth = 28;
		}

		/// <summary>
		/// Resets to the enum member whose value is 0.
		/// </summary>
		protected override void ResetValue()
		{
			EnumValue = 0;
		}

		/// <summary>
		/// The painter is registered again on every draw. The button's own sample is drawn only
		/// while an edited style is attached.
		/// </summary>
		protected override void DrawContent (Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			DrawStyledContent(gr, dr, rcContent, style);
			SetItemPainter(new ItemSamplePainter(DrawLineSample));
			if(EditedStyle != null)
			{
				DrawLineSample(gr, rcContent, EnumValue, null);
			}
		}

		/// <summary>
		/// Fills the area with the control colour, then draws only the top border of a temporary
		/// style onto a rectangle moved down near the middle. For example, Top 0 and Bottom 20 give
		/// Y = (0 + 20 - 3) / 2 = 8, so the 3-pixel line sits at rows 8 to 10. The integer is cast
		/// straight to BorderStyle, so it must be a valid member value.
		/// </summary>
		internal static void DrawLineSample(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle)
		{
			using(Brush b = new SolidBrush(SystemColors.Control))
			{
				gr.FillRectangle(b, rcContent);
				Rectangle rcClient = rcContent;
				rcClient.Y = (rcContent.Top + rcContent.Bottom - 3)/2;
				UiStyle style = new UiStyle();
				style.BorderTop.Style = (BorderStyle)enumValue;
				style.BorderTop.Color = SystemColors.ControlDark;
				style.BorderTop.Width = 3;
				Drawing drawing = new Drawing();
				drawing.DrawBorders(gr, style, rcClient);
			}
		}
	}
}
