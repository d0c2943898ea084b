/*
 * Provides design-time support for UiTabView. Four verbs add, remove and edit tab pages and edit
 * styles. GetHitTest lets a click on an unselected tab reach the control once the view is
 * selected. The designer acts as its own IWindowsFormsEditorService and service provider, so the
 * TabPages collection editor receives this object together with a DesignerPropertyContext that
 * forwards service requests and change notifications. Style edits are reported through the
 * component change service according to the dirty flags the editor returns.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;

namespace DataDynamics.SharpUI.Panels
{
	public class UiTabViewDesigner : ControlDesigner, IWindowsFormsEditorService, IServiceProvider
	{
		/// <summary>
		/// Fetched in Initialize. GetHitTest checks it for null before use.
		/// </summary>
		private ISelectionService selectionService;
		/// <summary>
		/// Built on first access to Verbs and then reused.
		/// </summary>
		private DesignerVerbCollection verbs;

		public override void Initialize(IComponent theComponent)
		{
			base.Initialize(theComponent);
			selectionService = GetService (typeof (ISelectionService)) as ISelectionService;
		}

		public override DesignerVerbCollection Verbs
		{
			get
			{
				if (verbs == null)
				{
					verbs = new DesignerVerbCollection();
					DesignerVerb dv;

					dv = new DesignerVerb("Add Tab", new EventHandler(OnAddClick));
					verbs.Add(dv);

					dv = new DesignerVerb("Remove Tab", new EventHandler(OnRemoveClick));
					verbs.Add(dv);

					dv = new DesignerVerb("Edit TabPages...", new EventHandler(OnEditTabsClick));
					verbs.Add(dv);

					dv = new DesignerVerb("Edit Styles...", new EventHandler(OnEditStylesClick));
					verbs.Add(dv);
				}
				return verbs;
			}
		}

		private void OnEditStylesClick (object sender, EventArgs e)
		{
			// EvaluationShown is set to true only while the styles editor is constructed, and is
			// restored before the dialog opens.
			bool backup = LicenseChecker.EvaluationShown;
			LicenseChecker.EvaluationShown = true;

			UiControlStylesEditor editor = new UiControlStylesEditor((IPanelControl)Control);

			LicenseChecker.EvaluationShown = backup;

			editor.ShowDialog();
			// IsDirty is a bit set that EndDesign turns into change notifications.
			EndDesign(editor.IsDirty);
		}

		private void OnEditTabsClick (object sender, EventArgs e)
		{
            // Finds the editor registered for the TabPages property type and runs it with this
            // designer as the service provider, so the editor gets IWindowsFormsEditorService from
            // here.
            PropertyDescriptor pd = TypeDescriptor.GetProperties(Control)["TabPages"];

           UITypeEditor gie = (UITypeEditor)TypeDescriptor.GetEditor(pd.PropertyType, typeof(UITypeEditor));
            gie.EditValue(new DesignerPropertyContext(this, pd), this, pd.GetValue(Component));
		}

		private void OnAddClick(object sender, EventArgs e)
		{
			IDesignerHost dh = GetService(typeof(IDesignerHost)) as IDesignerHost;
			// Creating the page through the host adds it to the design container; its generated
			// Name also becomes the tab text.
			UiTabPage host = dh.CreateComponent(typeof (UiTabPage)) as UiTabPage;
			host.Text = host.Name;
			((UiTabView)Control).TabPages.Add(host);
		}

		private void OnRemoveClick(object sender, EventArgs e)
		{
			// The selected page is removed from the collection before its component is destroyed.
			// With no selection, nothing happens.
			UiTabPage host = ((UiTabView)Control).SelectedTab;
			if (host != null) 
			{
				IDesignerHost dh = GetService(typeof(IDesignerHost)) as IDesignerHost;
				((UiTabView)Control).TabPages.Remove(host);
				dh.DestroyComponent(host);
			}
		}

		/// <summary>
		/// Returning true sends the mouse to the control instead of the designer. In the tab strip
		/// that happens only for a tab other than the selected one, and only once the view is
		/// selected. The rest of the strip and the client area stay with the designer, and anything
		/// else is left to the base.
		/// </summary>
		protected override bool GetHitTest(Point point)
		{
			UiTabView tabView = Control as UiTabView;

			Point pt = tabView.PointToClient (point);
			// If the mouse is in the (small) strip of the TabView control, we have to
			// determine what's under the mouse. This hack allows a user to select another tab
			// instead of the TabView control.
			if (tabView.TabsArea.Contains (pt))
			{
				// Check if the TabView is selected and then inspect the tabs.
				if ((selectionService != null) && selectionService.GetComponentSelected (Component))
				{
					UiTabPage tab = tabView.TabAtPoint (pt);
					if ((tab != null) && (tab != tabView.SelectedTab))
					{
						return true;
					}
				}

				return false;
			}
			if (tabView.ClientRectangle.Contains (pt))
			{
				return false;
			}

			return base.GetHitTest (point);
		}

		/// <summary>
		/// Bit 1 flags the tab view as changed and bit 2 its StyleManager, if it has one. For
		/// example, a value of 3 raises both notifications, and 0 returns at once.
		/// </summary>
		private void EndDesign(int dirty)
		{
			if (dirty == 0)
			{
				return;
			}

			IComponentChangeService cs = null;
			cs = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
   
			if (cs != null) 
			{
				if ((dirty & 1) != 0)
				{
					cs.OnComponentChanged (Control, null, null, null);
				}
				if ((dirty & 2) != 0)
				{
					if (((UiTabView)Control).StyleManager!=null)
					{
						cs.OnComponentChanged(((UiTabView)Control).StyleManager, null, null, null);
					}
				}
			}
   
		}

		#region IWindowsFormsEditorService
   
		/// <summary>
		/// Both drop-down members are no-ops.
		/// </summary>
		public void DropDownControl(Control control)
		{
		}

		public void CloseDropDown()
		{
		}

		/// <summary>
		/// Shows the editor's dialog modally and returns its result.
		/// </summary>
		public System.Windows.Forms.DialogResult ShowDialog (Form dialog)
		{
			return dialog.ShowDialog();
		}
   
		#endregion

		#region IServiceProvider
   
		/// <summary>
		/// Answers IWindowsFormsEditorService with this designer and forwards every other request
		/// to the component's site.
		/// </summary>
		object IServiceProvider.GetService(Type serviceType)
		{
			if (serviceType == typeof(IWindowsFormsEditorService)) 
			{
				return this;
			}

			return ((IServiceProvider)Component.Site).GetService(serviceType);
		}
   
		#endregion

		#region class UiTabViewDesigner.DesignerPropertyContext

		/// <summary>
		/// Context handed to the TabPages editor. It describes the tab view and its TabPages
		/// property and routes services through the designer.
		/// </summary>
		private class DesignerPropertyContext : ITypeDescriptorContext, IServiceProvider
		{
			private UiTabViewDesigner m_designer;
			private PropertyDescriptor m_propDescriptor;

			public DesignerPropertyContext(UiTabViewDesigner designer, PropertyDescriptor propDescriptor)
			{
				m_designer = designer;
				m_propDescriptor = propDescriptor;
			}

			private IComponentChangeService ComponentChangeService
			{
				get 
				{
					return(IComponentChangeService)GetService(typeof(IComponentChangeService));
				}
			}


			#region IServiceProvider Members

			public object GetService(Type serviceType)
			{
				// Resolves services through the designer's inherited GetService.
				return m_designer.GetService(serviceType);
			}

			#endregion

			#region ITypeDescriptorContext Members

			IContainer ITypeDescriptorContext.Container
			{
				get { return m_designer.Component.Site.Container; }
			}

			public object ComponentInstance 
			{
				get { return m_designer.Component; }
			}

			public PropertyDescriptor TargetProperty
			{
				get { return m_propDescriptor; }
			}

			object ITypeDescriptorContext.Instance
			{
				get { return ComponentInstance; }
			}

			PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
			{
				get { return TargetProperty; }
			}

			/// <summary>
			/// Signals the host after the editor has changed TabPages, with no old or new value
			/// given.
			/// </summary>
			void ITypeDescriptorContext.OnComponentChanged()
			{
				if (ComponentChangeService != null)
				{
					ComponentChangeService.OnComponentChanged(ComponentInstance, TargetProperty, null, null);
				}
			}

			/// <summary>
			/// A canceled checkout returns false so the editor abandons the change; any other
			/// checkout failure is rethrown.
			/// </summary>
			bool ITypeDescriptorContext.OnComponentChanging()
			{
				if (ComponentChangeService != null)
				{
					try 
					{
						ComponentChangeService.OnComponentChanging(ComponentInstance, TargetProperty);
					}
					catch (CheckoutException coEx)
					{
						if (coEx == CheckoutException.Canceled)
						{
							return false;
						}
						throw coEx;
					}
				}
				return true;
			}

			#endregion
		}

		#endregion
	}
}
