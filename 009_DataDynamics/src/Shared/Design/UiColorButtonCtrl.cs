/*
 * A color editor button that keeps a selected color and 16 custom colors, and paints the selected
 * color into the content area. It opens a UiColorPicker seeded with both. When the picker reports
 * a new color, the button stores it together with the picker's custom colors, so they carry over
 * to the next drop-down, and then raises the style-changed event.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
    [ToolboxItem(false)]
    public class UiColorButtonCtrl : UiButtonCtrl
    {
        Color selectedColor = Color.Empty;
        Color[] customColors;

        public UiColorButtonCtrl()
        {
            selectedColor = Color.Empty;

            // Sixteen slots, each starting as opaque white, since FromArgb with three arguments
            // gives alpha 255.
            customColors = new Color[16];
            for (int i = 0; i < customColors.Length; i++) {
                Color clr = Color.FromArgb (255, 255, 255);
                customColors[i] = clr;
            }
        }

        public Color SelectedColor
        {
            get {return selectedColor;}
            set
            {
                selectedColor = value;

                // Also mirrored into StyleContent as a solid fill.
                StyleContent.BackColor = value;
                StyleContent.BackOptions.Style = FillStyle.Solid;
            }
        }

        protected override void ResetValue()
        {
            SelectedColor = Color.Empty;
        }

        protected override Control CreateDropDownControl()
        {
            UiColorPicker picker = new UiColorPicker();
            picker.CustomColors = customColors;
            picker.SelectedColor = selectedColor;
            picker.Picked += new ColorChangeEventHandler(color_picked);
            return picker;
        }

        protected override void OnEditedStyleChanged()
        {
            Invalidate();
        }

        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
        {
            // Nothing is painted until an edited style is attached.
            if (EditedStyle != null) {
                Brush brDrawColor = new SolidBrush(selectedColor);
                gr.FillRectangle(brDrawColor, rcContent);
            }
        }

        void color_picked(object sender, ColorChangeArgs e)
        {
            // HostedControl is the picker only while the base class's drop-down is open.
            UiColorPicker picker = HostedControl as UiColorPicker;

            SelectedColor = e.NewColor;
            customColors = picker.CustomColors;

            NotifyStyleChanged();
            Invalidate();
        }
    }
}
