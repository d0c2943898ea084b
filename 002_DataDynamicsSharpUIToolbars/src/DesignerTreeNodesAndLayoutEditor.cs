/*
 * Wraps toolbar objects in WinForms tree nodes for the toolbar designer, and supplies the
 * property-grid editor that opens that designer. Each node class stores the object it stands for
 * and takes its label from that object's name, so a selected node leads back to its Command, Tool
 * and Band, Band, Pane or ToolWindow. The editor finds the UiToolbarManager behind the edited
 * object and opens at most one ToolbarsDesignerForm per manager as a modal dialog. While that
 * dialog is open it sets DesignerShowing, which GetEditStyle reads.
 */
using System;
using System.Collections.Generic;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class CommandTreeNode : System.Windows.Forms.TreeNode
	{
		private Command m_command;
		private bool m_isSubCommand;

		/// <summary>
		/// The node text is always the command's Name; isSubCommand is only stored and read back
		/// through IsSubCommand.
		/// </summary>
		internal CommandTreeNode(Command command, bool isSubCommand):
			base(command.Name)
		{
			this.m_command = command;
			this.m_isSubCommand = isSubCommand;
		}

		internal Command WrappedCommand
		{
			get { return this.m_command; }
		}

		internal bool IsSubCommand
		{
			get { return this.m_isSubCommand; }
		}
	}



	internal class CategoryTreeNode : System.Windows.Forms.TreeNode
	{
		internal CategoryTreeNode(string category, System.Windows.Forms.TreeNode[] nodes):
			base(category, nodes)
		{
		}

		internal CategoryTreeNode(string category)
			: base(category)
		{
		}
	}



	internal class ToolTreeNode : System.Windows.Forms.TreeNode
	{
		private Tool m_tool;
		private Band m_band;

		internal ToolTreeNode(Tool tool, Band band):
			base(tool.Name)
		{
			this.m_tool = tool;
			this.m_band = band;
		}

		internal ToolTreeNode(Tool tool, Band band, System.Windows.Forms.TreeNode[] nodes):
			base(tool.Name, nodes)
		{
			this.m_tool = tool;
			this.m_band = band;
		}

		internal Tool BoundTool
		{
			get { return this.m_tool; }
		}

		internal Band BoundBand
		{
			get { return this.m_band; }
		}
	}



	internal class BandTreeNode : System.Windows.Forms.TreeNode
	{
		private Band m_band;

		/// <summary>
		/// A sited band, as on a design surface, is labelled with its site name; an unsited one
		/// falls back to its own Name.
		/// </summary>
		internal BandTreeNode(Band band):
			base(band.Site == null ? band.Name : band.Site.Name)
		{
			this.m_band = band;
		}

		internal BandTreeNode(Band band, System.Windows.Forms.TreeNode[] nodes):
			base(band.Site == null ? band.Name : band.Site.Name, nodes)
		{
			this.m_band = band;
		}

		internal Band BoundBand
		{
			get { return this.m_band; }
		}
	}



	internal class TabbedGroupTreeNode : System.Windows.Forms.TreeNode
	{
		private Pane m_pane;

		/// <summary>
		/// The label is fixed text rather than taken from the pane, and GroupPane can be replaced
		/// after construction.
		/// </summary>
		internal TabbedGroupTreeNode(Pane pane, System.Windows.Forms.TreeNode[] nodes) :
			base("Tabbed ToolWindow Group", nodes)
		{
			this.m_pane = pane;
		}

		internal Pane GroupPane
		{
			get { return this.m_pane; }
			set { this.m_pane = value; }
		}
	}



	internal class ToolWindowTreeNode : System.Windows.Forms.TreeNode
	{
		private ToolWindow m_toolWindow;

		internal ToolWindowTreeNode(ToolWindow tw)
			: base(tw.Name)
		{
			this.m_toolWindow = tw;
		}

		internal ToolWindow HostedToolWindow
		{
			get { return this.m_toolWindow; }
			set { this.m_toolWindow = value; }
		}
	}
}

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Type editor for the Bands and ToolWindows properties of
	/// the UiToolbarManager.
	/// </summary>
	public class ToolbarLayoutTypeEditor : System.Drawing.Design.UITypeEditor
	{
		/// <summary>
		/// Returns None while the designer is already open for the manager of a Command or Band.
		/// Any other non-null instance gets Modal, including a Tool or ToolWindow, whose manager is
		/// not looked up here. A null context or instance defers to the base class.
		/// </summary>
		public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
		{
			if (context!=null && context.Instance!=null)
			{
				UiToolbarManager uiManager = null;
				if (context.Instance is Command)
					uiManager = ((Command)context.Instance).UiToolbarManager;
				else if (context.Instance is Band)
					uiManager = ((Band)context.Instance).UiToolbarManager;


				if (uiManager!=null && uiManager.DesignerShowing)
					return System.Drawing.Design.UITypeEditorEditStyle.None;
				else
					return System.Drawing.Design.UITypeEditorEditStyle.Modal;
			}
			return base.GetEditStyle (context);
		}

		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value)
		{
			if (context!=null && context.Instance!=null && provider!=null)
			{
				UiToolbarManager uiManager = null;
				int selIndex = 0;

				// A Tool reaches its manager through its ParentBand. Any instance of another type
				// leaves uiManager null, and no designer is shown.
				if (context.Instance is Command)
					uiManager = ((Command)context.Instance).UiToolbarManager;
				else if (context.Instance is Tool)
					uiManager = ((Tool)context.Instance).ParentBand.UiToolbarManager;
				else if (context.Instance is ToolWindow)
					uiManager = ((ToolWindow)context.Instance).UiToolbarManager;
                else if (context.Instance is UiToolbarManager)
                    uiManager = context.Instance as UiToolbarManager;
				else if (context.Instance is Band)
					uiManager = ((Band)context.Instance).UiToolbarManager;


				if (uiManager!=null)
				{
					// The designer registers itself in OwnedPopupForms below, so finding one here
					// means this manager already has a designer open.
					bool createForm = true;

					foreach (System.Windows.Forms.Form frm in uiManager.OwnedPopupForms)
					{
						if (frm is ToolbarsDesignerForm)
						{
							createForm = false;
							break;
						}
					}

					if (createForm)
					{
						ToolbarsDesignerForm frmToolbarDesigner = new ToolbarsDesignerForm(uiManager);
						// The designer is made an owned form of the host form only for the
						// lifetime of the dialog, and is released again after ShowDialog returns.
						if (uiManager.Parent.FindForm() != null)
						{
							uiManager.Parent.FindForm().AddOwnedForm(frmToolbarDesigner);
						}
						uiManager.OwnedPopupForms.Add(frmToolbarDesigner);

                        // Bands and Tools open tab 1, ToolWindows opens tab 2, and any other
                        // property keeps tab 0.
                        switch (context.PropertyDescriptor.Name)
                        {
                            case "Bands":
                                selIndex = 1;
                                break;
                            case "Tools":
                                selIndex = 1;
                                break;
                            case "ToolWindows":
                                selIndex = 2;
                                break;
                        }
                        
						// Adjust the selected index
						frmToolbarDesigner.DesignerTabs.SelectedIndex = selIndex;

						// Show the form
						System.Windows.Forms.Design.IWindowsFormsEditorService winFormsEditorSvc = (System.Windows.Forms.Design.IWindowsFormsEditorService)provider.GetService(typeof (System.Windows.Forms.Design.IWindowsFormsEditorService));
						// DesignerShowing is true only across the blocking ShowDialog call, so
						// GetEditStyle reports None for that span.
						uiManager.DesignerShowing = true;
						winFormsEditorSvc.ShowDialog(frmToolbarDesigner);
						uiManager.DesignerShowing = false;

						if ((uiManager.Parent.FindForm()) != null)
						{
							uiManager.Parent.FindForm().RemoveOwnedForm(frmToolbarDesigner);
						}

                        uiManager.OwnedPopupForms.Remove(frmToolbarDesigner);

						winFormsEditorSvc = null;

						// The designer is unregistered before disposal, so a later edit finds no
						// designer and can open a fresh one.
						frmToolbarDesigner.Dispose();
					}
				}
			}

			// Don't change the value here because changes
			// to the object graph will be serialized via
			// code dom thereby affecting the designer's
			// InitializeComponent method.
			return value;
		}
	}
}
