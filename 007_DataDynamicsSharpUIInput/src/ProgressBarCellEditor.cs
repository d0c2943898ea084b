/*
 * Declares an empty public editor class with only a parameterless constructor.
 */
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input
{
    #region ProgressCellEditor

    public class ProgressBarCellEditor  
    {
        public ProgressBarCellEditor()
        {
            
        }
    }

    #endregion
}
