/*
 * Designer for the style manager component that adds two verbs to its design-time menu. One verb
 * opens UiStyleManagerEditorForm to edit the manager's styles, and the other opens
 * StyleManagerAttachCtrls to choose which controls use it. Both dialogs receive this designer so
 * they can reach designer services, and both cast the component stored by Initialize to
 * UiStyleManager.
 */
using System;
using System.ComponentModel ;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.Resources;
using System.Text;

namespace DataDynamics.Shared
{
	public class UiStyleManagerDesigner : ComponentDesigner
	{
		
		private StringResources rm;
		private IComponent m_Component;
		private DesignerVerbCollection verbs = null;
		private DesignerVerb editStyleManagersVerb = null;
		private DesignerVerb editAttachCtrlsStyleManagersVerb = null;

		public UiStyleManagerDesigner()
		{
			rm = new StringResources();
		}

		/// <summary>
		/// Public wrapper over the protected base GetService; StyleManagerAttachCtrls calls it to
		/// obtain IComponentChangeService.
		/// </summary>
		public object GetService(Type serviceType)
		{
			return base.GetService(serviceType);
		}		
		
		public override DesignerVerbCollection Verbs
		{
		
			get 
			{
				// The verbs are built once and cached. Their labels come from the string
				// resources, and a failure there is shown in message boxes, leaving only the verbs
				// added before it.
				if(verbs==null)
				{
					verbs = new DesignerVerbCollection();
	                try
	                {
	                    editStyleManagersVerb = new DesignerVerb(rm.GetString("IDS_MNU_EDIT_MANAGERSTYLES"), new EventHandler(OnEditStyles));
	                    verbs.Add(editStyleManagersVerb);

	                    editAttachCtrlsStyleManagersVerb = new DesignerVerb(rm.GetString("IDS_MNU_CONNECT_CONTROLS"), new EventHandler(OnEditAttachControls));
	                    verbs.Add(editAttachCtrlsStyleManagersVerb);
	                }
	                catch (Exception e)
	                {
	                    MessageBox.Show("Caught in Verbs");
	                    MessageBox.Show(e.ToString());
	                }
				}

				return verbs;
			}
		}
		
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		public override void Initialize(IComponent component)
		{
			// Kept for the verb handlers, which cast it to UiStyleManager.
			m_Component = component;
			base.Initialize(component);		
		}

		private void OnEditStyles(object sender, EventArgs e)
		{
            try
            {
                UiStyleManagerEditorForm sef = new UiStyleManagerEditorForm();
                {
                    sef.Text = sef.Text + " : " + m_Component.ToString();
                    sef.EditedStyleManager = (UiStyleManager)m_Component;
                    sef.ComponentDesigner = this;
                    sef.Left = 100;
                    sef.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Caught in OnEditStyles");
                MessageBox.Show(ex.ToString());
            }
		}

		private void OnEditAttachControls(object sender, EventArgs e)
		{
            // Runs only when the component is sited in a designer host that has a container;
            // otherwise the verb does nothing.
            if(Component!=null && Component.Site!=null)
            {
                IDesignerHost dh = (IDesignerHost)Component.Site.GetService(typeof(IDesignerHost));
                if (dh != null)
                {
                    IContainer c = dh.Container;
                    if (c != null)
                    {
                        DataDynamics.InternalClasses.StyleManagerAttachCtrls sec = new DataDynamics.InternalClasses.StyleManagerAttachCtrls();
                        sec.StyleManager = (UiStyleManager)m_Component;
                        sec.ComponentDesigner = this;
                        string s= rm.GetString("IDS_CONECT_CONTROLS_TITLE");
                        // The resource string is used as a format string, with the component's
                        // text inserted into it.
                        sec.Text = String.Format(s, m_Component.ToString());
                        sec.ShowDialog();
                    }
                }
            }
		}
	}
}
