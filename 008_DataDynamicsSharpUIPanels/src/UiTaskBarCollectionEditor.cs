/*
 * A collection editor for the task bar's group collection. After the base class stores the edited
 * items, it asks the owning task bar to run RemoveUnusedControls.
 */
using System;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms.Design;

namespace DataDynamics.SharpUI.Panels
{
    public class UiTaskBarCollectionEditor : CollectionEditor
    {
        public UiTaskBarCollectionEditor(Type type) : base(type)
        {
        }

        protected override object SetItems(object editValue, object[] value)
        {
            object result = base.SetItems(editValue, value);
            UiTaskBar taskBar = null;
            // Only a UiTaskBarGroupCollection carries a TaskBar, so any other edit value skips the
            // cleanup.
            if (editValue is UiTaskBarGroupCollection)
            {
                taskBar = ((UiTaskBarGroupCollection)editValue).TaskBar;
            }
            if (taskBar != null)
            {
                taskBar.RemoveUnusedControls();
            }
            return result;
        }
    }
}
