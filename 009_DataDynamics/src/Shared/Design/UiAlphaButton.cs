/*
 * A drop-down editor button for the alpha level of an edited style's background. It keeps its own
 * AlphaLevel, seeds it from EditedStyle.BackOptions and opens a UiAlphaLevelPicker. It paints a
 * sample of that level over the style's back color. When the picker raises Picked, the value is
 * copied back and the style-changed event is raised.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
    [ToolboxItem(false)]
    public class UiAlphaButton : UiButtonCtrl
    {
        byte alphaLevel = 255;

        public byte AlphaLevel
        {
            get {return alphaLevel;}
            set
            {
                alphaLevel = value;
                // Refreshes an open picker from the values stored in the edited style;
                // HostedControl is set only while the base class shows a drop-down.
                UpdateEditedState(HostedControl as UiAlphaLevelPicker);
            }
        }

        /// <summary>
        /// Reloads only the field from the style; an open picker is left as it is.
        /// </summary>
        protected override void ResetValue()
        {
            if (EditedStyle != null) 
                alphaLevel = EditedStyle.BackOptions.AlphaLevel;
        }

        protected override void OnEditedStyleChanged()
        {
            if (EditedStyle != null) 
                this.AlphaLevel = EditedStyle.BackOptions.AlphaLevel;

            Invalidate();
        }

        protected override Control CreateDropDownControl()
        {
            UiAlphaLevelPicker picker = new UiAlphaLevelPicker();
            
            UpdateEditedState(picker);

            picker.Picked += new EventHandler(color_picked);
            // Set after UpdateEditedState, so the picker starts from this button's current value
            // rather than the value stored in the style.
            picker.AlphaLevel = this.AlphaLevel;

            return picker;
        }

        protected override void DrawContent(Graphics gr, Drawing dr, 
            Rectangle rcContent, UiStyle style)
        {
            // Nothing is painted until an edited style is attached, because the sample needs its
            // back color.
            if (EditedStyle != null)
                UiAlphaLevelPicker.DrawAlphaSample(gr, rcContent, AlphaLevel, EditedStyle.BackColor);
        }

        void color_picked(object sender, EventArgs e)
        {
            UiAlphaLevelPicker picker = sender as UiAlphaLevelPicker;
            if (picker != null) {
                // Copied back before listeners are notified, so handlers of the style-changed
                // event see the picked value.
                AlphaLevel = picker.AlphaLevel;
                NotifyStyleChanged();
            }
        }

        void UpdateEditedState(UiAlphaLevelPicker picker)
        { 
            if (picker != null && EditedStyle != null) {
                picker.AlphaLevel = EditedStyle.BackOptions.AlphaLevel;
                picker.SampleColor = EditedStyle.BackColor;
            }
        }
    }

    /// <summary>
    /// Passed to ButtonDropDown handlers; setting CancelDrop to true keeps the drop-down from
    /// opening.
    /// </summary>
    public class ButtonDropDownEventArgs : EventArgs
    {
        bool cancelDrop;

        public bool CancelDrop
        {
            get {return cancelDrop;}
            set {cancelDrop = value;}
        }
    }
}
