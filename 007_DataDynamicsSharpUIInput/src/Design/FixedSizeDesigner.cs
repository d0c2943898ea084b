/*
 * Gives design-time controls a selection frame that can be moved or locked but shows no resize
 * handles.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Input.Design
{
    /// <summary>
    /// Designer for controls that can be moved but not resized.
    /// </summary>
    public class FixedSizeDesigner : System.Windows.Forms.Design.ControlDesigner
    {
        #region Constructors
		/// <summary>
		/// Constructor.
		/// </summary>
		public FixedSizeDesigner()
		{
		}
        #endregion

        #region Methods
        public override System.Windows.Forms.Design.SelectionRules SelectionRules
        {
            get
            {
                System.Windows.Forms.Design.SelectionRules rules = 
                    System.Windows.Forms.Design.SelectionRules.Visible;

                // Only the Locked flag is taken from the base rules. Other base flags, such as the
                // sizing ones, are dropped, and an unlocked control gets Moveable.
                if ((base.SelectionRules & System.Windows.Forms.Design.SelectionRules.Locked) != 0)
                    rules |= System.Windows.Forms.Design.SelectionRules.Locked;
                else
                    rules |= System.Windows.Forms.Design.SelectionRules.Moveable;

                return rules;
            }
        }
        #endregion
    }
}
