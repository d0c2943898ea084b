/*
 * Supplies design-time behavior for a tab page. Initialize subscribes to the designer's selection
 * and component-change services. When this page is deleted in the designer, the page is taken out
 * of its tab view's TabPages, wrapped in changing/changed notifications so the designer records
 * the edit. Painting draws a locked frame while the page is selected and a dashed border
 * otherwise.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Implements the design-time behavior of a UiTabPage class.
	/// </summary>
	/// <seealso cref="UiTabPage">UiTabPage</seealso>
	public class UiTabPageDesigner : ParentControlDesigner
	{		
		#region SelectionRules

		public override System.Windows.Forms.Design.SelectionRules SelectionRules
		{
			get
			{
				// Locked with Visible lets the page be selected and shown but not dragged or
				// resized by the user.
				return SelectionRules.Locked | SelectionRules.Visible;
			}
		}

		#endregion

		#region Initialize

		public override void Initialize(IComponent component)
		{
			base.Initialize(component);

			ISelectionService selectionService = Control.Site.GetService(typeof(ISelectionService)) as ISelectionService;
			selectionService.SelectionChanged += OnSelectionChanged;

			IComponentChangeService changeService = Control.Site.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
			changeService.ComponentRemoving += OnComponentRemoving;
		}

		private void OnSelectionChanged(object sender, EventArgs e)
		{
		}

		private void OnComponentRemoving(object sender, ComponentEventArgs e)
		{
			// ComponentRemoving is raised for every component being removed, so only this
			// designer's own page is handled.
			if (e.Component == Component)
			{
				UiTabPage page = e.Component as UiTabPage;
				// Removal runs only while the page is still in its tab view's collection.
				if (page.TabView != null && page.TabView.Site != null && page.TabView.TabPages.Contains(page))
				{
					IComponentChangeService changeService = page.TabView.Site.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
					if (changeService != null)
					{
						MemberDescriptor tabPagesMemberDescriptor = TypeDescriptor.GetProperties(page.TabView)["TabPages"];						
						// Raising OnComponentChanging before Remove and OnComponentChanged after
						// it tells the designer that the TabPages property changed.
						changeService.OnComponentChanging(page.TabView, tabPagesMemberDescriptor);
					}

					page.TabView.TabPages.Remove(page);
					if (changeService != null)
					{						
						MemberDescriptor tabPagesMemberDescriptor = TypeDescriptor.GetProperties(page.TabView)["TabPages"];						
						changeService.OnComponentChanged(page.TabView, tabPagesMemberDescriptor, null, null);
					}
				}
			}
		}

		#endregion

		#region OnPaintAdornments

		protected override void OnPaintAdornments(PaintEventArgs pe)
		{
			base.OnPaintAdornments (pe);

			ISelectionService selectionService = Control.Site.GetService(typeof(ISelectionService)) as ISelectionService;
			if (selectionService.GetComponentSelected(Component))
			{
				// The last argument is true only when this page is the primary selection.
				ControlPaint.DrawLockedFrame(pe.Graphics, Control.ClientRectangle, (selectionService.PrimarySelection == Component));
			}
			else
			{				
				ControlPaint.DrawBorder(pe.Graphics, Control.ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Dashed);
			}
		}

		#endregion
		
	}
}
