/*
 * Runs a window for editing styles, working on either a UiStyleManagerBase or a bare UiStyles
 * collection. Whichever one the caller assigns clears the other. The small wrappers near the end
 * send each read or write to the one that is set. Callers must assign EditedStyleManager or
 * EditedStyles before the form loads, because Load stops early when neither is set. Load creates
 * the two preview panels and the edit control, sizes them, wires their events to the tree, and
 * shows the first style. Every edit, load, add or remove then goes through NotifyChanges. That
 * call reports the change to the designer's IComponentChangeService or to the type descriptor
 * context, and repaints style-aware controls on sited forms.
 */
namespace DataDynamics.Shared
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Text;
	using System.Windows.Forms;
	using System.IO;

	using Diag=System.Diagnostics.Debug;

	using DataDynamics.Shared.Design;


	/// <summary>
	/// Style Manager Editor Form. 
	/// </summary>
	public class UiStyleManagerEditorForm : Form
	{
		#region Constructor

		public UiStyleManagerEditorForm()
		{
			InitializeComponent();

			m_StringTable = new StringResources();
            // When true, m_pPropertiesMng stays hidden and the resolved-style panel takes the full
            // width in SizeTreeContainers.
            m_fPreviewCtrlEnable = true;

			m_pStyleManager = null;
			m_pStyles = null;
		}

		#endregion

		#region PROPERTIES

		public System.ComponentModel.Design.ComponentDesigner ComponentDesigner
		{
			// Setting a designer drops any context, so NotifyChanges reports through one channel
			// only.
			set
			{
				m_pDesigner = value;
                m_pContext = null;
			}
		}

		public ITypeDescriptorContext TypeDescriptorContext
		{
			set
			{
				m_pContext = value;
				m_pDesigner = null;
			}
		}

        public UiStyleManagerBase EditedStyleManager
        {
            get { return m_pStyleManager; }
            // Clearing m_pStyles matters because every helper below checks m_pStyles first and
            // uses the manager only when it is null.
            set 
			{ 
				m_pStyleManager = value; 
				m_pStyles = null; 
				BuildCaption();	
			}
        }

		public UiStyles EditedStyles
		{
			get { return m_pStyles; }
			// Setting a bare collection clears the manager; IsPredefinedStyle then always answers
			// false.
			set 
			{ 
				m_pStyles = value; 
				m_pStyleManager = null; 
				BuildCaption();
			}
		}

		#endregion

		#region Overridden

		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Windows Form Designer generated code

        /// <summary>
        /// The order in which buttons are added to mListCmds fixes the indexes 0 to 5 that
        /// CmdToolBar_ButtonClick dispatches on.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UiStyleManagerEditorForm));
            this.mLblStyleName = new System.Windows.Forms.Label();
            this.mCmdClose = new System.Windows.Forms.Button();
            this.ctrlsFastTip = new System.Windows.Forms.ToolTip(this.components);
            this.mListCmds = new System.Windows.Forms.ToolBar();
            this.mCmdLoad = new System.Windows.Forms.ToolBarButton();
            this.mCmdSave = new System.Windows.Forms.ToolBarButton();
            this.mCmdNew = new System.Windows.Forms.ToolBarButton();
            this.mCmdRemove = new System.Windows.Forms.ToolBarButton();
            this.mCmdInheritance = new System.Windows.Forms.ToolBarButton();
            this.mCmdFlat = new System.Windows.Forms.ToolBarButton();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.mSeparatorLine = new System.Windows.Forms.GroupBox();
            this.mTreeStyles = new DataDynamics.Shared.Design.UiStylesTreeCtrl();
            this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
            this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.SuspendLayout();
            // 
            // mLblStyleName
            // 
            this.mLblStyleName.Font = new System.Drawing.Font("Verdana", 14.25F);
            this.mLblStyleName.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.mLblStyleName.Location = new System.Drawing.Point(280, 8);
            this.mLblStyleName.Name = "mLblStyleName";
            this.mLblStyleName.Size = new System.Drawing.Size(320, 24);
            this.mLblStyleName.TabIndex = 5;
            this.mLblStyleName.Text = "Normal";
            this.mLblStyleName.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // mCmdClose
            // 
            this.mCmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.mCmdClose.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.mCmdClose.Location = new System.Drawing.Point(562, 476);
            this.mCmdClose.Name = "mCmdClose";
            this.mCmdClose.Size = new System.Drawing.Size(88, 24);
            this.mCmdClose.TabIndex = 7;
            this.mCmdClose.Text = "Close";
            this.mCmdClose.Click += new System.EventHandler(this.CmdClose_Click);
            // 
            // mListCmds
            // 
            this.mListCmds.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
            this.mListCmds.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.mCmdLoad,
            this.mCmdSave,
            this.mCmdNew,
            this.mCmdRemove,
            this.mCmdInheritance,
            this.mCmdFlat});
            this.mListCmds.ButtonSize = new System.Drawing.Size(17, 16);
            this.mListCmds.Divider = false;
            this.mListCmds.Dock = System.Windows.Forms.DockStyle.None;
            this.mListCmds.DropDownArrows = true;
            this.mListCmds.ImageList = this.imageList1;
            this.mListCmds.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.mListCmds.Location = new System.Drawing.Point(8, 8);
            this.mListCmds.Name = "mListCmds";
            this.mListCmds.ShowToolTips = true;
            this.mListCmds.Size = new System.Drawing.Size(232, 23);
            this.mListCmds.TabIndex = 8;
            this.mListCmds.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.CmdToolBar_ButtonClick);
            // 
            // mCmdLoad
            // 
            this.mCmdLoad.ImageIndex = 4;
            this.mCmdLoad.ToolTipText = "Load styles";
            // 
            // mCmdSave
            // 
            this.mCmdSave.ImageIndex = 5;
            this.mCmdSave.ToolTipText = "Save styles";
            // 
            // mCmdNew
            // 
            this.mCmdNew.ImageIndex = 3;
            this.mCmdNew.ToolTipText = "Create New Style";
            // 
            // mCmdRemove
            // 
            this.mCmdRemove.ImageIndex = 0;
            this.mCmdRemove.ToolTipText = "Remove Selected Style";
            // 
            // mCmdInheritance
            // 
            this.mCmdInheritance.ImageIndex = 1;
            this.mCmdInheritance.ToolTipText = "Show inheritance";
            // 
            // mCmdFlat
            // 
            this.mCmdFlat.ImageIndex = 2;
            this.mCmdFlat.ToolTipText = "Show flat";
            // 
            // imageList1
            // 
            this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Red;
            // 
            // mSeparatorLine
            // 
            this.mSeparatorLine.Location = new System.Drawing.Point(8, 463);
            this.mSeparatorLine.Name = "mSeparatorLine";
            this.mSeparatorLine.Size = new System.Drawing.Size(641, 8);
            this.mSeparatorLine.TabIndex = 9;
            this.mSeparatorLine.TabStop = false;
            // 
            // mTreeStyles
            // 
            this.mTreeStyles.FullRowSelect = true;
            this.mTreeStyles.HideSelection = false;
            this.mTreeStyles.ImageIndex = -1;
            this.mTreeStyles.Indent = 19;
            this.mTreeStyles.ItemHeight = 16;
            this.mTreeStyles.Location = new System.Drawing.Point(8, 29);
            this.mTreeStyles.Name = "mTreeStyles";
            this.mTreeStyles.SelectedImageIndex = -1;
            this.mTreeStyles.ShowLines = false;
            this.mTreeStyles.ShowPlusMinus = false;
            this.mTreeStyles.Size = new System.Drawing.Size(230, 433);
            this.mTreeStyles.StyleNameTemplate = "Style";
            this.mTreeStyles.TabIndex = 10;
            this.mTreeStyles.Type = UiStylesTreeCtrl.DisplayType.Flat;
            this.mTreeStyles.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.mTreeStyles_AfterSelect);
            // 
            // saveFileDialog
            // 
            this.saveFileDialog.FileName = "doc1";
            // 
            // UiStyleManagerEditorForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.ClientSize = new System.Drawing.Size(685, 512);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.mTreeStyles,
            this.mSeparatorLine,
            this.mListCmds,
            this.mCmdClose,
            this.mLblStyleName});
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UiStyleManagerEditorForm";
            this.Resize += new System.EventHandler(this.MainForm_Resize);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.ResumeLayout(false);

        }
		#endregion

		#region Initialization

		/// <summary>
		/// Sizes are derived from the toolbar's top as a common margin, 8 with the layout above.
		/// The order matters: the preview panels must exist before SizeTreeContainers, and
		/// SizeStylePropCtrl reads the resolved panel's Top, so it runs after them.
		/// </summary>
		void MainForm_Load( object sender, EventArgs e )
		{
			// If there are not mandatory components/informations avoid form load 
            if (!this.StylesInitialized)
            {
                return;
            }

			// Default file name offered by the first save dialog, replaced after each successful
			// save or load.
			m_strFileName = m_StringTable.GetString("IDS_STYLE_EDITOR_DEF_STYLES_FILE");

			//Init commands initial positions 
			int nMargin = mListCmds.Top;
			SizeCommandBarItems( nMargin );

			//** Initialize Tree Position
			m_pPropertiesMng = new UiStylePreview();
			m_pSelectedStylePreviewPnl = new UiStylePreview();

			if (m_fPreviewCtrlEnable)
			{
				m_pPropertiesMng.Visible = false;
			}
				
			//** Initialize Styles resizable items
			SizeTreeContainers(nMargin);

			//** Add style edit ctrl
			m_styleEdtCtrl = new UiStyleEditCtrl();
			m_styleEdtCtrl.Style = null;
			// Places the dynamically added edit control after the Close button in tab order.
			m_styleEdtCtrl.TabIndex = mCmdClose.TabIndex + 1;
			m_styleEdtCtrl.StylePropertyChanged += new UiStyleChangedEventHandler(this.StyleChangedHandler);
			m_styleEdtCtrl.BaseStyleChanged += new UiStyleChangedEventHandler(this.StyleBaseChangedHandler);
			// Tree selections reach StyleItemSelectedHandler, which shares the edit control and
			// previews with property edits.
			this.mTreeStyles.UiStyleChanged +=new UiStyleEventHandler(this.StyleItemSelectedHandler);

			//** Initialize resizable styles prop item
			SizeStylePropCtrl(nMargin);


			//** Show Styles previews;
			if (m_pPropertiesMng != null)
				this.Controls.Add(m_pPropertiesMng); 

			this.Controls.Add(m_pSelectedStylePreviewPnl); 
			this.Controls.Add(m_styleEdtCtrl); 
			
			//** Tool tips
			BuildHelpTip();
			CheckSelectedStyle();
			
			//** Initialize tree and style props
			StylesTreeDisplay(UiStylesTreeCtrl.DisplayType.Inheritance);
			// Runs after the tree is built so SearchNode can find and select the first style's
			// node.
			DisplayFirstStyle();

			BuildCaption();
		}
		void MainForm_Resize( object sender, EventArgs e )
		{
			SizeStylesFormItems();
		}
		void CmdClose_Click( object sender, EventArgs e )
		{
			Close();
		}
		#endregion

		#region LOAD/SAVE
		/// <summary>
		/// Saves old file title AND creates a dialog to Save File.
		/// </summary>
		void SaveToolBtn_Click_dlg()
		{
			this.saveFileDialog.AddExtension = true;
			// With AddExtension on, a typed name without extension gets ".styles.xml" appended.
			this.saveFileDialog.DefaultExt = StylesFileExt;
			this.saveFileDialog.FileName = m_strFileName;
			this.saveFileDialog.Filter = StylesFileFilter;
			this.saveFileDialog.Title = m_StringTable.GetString("IDS_STYLE_EDITOR_SAVEFILE_TITLE");
			this.saveFileDialog.ValidateNames = true;

			DialogResult result = this.saveFileDialog.ShowDialog(this);

			// The dialog may still open with nothing edited, but nothing is written then.
			if (result == DialogResult.OK && this.StylesInitialized)
			{
				try
				{
					Stream myStream=null;
                    
					if( (myStream = saveFileDialog.OpenFile()) != null)
					{
						// Writes the XML as UTF-16; the file name is remembered only once the
						// write has completed.
						StreamWriter s=new StreamWriter(myStream, System.Text.Encoding.Unicode);						

						if (s != null)
						{
							string strData = GetStylesXMLData();
							s.Write(strData);
							s.Close();

							m_strFileName = this.saveFileDialog.FileName;
						}

						myStream.Close();
					}
				}
				catch (System.Security.SecurityException ex)
				{
					// Every failure, including security and access errors, is shown in a message
					// box and not rethrown, so the form stays open.
					MessageBox.Show(ex.Message, m_StringTable.GetString("IDS_STYLE_EDITOR_SAVEFILE_ERR_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				catch (System.UnauthorizedAccessException ex)
				{
					MessageBox.Show(ex.Message, m_StringTable.GetString("IDS_STYLE_EDITOR_SAVEFILE_ERR_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, m_StringTable.GetString("IDS_STYLE_EDITOR_SAVEFILE_ERR_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}
		void LoadToolBtn_Click_dlg()
		{
			openFileDialog.DefaultExt = StylesFileExt;
			openFileDialog.Filter = StylesFileFilter;
			openFileDialog.Title = m_StringTable.GetString("IDS_STYLE_EDITOR_LOADFILE_TITLE");

			DialogResult result = openFileDialog.ShowDialog(this);

			if (result == DialogResult.OK && this.StylesInitialized)
			{
				try
				{
					Stream myStream=null;

					if ((myStream = openFileDialog.OpenFile()) != null)
					{
						// Detecting the encoding from the byte order mark lets files written as
						// UTF-16 by the save command read back correctly.
						StreamReader s=new StreamReader(myStream, true);
						if (s != null)
						{
							string strFileData = s.ReadToEnd();
							s.Close();						
					
							//Clear style prop mng
							m_styleEdtCtrl.Style = null;

							//Clear style preview
							if (m_pPropertiesMng != null)
								m_pPropertiesMng.Style = null;

							//Get style data
							SetStylesXMLData(strFileData);				

							m_strFileName = openFileDialog.FileName;
							// For example, a file "c:\a\x.styles.xml" gives the caption
							// "x.styles.xml - " followed by the editor title.
							this.Text = Path.GetFileName(m_strFileName) + " - " + m_strCaption ;

							//Update Display
							StylesTreeDisplay(mTreeStyles.Type);
							DisplayFirstStyle();
                            NotifyChanges();
						}

						myStream.Close();
					}
				}
				catch (System.Security.SecurityException ex)
				{
					MessageBox.Show(ex.Message, m_StringTable.GetString("IDS_STYLE_EDITOR_OPENFILE_ERR_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				catch (System.UnauthorizedAccessException ex)
				{
					MessageBox.Show(ex.Message, m_StringTable.GetString("IDS_STYLE_EDITOR_OPENFILE_ERR_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, m_StringTable.GetString("IDS_STYLE_EDITOR_OPENFILE_ERR_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}
		#endregion

		#region Sizing Items

		/// <summary>
		/// Pins Close to the bottom-right corner and the separator just above it. With a client
		/// area of 685 by 512, margin 8 and an 88 by 24 button: Top = 512 - 32 = 480, Left = 685 -
		/// 8 - 88 = 589, separator Top = 480 - 4 - 8 = 468, separator Width = 685 - 16 = 669.
		/// </summary>
		private void SizeCommandBarItems( int margin )
		{
			// Adjust close command button
			int nTopPos = this.ClientSize.Height - (this.mCmdClose.Height + margin);
			mCmdClose.Top = nTopPos;

			int nCmdLeft = this.ClientSize.Width - margin - mCmdClose.Width; 
			
			// Keeps the button from sliding past the left margin on a very narrow window.
			if (nCmdLeft < margin)
				nCmdLeft = margin;

			mCmdClose.Left = nCmdLeft; 

			// Adjust separator line
			int nSeparatorCmdMargin = 4;
			this.mSeparatorLine.Top = mCmdClose.Top - nSeparatorCmdMargin - margin;
			this.mSeparatorLine.Width = this.ClientSize.Width - 2*margin;

		}

		/// <summary>
		/// Places the 60-pixel preview panels directly above the separator, to the right of the
		/// tree. With width 685, tree right edge 238 and margin 8: nStylesCtrlRightPos = 685 - 238
		/// - 24 = 423.
		/// </summary>
		private void SizeTreeContainers( int margin )
		{		
			int nPropDataContainerHeight = 60;	 

			int nStylesCtrlRightPos = this.ClientSize.Width - mTreeStyles.Right - margin*3;
												
			if (m_pPropertiesMng != null)
			{
				m_pPropertiesMng.Left = mTreeStyles.Right + margin;
				m_pPropertiesMng.Top = mSeparatorLine.Top - nPropDataContainerHeight;
				// Half of 423 is 211, so with previews split, each panel is 211 wide.
				m_pPropertiesMng.Width =  nStylesCtrlRightPos/2;
				m_pPropertiesMng.Height = nPropDataContainerHeight;
			}

			if (m_pSelectedStylePreviewPnl != null)
			{						
				 m_pSelectedStylePreviewPnl.Top = mSeparatorLine.Top - nPropDataContainerHeight;
				 m_pSelectedStylePreviewPnl.Height = nPropDataContainerHeight;

				 //Size to have margin
				if (m_fPreviewCtrlEnable == false)
				 {  
				    // This branch depends on m_pPropertiesMng existing, which Load guarantees by
				    // creating both panels first.
				    m_pSelectedStylePreviewPnl.Left = m_pPropertiesMng.Right + margin;
					m_pSelectedStylePreviewPnl.Width =  m_pPropertiesMng.Width;
				 }
				 else
				 {
                    // In the default single-preview layout the resolved panel starts at 246 and
                    // spans 423 + 8 = 431 pixels.
                    m_pSelectedStylePreviewPnl.Left = mTreeStyles.Right + margin;
					m_pSelectedStylePreviewPnl.Width = nStylesCtrlRightPos + margin;
                 }
				
			}
		}

		private void BuildHelpTip()
		{
			if (m_pPropertiesMng != null)
				ctrlsFastTip.SetToolTip(m_pPropertiesMng, m_StringTable.GetString("IDS_STYLE_EDITOR_STYLE_TIP"));
			
			ctrlsFastTip.SetToolTip(m_pSelectedStylePreviewPnl, m_StringTable.GetString("IDS_STYLE_EDITOR_RES_STYLE_TIP"));
		}

		/// <summary>
		/// Adjust Styles properties item container
		/// </summary>
		/// <param name="margin"></param>
		private void SizeStylePropCtrl( int margin )
		{
			//Adjust style properties Left and sizes. A resize can come before Load has made the
			// edit control, as it does under Mono when the window is created.
			if (this.StylesInitialized == false || this.m_styleEdtCtrl == null) 
                return;

            // The name label sits at the top right, and the edit control fills the space from the
            // label's bottom down to one margin above the preview panels.
            this.mLblStyleName.Top = margin;
            this.mLblStyleName.Left = mTreeStyles.Right + margin;
            this.mLblStyleName.Width = this.ClientSize.Width - margin - mLblStyleName.Left; 

			this.m_styleEdtCtrl.Left = mTreeStyles.Right + margin;
            this.m_styleEdtCtrl.Top = this.mLblStyleName.Bottom;
            this.m_styleEdtCtrl.Width = this.ClientSize.Width - margin - this.m_styleEdtCtrl.Left;
			this.m_styleEdtCtrl.Height  = this.m_pSelectedStylePreviewPnl.Top - this.mLblStyleName.Bottom - margin;
		}
		
		/// <summary>
		/// Runs on every resize and re-lays out all regions in the same order Load uses.
		/// </summary>
		private void SizeStylesFormItems()
		{
			if (this.mTreeStyles == null || this.mListCmds == null)
				return;

			int nMargin = mListCmds.Top;

			// Very short windows are skipped. With margin 8 and a 23-pixel toolbar, the client
			// height must exceed 32 + 23 + 60 = 115.
			if (this.ClientSize.Height > nMargin *4 + mListCmds.Height + 60)
			{
				//Adjust command buttons
				SizeCommandBarItems(nMargin);

				//Adjust Styles 
				this.mTreeStyles.BeginUpdate();

				this.mTreeStyles.Top = this.mListCmds.Bottom + 1;
				// The tree fills from one pixel below the toolbar to two pixels above the
				// separator.
				this.mTreeStyles.Height = this.mSeparatorLine.Top - this.mListCmds.Bottom - 2;

				this.mTreeStyles.EndUpdate();

				//Adjust style List and Styles container
				SizeTreeContainers(nMargin);
				SizeStylePropCtrl(nMargin);
			}
		}

		#endregion

        #region STYLES TREE

        private void StylesTreeDisplay(UiStylesTreeCtrl.DisplayType displayType)
        {
            // The type must be set before Rebuild, which builds the nodes for the chosen view from
            // Styles.
            this.mTreeStyles.Type = displayType;

            this.mTreeStyles.Styles = this.Styles;
            this.mTreeStyles.Rebuild();
        }

        private void SelectStyleInTree(string strStyleName)
        {
            if (!this.StylesInitialized) return;

            // A name that GetStyle cannot resolve leaves the editor and previews unchanged.
            UiStyle style = GetStyle(strStyleName);

            if (style != null)
            {
                this.m_styleEdtCtrl.Style = style;
                
                if (this.m_pPropertiesMng != null)
                {
                    this.m_pPropertiesMng.Style = style;
                    this.m_pPropertiesMng.Text = m_StringTable.GetString("IDS_STYLE_EDITOR_STYLE_TIP");
                }

                // The lower panel shows the style after inheritance is resolved, while
                // m_pPropertiesMng and the edit control hold the style itself.
                this.m_pSelectedStylePreviewPnl.Style = style.ResolvedStyle;
                this.m_pSelectedStylePreviewPnl.Text = m_StringTable.GetString("IDS_STYLE_EDITOR_RES_STYLE_TIP");
            }
        }

        private void DisplayFirstStyle()
        {
            if (this.StylesInitialized)
            {
                // An empty collection leaves nothing to select, so the edit control is cleared.
                if (this.Styles.Count > 0)
                {
                    string strFirstStyle = GetStyleByIndex(0).Name;

                    SelectStyleInTree(strFirstStyle);

                    if (this.mTreeStyles != null)
                    {
                        // Searches the whole tree because in inheritance view the first style may
                        // sit under a base style.
                        TreeNode node = SearchNode(this.mTreeStyles.Nodes, strFirstStyle);

                        if (node != null)
                        {
                            this.mTreeStyles.SelectedNode = node;
                        }
                    }
                }
                else
                {
                    this.m_styleEdtCtrl.Style = null;
                }
            }
        }

        #endregion

        #region Control/Style Changed Events

        private void StyleChangedHandler(object sender, UiStyleChangedEventArgs e)
        {
            DisplayResolvedStyle();
            NotifyChanges();
        }


		private void DisplayResolvedStyle()
		{
            // Reads the current style from m_pPropertiesMng, which SelectStyleInTree keeps in step
            // even while that panel is hidden.
            if (m_pPropertiesMng.Style != null)
            {
                this.m_pSelectedStylePreviewPnl.Style = this.m_pPropertiesMng.Style.ResolvedStyle;                
            }

			// Invalidate controls preview
			this.m_pSelectedStylePreviewPnl.Invalidate();
			this.m_pPropertiesMng.Invalidate();
            // Passing true also repaints the edit control's child controls.
            this.m_styleEdtCtrl.Invalidate(true);
        }

		/// <summary>
		/// Used to update base style in treectrl
		/// </summary>
        private void StyleBaseChangedHandler(object sender, UiStyleChangedEventArgs e)
        {
            //Treat Inheritance View
            if (!(this.mTreeStyles == null || this.mTreeStyles.Type != UiStylesTreeCtrl.DisplayType.Inheritance))
            {
                this.mTreeStyles.Rebuild();
                this.mTreeStyles.SelectStyle(e.Style); 
            }
        }

        private void StyleItemSelectedHandler(object sender, UiStyleEventArgs e)
        {
            if (this.m_styleEdtCtrl != null)
            {
                // The tree's own selection event sets the edited style, then the previews and
                // change notification follow as for a property edit.
                this.m_styleEdtCtrl.Style = e.Style;
            }

            DisplayResolvedStyle();
            NotifyChanges();
        }
		#endregion

        #region Styles Properties CTRLS As DLGITEMS

        private void CheckSelectedStyle()
		{
			if (this.StylesInitialized == false) 
                return;

            // Reads the selected node's text, or an empty string when nothing is selected.
            string strSelStyle = SelectedStyleName;
            bool fHasName = strSelStyle.Length > 0;
            bool fExists = fHasName && Contains(strSelStyle);

            if (fExists)
                IsPredefinedStyle(strSelStyle);

            IsPredefinedStyle(SelectedStyleName);
		}

        /// <summary>
        /// Update Selected node, selected style and update Display prop view
        /// </summary>
        private void mTreeStyles_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (e.Node != null)
            {
                // Style names are taken from the selected node's text, which must match a style
                // name for the lookups below.
                string strSelNodeText = SelectedStyleName;

                //Update Selected Style
                UiStyle item = this.GetStyle(strSelNodeText);

                if (item != null)
                {
                    if (this.m_pStyleManager != null)
                    {
                        // Styles edited through a manager are tied back to it as their owner
                        // before being shown.
                        item.OwnerManager = this.m_pStyleManager;
                    }
                }

                this.mLblStyleName.Text = strSelNodeText;
                SelectStyleInTree(strSelNodeText);

                CheckSelectedStyle();
            }
        }

        #endregion

        #region Create New/Remove Styles

        private void CmdToolBar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			ToolBar cmdToolbar = sender as ToolBar;
            
			if (cmdToolbar == null) 
				return;
		
			// The button's index in the toolbar picks the command. The order is 0 load, 1 save, 2
			// new, 3 remove, 4 inheritance view and 5 flat view.
			int ncmdId = cmdToolbar.Buttons.IndexOf(e.Button);
			
			if (ncmdId == 0)
			{
				//Call Load dlg
				LoadToolBtn_Click_dlg();
			}
			if (ncmdId == 1)
			{
				//Call Save dlg
				SaveToolBtn_Click_dlg();
			}
			else if (ncmdId == 2)
			{
				//Create new style
				CmdCreateNewStyle();
			}
			else if (ncmdId == 3)
			{
				//Remove Selected Style
				bool bRes = CmdRemoveSelStyle();
			
				// CmdRemoveSelStyle returns false both when no node is selected and when the tree
				// refuses the removal.
				if (!bRes) 
					MessageBox.Show("Style is NOT removed");
			}
			else if (ncmdId == 4)
			{
				//Call Inheritance tree view
				this.StylesTreeDisplay(UiStylesTreeCtrl.DisplayType.Inheritance);
			}
			else if (ncmdId == 5)
			{
				//Call Flat tree view
				this.StylesTreeDisplay(UiStylesTreeCtrl.DisplayType.Flat);
			}
		}

		private void NotifyChanges()
		{
			// A designer takes precedence. Its change service is told that the bare collection
			// changed, or, failing that, the manager. Only when no designer is set is the context
			// told instead.
			if (m_pDesigner != null)
			{
				IComponentChangeService componentChangeSrv = null;

				// The cast assumes the designer passed in is a UiStyleManagerDesigner.
				componentChangeSrv = ((UiStyleManagerDesigner)m_pDesigner).GetService(typeof(IComponentChangeService)) as IComponentChangeService;

				if (componentChangeSrv != null)
				{
					if (m_pStyles != null)
					{
						componentChangeSrv.OnComponentChanged(m_pStyles, null, null, null);
					}
					else
					{
						componentChangeSrv.OnComponentChanged(m_pStyleManager, null, null, null);
					}
				}
			}
			else if (m_pContext != null)
			{
				m_pContext.OnComponentChanged();
			}

			if (m_pStyleManager != null && m_pStyleManager.Site != null)
			{
				// Looks only at components whose runtime type is exactly Form; derived form types
				// do not match this comparison.
				foreach (IComponent c in m_pStyleManager.Site.Container.Components)
				{
					if (c.GetType().Equals(typeof(Form)))
					{
						Form frm = c as Form;
						
						if (frm != null)
						{
							foreach (object o in frm.Controls)
							{
								UpdateControlByType(o);
							}
						}
					}
				}
			}
		}

        /// <summary>
        /// Walks the control tree depth-first, repainting each IuiStyleManagerClient so it picks up
        /// edited styles, and descends into every child whether or not the parent is a client.
        /// </summary>
        private void UpdateControlByType(object cmpnt)
        {
			Control ctrl = cmpnt as Control;

            if (ctrl != null)
            {
				IuiStyleManagerClient client = ctrl as IuiStyleManagerClient;
				if (client != null)
                    ctrl.Invalidate();

                foreach (object o in ctrl.Controls)
                {
                    UpdateControlByType(o);
                }
            }
        }

		private bool TryRenameStyle(string szOldStyle, string szNewStyle)
		{
			bool fRes = true;

			try
			{
				// Only UiStyleNameExistsException is turned into false; any other exception from
				// the lookup or rename propagates.
				GetStyle(szOldStyle).Name = szNewStyle;
			}
			catch (UiStyleNameExistsException)
			{
				fRes = false;
			}

			return fRes;
		}

		private void CmdCreateNewStyle()
		{	
			// The tree control creates the style relative to the selected node; a null result
			// means nothing was added and nothing is reported.
			UiStyle newStyle = this.mTreeStyles.CmdAddNewStyle(this.mTreeStyles.SelectedNode);

            if (newStyle != null)
            {
                if (m_pStyleManager != null)
                {
                    newStyle.OwnerManager = m_pStyleManager;
                }
                
				NotifyChanges();
			}
		}

		private bool CmdRemoveSelStyle()
		{	
			bool bRes = false;

            if (this.mTreeStyles.SelectedNode != null)
            {
                bRes = this.mTreeStyles.CmdRemoveNode(this.mTreeStyles.SelectedNode);
            }

            if (bRes)
            {
                NotifyChanges();
            }

            return bRes;
		}
		
		/// <summary>
		/// Depth-first, pre-order search that returns the first node whose Text matches exactly, or
		/// null when none matches or either argument is null.
		/// </summary>
		private TreeNode SearchNode(TreeNodeCollection somenodes, string strnodetext)
		{
			if (somenodes == null || strnodetext == null) 
                return null;

			TreeNode found = null;

			foreach (TreeNode node in somenodes)
			{
				if (node.Text == strnodetext)
				{
					found = node;
					break;
				}

				found = SearchNode(node.Nodes, strnodetext);

				if (found != null) 
                    break;
			}

			return found;
		}

		/// <summary>
		/// True only for a non-empty name that exists and is not predefined. When editing a bare
		/// collection no style is predefined, so any existing name counts.
		/// </summary>
		private bool IsUserStyle(string strStyleName)
		{
			bool fHasName = strStyleName != null && strStyleName.Length > 0;
			bool fExists = fHasName && Contains(strStyleName);
			bool fPredefined = fExists && IsPredefinedStyle(strStyleName);

			return fHasName && fExists && !fPredefined;
		}

		private string SelectedStyleName
		{
			get{ return (this.mTreeStyles.SelectedNode != null ?this.mTreeStyles.SelectedNode.Text : ""); }
		}

		/// <summary>
		/// Tries Style1, Style2 and so on and returns the first free name; if Style1 and Style2
		/// exist it returns Style3. The loop stops at Style32767, which is returned when every
		/// earlier name is taken.
		/// </summary>
		private string GetNewStyleName()
		{
			string strName = "";
			string strTemplate = "Style";

			for (int i = 1; i < 32768; i++)
			{
				strName = strTemplate + i.ToString();

				if (!Contains(strName))
					break;
			}

			return strName;
		}

		#endregion

		#region CLOSE
		protected override bool ProcessDialogChar(char ch)
		{
			// Ctrl+C closes the form, consuming the key.
			if ((ch == 'C' || ch == 'c') && ModifierKeys == Keys.Control)
			{
				Close();
				return true;
			}
			return base.ProcessDialogChar (ch);
		}
		#endregion

		#region module

		/// <summary>
		/// Used as the dialogs' default extension and matched by the filter's *.styles.xml pattern.
		/// </summary>
		private const string StylesFileExt = "styles.xml";
		private const string StylesFileFilter = "DataDynamics style files (*.styles.xml)|*.styles.xml|All files (*.*)|*.*";

		private StringResources m_StringTable;
		string m_strFileName; 
		bool m_fPreviewCtrlEnable;

		private string m_strCaption;

		private bool StylesInitialized
		{
			// True when either store is set; most methods return early or skip their work when it
			// is false.
			get { return (m_pStyles != null || m_pStyleManager != null);	}
		}
		private UiStyles Styles
		{
			// The manager is used when no bare collection is set, so callers must have checked
			// StylesInitialized first.
			get { return (this.m_pStyles == null ? m_pStyleManager.Styles : m_pStyles); }
		}
		private bool Contains(string szStyleName)
		{
			return (this.m_pStyles != null ? this.m_pStyles.Contains(szStyleName) : this.m_pStyleManager.Contains(szStyleName));
		}
		private bool IsPredefinedStyle(string szStyleName)
		{
			return (this.m_pStyles != null ? false : this.m_pStyleManager.IsPredefined(szStyleName));
		}

		private UiStyle GetStyleByIndex(int nAt)
		{
			return (this.m_pStyles != null ?  m_pStyles[nAt] : m_pStyleManager[nAt]);
		}

		private UiStyle GetStyle(string szname)
		{
			return (this.m_pStyles != null? m_pStyles[szname] :  m_pStyleManager[szname]);
		}

		private void AddStyle(UiStyle newStyle, string szNewName)
		{
			if (m_pStyles != null)
			{
				m_pStyles.Add(newStyle, szNewName);
			}
			else
			{
				m_pStyleManager.Add(newStyle, szNewName);
			}
		}

		private void RemoveStyle(string szName)
		{
			if (this.m_pStyles != null)
			{
				m_pStyles.Remove(szName);
			}
			 else
			{
				m_pStyleManager.Remove(szName);
			}
		}

        private string GetStylesXMLData()
        {
            return (this.m_pStyles != null ? m_pStyles.ToXml() : m_pStyleManager.ToXml());
        }

        private void SetStylesXMLData(string szData)
        {
            if (this.m_pStyles != null)
            {
                m_pStyles.FromXml(szData);
            }
            else
            {
                m_pStyleManager.FromXml(szData);
            }
        }

		private void BuildCaption()
		{
			// The title reflects which kind of object is edited; a later load prefixes it with the
			// file name.
			if (this.m_pStyles != null)
            {
                m_strCaption = m_StringTable.GetString("IDS_STYLESDESIGNER_TITLE");
            }
            else
            {
                m_strCaption = m_StringTable.GetString("IDS_STYLEMANAGERDESIGNER_TITLE");
            }

			this.Text = m_strCaption;
		}
		#endregion

		#region MODULE DATA
		//Container
		private ToolBarButton mCmdFlat;
		private ToolBarButton mCmdLoad;
		private ToolBarButton mCmdSave;
		private ToolBarButton mCmdNew; 
		private ToolBarButton mCmdRemove; 
		private ToolBarButton mCmdInheritance; 
		private System.ComponentModel.IContainer components;
		private ToolBar mListCmds;
			private ImageList imageList1;

		#endregion

		#region DATA

		private GroupBox mSeparatorLine;
        private UiStylesTreeCtrl mTreeStyles;
        private Label mLblStyleName;
        private ToolTip ctrlsFastTip;
        private SaveFileDialog saveFileDialog;
        private OpenFileDialog openFileDialog;
        private Button mCmdClose;

		//Control data
		private UiStylePreview m_pPropertiesMng;
		/// <summary>
		/// Panel showing the style after inheritance is resolved; m_pPropertiesMng shows the
		/// unresolved style and is hidden by default.
		/// </summary>
		private UiStylePreview m_pSelectedStylePreviewPnl; 
		private UiStyleEditCtrl m_styleEdtCtrl;

		//Designer stuff
		private System.ComponentModel.Design.ComponentDesigner m_pDesigner;
		/// <summary>
		/// Only one of m_pDesigner and m_pContext is non-null, as each property setter clears the
		/// other.
		/// </summary>
		private System.ComponentModel.ITypeDescriptorContext m_pContext;

		//Data storage
		private UiStyleManagerBase m_pStyleManager;
		/// <summary>
		/// At most one of m_pStyleManager and m_pStyles is non-null; the EditedStyleManager and
		/// EditedStyles setters keep it so.
		/// </summary>
		private UiStyles m_pStyles;

		#endregion
	}
}
