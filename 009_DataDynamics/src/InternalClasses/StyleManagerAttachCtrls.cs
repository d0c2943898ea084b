/*
 * Shows a dialog that lists the controls on the design surface that implement
 * IuiStyleManagerClient, and lets the user attach each one to one style manager, or detach it, by
 * checking or unchecking it. The caller must set ComponentDesigner and StyleManager before showing
 * the form, because the Load handler reads both to fill the list through the designer's
 * IReferenceService. Items that start checked and bold are controls already using this manager.
 * Each later check change goes through OnItemChecked, which sets or clears the client's
 * StyleManager and reports the change through IComponentChangeService so the designer records it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Resources;

namespace DataDynamics.InternalClasses
{
	public class StyleManagerAttachCtrls : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnSelectAll;
		private System.Windows.Forms.Button btnDeselectAll;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ListView lvControls;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Designer of the style manager being edited. Its component's site supplies the reference
		/// service, and the designer itself, cast to UiStyleManagerDesigner, supplies the component
		/// change service.
		/// </summary>
		private ComponentDesigner _designer;
		private DataDynamics.Shared.UiStyleManagerBase _styleManager;
		/// <summary>
		/// Bold version of the list font, created on Load and used to mark attached items.
		/// </summary>
		private Font fnt;
		/// <summary>
		/// While this is true, OnItemChecked ignores ItemCheck events, so check marks set during
		/// loading attach or detach nothing.
		/// </summary>
		private bool _itemCheckedFlag;

		public StyleManagerAttachCtrls()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public System.ComponentModel.Design.ComponentDesigner ComponentDesigner
		{
			set
			{
				this._designer = value;
			}
		}
		
		

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(StyleManagerAttachCtrls));
            this.btnSelectAll = new System.Windows.Forms.Button();
            this.btnDeselectAll = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.lvControls = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // btnSelectAll
            // 
            this.btnSelectAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectAll.Location = new System.Drawing.Point(304, 8);
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.Size = new System.Drawing.Size(96, 23);
            this.btnSelectAll.TabIndex = 1;
            this.btnSelectAll.Text = "&Select All";
            this.btnSelectAll.Click += new System.EventHandler(this.OnSelectAll);
            // 
            // btnDeselectAll
            // 
            this.btnDeselectAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDeselectAll.Location = new System.Drawing.Point(304, 40);
            this.btnDeselectAll.Name = "btnDeselectAll";
            this.btnDeselectAll.Size = new System.Drawing.Size(96, 23);
            this.btnDeselectAll.TabIndex = 2;
            this.btnDeselectAll.Text = "&Deselect All";
            this.btnDeselectAll.Click += new System.EventHandler(this.OnDeselectAll);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.Location = new System.Drawing.Point(304, 328);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(96, 23);
            this.btnClose.TabIndex = 5;
            this.btnClose.Text = "&Close";
            this.btnClose.Click += new System.EventHandler(this.OnClose);
            // 
            // lvControls
            // 
            this.lvControls.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvControls.CheckBoxes = true;
            this.lvControls.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.lvControls.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lvControls.FullRowSelect = true;
            this.lvControls.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lvControls.HideSelection = false;
            this.lvControls.LabelWrap = false;
            this.lvControls.Location = new System.Drawing.Point(8, 8);
            this.lvControls.Name = "lvControls";
            this.lvControls.Size = new System.Drawing.Size(288, 344);
            this.lvControls.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvControls.TabIndex = 0;
            this.lvControls.View = System.Windows.Forms.View.Details;
            this.lvControls.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.OnItemChecked);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Name";
            this.columnHeader1.Width = 160;
            // 
            // StyleManagerAttachCtrls
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(408, 358);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lvControls,
            this.btnClose,
            this.btnDeselectAll,
            this.btnSelectAll});
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "StyleManagerAttachCtrls";
            this.Text = "Attach SharpUI Controls";
            this.Load += new System.EventHandler(this.StyleManagerAttachControls_Load);
            this.ResumeLayout(false);

		}
		#endregion

		public DataDynamics.Shared.UiStyleManagerBase StyleManager
		{
			set
			{
				this._styleManager = value;
			}
			get
			{
				return this._styleManager;
			}
		}
			
		private void LoadIteemsIntoListView(System.Windows.Forms.ListView listView)
		{
			
			_itemCheckedFlag = true;

			listView.Items.Clear();
			// The header is hidden, so the single column is sized to span the list's client width.
			listView.Columns[0].Width = listView.ClientSize.Width - 2;
			
			// This needs _designer set and its component sited. The reference service returns the
			// objects of the given type in the design container.
			IReferenceService rs  = (IReferenceService)_designer.Component.Site.GetService(typeof(IReferenceService));
			
			if(rs != null)
			{
				object[] refs = rs.GetReferences(typeof(DataDynamics.Shared.IuiStyleManagerClient));
				if(refs !=null)
				{
					foreach (object obj in refs)
					{
						Control c = obj as Control;
						if(c != null)
						{
							DataDynamics.Shared.IuiStyleManagerClient styleClient =c as DataDynamics.Shared.IuiStyleManagerClient;
							if(styleClient != null)
							{
								string s = rs.GetName(c);
								ListViewItem li = new ListViewItem(s);
								// The control is kept in Tag so the check handler can reach the
								// client again.
								li.Tag = c;
								if(styleClient != null)
								{
									// This is a reference comparison: only controls already using
									// this exact manager start checked and bold.
									if(styleClient.StyleManager == _styleManager)
									{
										li.Checked = true;
										li.Font = fnt;
									}
								}
								listView.Items.Add(li);
							}
						}
					}
				}	
			}

			_itemCheckedFlag = false;
		}

		private void CheckItemsInListView(System.Windows.Forms.ListView listView)
		{
			if(listView != null)
			{
				int count = listView.Items.Count;
				for(int i=0;i<count;i++)
				{
					// Each change raises ItemCheck with the flag cleared, so OnItemChecked
					// attaches or detaches every item one at a time.
					listView.Items[i].Checked = true;
				}
			}
		}

		private void UncheckItemsInListView(System.Windows.Forms.ListView listView)
		{
			if(listView != null)
			{
				int count = listView.Items.Count;
				for(int i=0;i<count;i++)
				{
					listView.Items[i].Checked = false;
				}
			}			
		}

		private void AttachOrDetachCtrlToStyleManager(bool doAttach, ListViewItem clickedItem, System.Windows.Forms.ListView listView, DataDynamics.Shared.UiStyleManagerBase sm)
		{
			if(doAttach)
			{
				DataDynamics.Shared.IuiStyleManagerClient clientToAttach = clickedItem.Tag as DataDynamics.Shared.IuiStyleManagerClient;
				if(clientToAttach != null)
				{
					clientToAttach.StyleManager = _styleManager as DataDynamics.Shared.UiStyleManager;
					clickedItem.Font = fnt;
					ChangeDesignerSerialization(clientToAttach);
				}
			}
			else
			{
				DataDynamics.Shared.IuiStyleManagerClient clientToDetach = clickedItem.Tag as DataDynamics.Shared.IuiStyleManagerClient;
				if(clientToDetach != null)
				{
					clientToDetach.StyleManager = null;
					// Restores the list's regular font to show the control is no longer attached.
					clickedItem.Font = listView.Font;
					ChangeDesignerSerialization(clientToDetach);
				}
			}
		}

		private void ChangeDesignerSerialization(object control)
		{
			if(_designer != null)
			{
				IComponentChangeService componentChange = null;
				componentChange=(IComponentChangeService)(((DataDynamics.Shared.UiStyleManagerDesigner)_designer).GetService(typeof(IComponentChangeService)));
				if(componentChange != null)
				{
					// Signals a change to the control with no member or values given, so the
					// designer treats the whole control as modified and keeps its new
					// StyleManager.
					componentChange.OnComponentChanged(control,null,null,null);
				}
			}
		}

		//event handlers
		private void StyleManagerAttachControls_Load(object sender, System.EventArgs e)
		{
			fnt = new Font(this.lvControls.Font, FontStyle.Bold);
			LoadIteemsIntoListView(this.lvControls);
		}

		private void OnSelectAll(object sender, System.EventArgs e)
		{
			CheckItemsInListView(this.lvControls);
		}

		private void OnDeselectAll(object sender, System.EventArgs e)
		{
			UncheckItemsInListView(this.lvControls);
		}

		private void OnClose(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void OnItemChecked(object sender, ItemCheckEventArgs e)
		{
			//if event if checked flag is set then this item check event was fired by checking or unchecking
			//a specific item in the LoadItemsIntoListView method
			if(!_itemCheckedFlag) 
			{
				// ItemCheck fires before the item's state changes, so the new state comes from
				// e.NewValue rather than from the item's Checked property.
				ListViewItem clickedItem = this.lvControls.Items[e.Index];
				bool doAttach = (e.NewValue==CheckState.Checked);
				AttachOrDetachCtrlToStyleManager(doAttach, clickedItem, this.lvControls, this._styleManager);

			}
		}
	}
}
