/*
 * Designer for the input controls that limits resize handles for auto-sized controls and adds one
 * verb that opens a style editor dialog for the control. After the dialog closes, the dialog's
 * dirty flags decide whether the control, its StyleManager, or both are reported to
 * IComponentChangeService.
 */
using System;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace DataDynamics.SharpUI.Input.Design
{
	public class UiControlStylesDesigner : ControlDesigner
	{
		#region Constructor

		public UiControlStylesDesigner()
		{
		}

		#endregion

		#region Methods

		/// <summary>
		/// Hides the protected base GetService with a public method that forwards to it.
		/// </summary>
		public new object GetService(Type serviceType)
		{
			return base.GetService(serviceType);
		}

		#endregion

		#region Overridden Properties

		#region SelectionRules

		public override SelectionRules SelectionRules
		{
			get
			{
				bool bAutoSize = false;
				bool bWidthOnly = false;

				// Only auto-sized controls get custom rules. A multiline UiTextBox always counts
				// as not auto-sized, and UiLabel is limited to moving.
				if (this.Control is UiControlWithButtonBase)
				{
					UiControlWithButtonBase ctrl = (UiControlWithButtonBase)this.Control;

					if (ctrl != null)
					{
						bAutoSize = ctrl.AutoSize;
					}
				}
				else if (this.Control is UiTextBox)
				{
					UiTextBox ctrl = (UiTextBox)this.Control;

					if ((ctrl != null) && (ctrl.Multiline == false))
					{
						bAutoSize = ctrl.AutoSize;
					}
				}
				else if (this.Control is UiLabel)
				{
					UiLabel ctrl = (UiLabel)this.Control;

					bWidthOnly = true;

					if (ctrl != null)
					{
						bAutoSize = ctrl.AutoSize;
					}
				}

				//Check
				if (bAutoSize == false)
				{
					return base.SelectionRules;
				}

				SelectionRules rules = SelectionRules.Visible;
				
				// A locked control stays locked and non-sizable. Auto-sized controls other than
				// labels keep move plus left and right sizing, but never top or bottom sizing.
				if ((SelectionRules.Locked & base.SelectionRules) != 0)
 				{
					rules |= SelectionRules.Locked;
				}
				else if (bWidthOnly)
				{
					rules |= SelectionRules.Moveable;
				}
				else
				{
					rules |= SelectionRules.Moveable | SelectionRules.LeftSizeable | SelectionRules.RightSizeable;
				}
					
				return rules;
			}
		}

		#endregion

		#region Verbs

		public override System.ComponentModel.Design.DesignerVerbCollection Verbs
		{
			get
			{
				// The verb list is built once on first access and cached, with its menu text taken
				// from the localized string resources.
				if (m_verbs == null)
				{
					ControlStringsProvider mgr = new ControlStringsProvider();
					
					m_verbs = new DesignerVerbCollection();
					DesignerVerb verb = new DesignerVerb(mgr.GetLocalizedString("IDS_MNU_CONTROLSTYLES"),
						new EventHandler(OnSetStyleAttributes));					
					
					m_verbs.Add(verb);
				}

				return m_verbs;
			}
		}

		#endregion

		#endregion

		#region Private Members

		private DesignerVerbCollection m_verbs;

		#endregion

		#region Overridden methods
		
		protected override void Dispose(bool disposing)
		{
			base.Dispose (disposing);
		}

		#endregion
		
		#region OnSetStyleAttributes
		private void OnSetStyleAttributes(object sender, System.EventArgs e)
		{
			UiControlBase ctrl = (UiControlBase)this.Control;

			UiControlStylesEditor dlg = new UiControlStylesEditor(ctrl);

			// Left is set before ShowDialog, so the dialog opens at that horizontal position.
			dlg.Left = 100;

			dlg.ShowDialog();

			SyncDataForm(dlg.IsDirty);
		}
	
		/// <summary>
		/// dirty is a bit set: bit 1 reports the control itself, and bit 2 reports its StyleManager
		/// when present. For example, 3 reports both, and 0 returns at once.
		/// </summary>
		private void SyncDataForm(int dirty)
		{
			if (dirty == 0)
			{
				return;
			}

			IComponentChangeService frmService = null;
      
			// Uses the designer's own GetService. With no change service available, nothing is
			// reported.
			frmService = (this.GetService(typeof(System.ComponentModel.Design.IComponentChangeService)) as System.ComponentModel.Design.IComponentChangeService);

			if (frmService != null)
			{
				if ((dirty & 1) !=0)
				{
					frmService.OnComponentChanged(this.Control, null, null, null);
				}

				if ((dirty & 2) !=0)
				{				
					UiControlBase ctrl = (UiControlBase)this.Control;

					if (ctrl.StyleManager != null)
					{
						frmService.OnComponentChanged(ctrl.StyleManager, null, null, null);
					}				
				}
			}
		}
		#endregion
	}
}
