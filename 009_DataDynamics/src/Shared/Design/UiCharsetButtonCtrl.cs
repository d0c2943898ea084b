/*
 * A label button whose choices are fixed integer keys paired with display names, filled in by the
 * constructor. Its drop-down is a UiLabelListBoxCtrl given the same table, style and current
 * value. A pick in the list comes back through the inherited OnItemPicked.
 */
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
    [ToolboxItem(false)]
    public class UiCharsetButtonCtrl : UiLabelButtonCtrl
    {
        public UiCharsetButtonCtrl()
        {
            LabelItems = new Hashtable();
            LabelItems.Add (0, "Western");
            LabelItems.Add (178, "Arabic");
            LabelItems.Add (186, "Baltic");
            LabelItems.Add (136, "Chinese");
            LabelItems.Add (1, "Default");
            LabelItems.Add (238, "Eastern Europe");
            LabelItems.Add (161, "Greek");
            LabelItems.Add (177, "Hebrew");
            LabelItems.Add (204, "Russian");
            LabelItems.Add (2, "Symbol");
            LabelItems.Add (222, "Thai");
            LabelItems.Add (162, "Turkish");
            LabelItems.Add (163, "Vietnamese");
        }

        protected override Control CreateDropDownControl()
        {
            // Unlike the UiLabelButtonCtrl version, this list is not given SampleWidth.
            UiLabelListBoxCtrl list = new UiLabelListBoxCtrl();

            list.EditedStyle = EditedStyle;
            list.EditedProperty = EditedProperty;
            list.LabelItems = LabelItems;
            list.EnumValue = EnumValue;
            list.StylePropertyChanged += new UiStyleChangedEventHandler(OnItemPicked);

            return list;
        }
    }
}
