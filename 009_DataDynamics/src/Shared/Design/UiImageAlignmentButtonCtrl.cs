/*
 * Enum button for an image alignment value whose drop-down is a UiImageAlignPicker instead of a
 * list. The registered sample painter draws nothing, so the button's content comes from the styled
 * background and the base class drawing.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiImageAlignmentButtonCtrl : UiEnumButtonCtrl
	{
		public UiImageAlignmentButtonCtrl()
		{
		}

        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			DrawStyledContent(gr, dr, rcContent, style);
			SetItemPainter(new ItemSamplePainter(DrawImageAlignmentSample));
			base.DrawContent(gr, dr, rcContent, style);
		}

		#region DrawImageAlignmentSample

		/// <summary>
		/// Draws nothing for any value or style.
		/// </summary>
		internal static void DrawImageAlignmentSample(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle)
		{
		}

		#endregion

		protected override System.Windows.Forms.Control CreateDropDownControl()
		{
			UiImageAlignPicker child = new UiImageAlignPicker();
			child.EditedStyle = this.EditedStyle;
			child.EditedProperty = this.EditedProperty;
			// The stored integer is cast to ImageAlignment, so EnumValue must hold a value of that
			// enum.
			child.Alignment = (ImageAlignment)this.EnumValue;
			child.StylePropertyChanged+=new UiStyleChangedEventHandler(OnItemPicked);
			return child;
		}
	}
}
