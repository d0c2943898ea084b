/*
 * Shows an enum-typed property as a drop-down checked list with one item per named, nonzero
 * member, then rebuilds the value from the names left checked. Members whose value is zero get no
 * item; one of them stands for the value only when every item ends up unchecked.
 */
namespace DataDynamics.Shared
{
	using System;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;

    #region UiFlagsTypeEditor

    public class UiFlagsTypeEditor : UITypeEditor
    {
        #region Overrides

        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.DropDown;
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (value != null && value.GetType().IsEnum)
            {
                int originalValue = (int) value;
                IWindowsFormsEditorService srv =
                    provider.GetService(typeof (IWindowsFormsEditorService)) as IWindowsFormsEditorService;

                CheckedListBox lb = new CheckedListBox();
                string[] names = Enum.GetNames(value.GetType());
                Array values = Enum.GetValues(value.GetType());
                int numValues = names.Length;
                if (numValues == 0)
                {
                    // An enum with no members leaves the value to the base editor.
                    return base.EditValue(context, provider, value);
                }

                for (int i = 0; i < numValues; i++)
                {
                    if (names[i] != null && names[i].Length > 0)
                    {
                        int singleValue = (int) values.GetValue(i);
                        if (singleValue != 0)
                        {
                            // An item starts checked when its bits share any bit with the current
                            // value. With A=1 and B=2, the value 3 checks both items.
                            lb.Items.Add(names[i], ((originalValue & singleValue) != 0));
                        }
                    }
                }

                lb.CheckOnClick = true;
                lb.Height = lb.GetItemHeight(0) + lb.PreferredHeight;
                // DropDownControl returns only once the drop-down closes, so the checked items
                // read below are the user's final choice.
                srv.DropDownControl(lb);

                // The checked names are joined with ", ", for example "A, B". Enum.Parse then ORs
                // them back into one value, here 3.
                string newValueString = string.Empty;

                for (int i = 0; i < numValues; i++)
                {
                    if (names[i] != null && names[i].Length > 0)
                    {
                        int singleValue = (int) values.GetValue(i);
                        if (singleValue != 0)
                        {
                            if (lb.CheckedItems.Contains(names[i]))
                            {
                                if (newValueString.Length != 0) newValueString += ", ";
                                newValueString += names[i];
                            }
                        }
                        else if (lb.CheckedItems.Count == 0)
                        {
                            // With nothing checked, the zero-valued member's name becomes the
                            // whole result, and the loop stops at it.
                            newValueString = names[i];
                            break;
                        }
                    }
                }

                value = Enum.Parse(value.GetType(), newValueString, false);
                return value;
            }
            return base.EditValue(context, provider, value);
        }

        #endregion Overrides
    }

    #endregion UiFlagsTypeEditor
}
