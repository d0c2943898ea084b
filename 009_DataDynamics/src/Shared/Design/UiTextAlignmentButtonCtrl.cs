/*
 * A text-alignment enum button that opens a UiTextAlignPicker as its drop-down. The current
 * EnumValue is cast to Alignment to preselect it, and picks go back through the inherited
 * OnItemPicked.
 */
namespace DataDynamics.Shared.Design
{
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	///	Summary description for UiTextAlignmentButtonCtrl.
	/// </summary>
	[System.ComponentModel.ToolboxItem(false)]
	public class UiTextAlignmentButtonCtrl : UiEnumButtonCtrl
	{
		public UiTextAlignmentButtonCtrl()
		{
		}


		/// <summary>
		/// The item painter is registered before the base drawing runs, so the base call already
		/// has it.
		/// </summary>
		protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			DrawStyledContent(gr, dr, rcContent, style);
			SetItemPainter(new ItemSamplePainter(DrawAlignmentSample));
			base.DrawContent(gr, dr, rcContent, style);
		}

		internal static void DrawAlignmentSample(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle)
		{

		}

		protected override Control CreateDropDownControl()
		{
			UiTextAlignPicker picker = new UiTextAlignPicker();
			picker.EditedStyle = EditedStyle;
			picker.EditedProperty = EditedProperty;
			picker.Alignment = (Alignment)EnumValue;
			picker.StylePropertyChanged += new UiStyleChangedEventHandler(OnItemPicked);
			return picker;
		}
	}
}
