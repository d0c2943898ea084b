/*
 * Runs the drop-down window of a color combo: it builds the requested color panels and reports the
 * colors picked in them. With more than one of the Custom, Web and System panels it shows them on
 * tabs, otherwise one panel fills the window, and the honeycomb flag always gives a single panel.
 * Panels call back through the IColorPickerHost methods, which raise ColorChanged with closeWindow
 * false for a preview and true for a commit. mCurrentContent is the visible panel: the single
 * layout sets it at construction, the tabbed layout in OnTabChanged, first run from OnLoad.
 */
namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.Drawing.Drawing2D;

	using DataDynamics.Shared;
	using DataDynamics.InternalClasses;

	internal partial class ColorDropDown : DropDownWindowBase, IColorPickerHost
    {
        #region Events
        /// <summary>
        /// Handlers receive a ColorChangedEventArgs; its CloseWindow tells them whether the choice
        /// is final.
        /// </summary>
        public event ItemEventHandler ColorChanged;
		
		protected virtual void OnChanged(ColorChangedEventArgs e) 
        {
            if (ColorChanged != null) 
                ColorChanged(this, e);
		}

        /// <summary>
        /// Called by a panel while the user moves over colors; the false flag keeps the window
        /// open.
        /// </summary>
        public void OnColorChanged(Color newColor)
        {
            this.OnChanged(new ColorChangedEventArgs(newColor, false));
        }

        /// <summary>
        /// Commits whatever color the visible panel holds; needs mCurrentContent set, which in the
        /// tabbed layout happens only once OnLoad has run.
        /// </summary>
        public void OnClose()
        {
            this.OnChanged(new ColorChangedEventArgs(this.mCurrentContent.PanelColor, true));
        }

        /// <summary>
        /// Opens the color dialog over the combo's parent, starting at the given color. Color.Empty
        /// from the dialog is taken as no pick and raises nothing; otherwise the color is pushed
        /// into the visible panel and committed from there, so the event carries the panel's value.
        /// </summary>
        public void OnOpenColorDialog(Color currentColor)
        {
            ColorDialog dialog = new ColorDialog(currentColor);
            dialog.ShowDialog(this.HostControl.Parent);
            Color selected = dialog.SelectedColor;
            if (selected != Color.Empty)
            {
                this.mCurrentContent.PanelColor = selected;
                this.OnChanged(new ColorChangedEventArgs(this.mCurrentContent.PanelColor, true));
            }
        }
        #endregion
        #region Private Data
        /// <summary>
        /// Panels in the order they were added; OnTabChanged relies on this order matching the tab
        /// pages, and the style properties find panels here by title.
        /// </summary>
        private ColorPanelCollection bases = new ColorPanelCollection();
        private UiTabView mTabView;
        private IColorDropDown mCurrentContent = null;
        private Size mSize = Size.Empty;
        private ColorPanels colorPanels = ColorPanels.Custom | ColorPanels.Web | ColorPanels.System;
        #endregion
        
        #region Constructor
        public ColorDropDown(UiComboBase hostControl, ColorPanels colorPanels) : base(hostControl)
        {
            this.colorPanels = colorPanels;
            this.showOnOpen = true;
            if(this.HasMultiplePanels)
                InitializeComponentPlus();
            else
                InitializeComponentMinus();
        }
        #endregion
        
        #region InitializeComponent
        private void InitializeComponentPlus() 
        {
			this.SuspendLayout();

			this.Name = "uiColorDropDown";
            this.showOnOpen = true;

			mTabView = new UiTabView();
			mTabView.FlatStyle = this.HostControl.GetEffectiveFlatStyle();
			mTabView.BackColor = System.Drawing.SystemColors.Control;
			mTabView.Dock = System.Windows.Forms.DockStyle.Fill;
			mTabView.Name = "tabUiDropDownTab";
			mTabView.TabIndex = 0;
    		mTabView.TabChanged += new EventHandler(OnTabChanged);
			this.Controls.Add(this.mTabView);
            
			// Each requested panel is loaded into the tab view, hooked to this host, stored in
			// bases and given a tab page of the same title, in the order Custom, Web, System, so
			// tab page n matches bases[n - 1] as OnTabChanged expects.
			if ((this.colorPanels & ColorPanels.Custom) != 0) 
            {	
		    	IColorDropDown page = new ColorSwatchGrid();
			    page.FlatStyle = this.HostControl.GetEffectiveFlatStyle();
				page.PanelTitle = "Custom";
		    	page.Load(this.mTabView);
		        page.Host = this;
		        bases.Add(page);
                this.mTabView.Tabs.AddPage("Custom");
			} //if
			
			if ((this.colorPanels & ColorPanels.Web) != 0) 
            {	
		    	IColorDropDown page = new ColorNameDropDown();
				page.FlatStyle = this.HostControl.GetEffectiveFlatStyle();
				page.PanelTitle = "Web";
		    	page.Load(this.mTabView);
		        page.Host = this;
		        bases.Add(page);
                this.mTabView.Tabs.AddPage("Web");
			} //if

			if ((this.colorPanels & ColorPanels.System) != 0) 
            {	
		    	IColorDropDown page = new SystemColorListBox();
				page.FlatStyle = this.HostControl.GetEffectiveFlatStyle();
				page.PanelTitle = "System";
		    	page.Load(this.mTabView);
		        page.Host = this;
		        bases.Add(page);
                this.mTabView.Tabs.AddPage("System");
			} //if

			this.mTabView.Visible = true;

			this.ResumeLayout(false);			
		}

        /// <summary>
        /// The single-panel layout: one panel fills the window, without tabs. The honeycomb
        /// stands for the custom colors; otherwise the one panel asked for is shown, the custom
        /// swatches when none is.
        /// </summary>
        private void InitializeComponentMinus()
        {
            this.SuspendLayout();
            this.Name = "uiColorDropDown";

            IColorDropDown page;
            string title;
            if ((this.colorPanels & ColorPanels.HoneyComb) != 0)
            {
                page = new ColorPanelEditor();
                title = "Custom";
            }
            else if ((this.colorPanels & ColorPanels.Web) != 0)
            {
                page = new ColorNameDropDown();
                title = "Web";
            }
            else if ((this.colorPanels & ColorPanels.System) != 0)
            {
                page = new SystemColorListBox();
                title = "System";
            }
            else
            {
                page = new ColorSwatchGrid();
                title = "Custom";
            }
            page.FlatStyle = this.HostControl.GetEffectiveFlatStyle();
            page.PanelTitle = title;
            page.Load(this);
            page.Host = this;
            bases.Add(page);
            // Must be set before SetDropDownSize, which picks the size from the type of this
            // panel.
            this.mCurrentContent = page;

            SetDropDownSize();
            this.ClientSize = this.mSize;
            page.PanelBounds = new Rectangle(Point.Empty, this.mSize);

            this.ResumeLayout(false);
        }

        /// <summary>
        /// The size of the single-panel window: the honeycomb and the swatch grid keep their own
        /// size, a color list is as wide as the combo.
        /// </summary>
        private void SetDropDownSize()
        {
            if (this.mCurrentContent is ColorPanelEditor)
                this.mSize = new Size(244, 256);
            else if (this.mCurrentContent is ColorSwatchGrid)
                this.mSize = new Size(164, 163);
            else
                this.mSize = new Size(Math.Max(this.HostControl.Width, 128), 150);
        }

        #region SystemStyle
        public UiListBoxStyles SystemStyle
        {
            get
            {
                // Title lookup ignores case and yields null when the flags left out the System
                // panel, so the getter returns null and the setter does nothing. The Tag of a list
                // panel is its list box styles.
                IColorDropDown tab = bases["System"];
                if (tab != null) return (UiListBoxStyles)tab.Tag;
                return null;
            }
            set
            {
                IColorDropDown tab = bases["System"];
                if (tab != null) tab.Tag = value;
            }
        }
        #endregion
        
        #region WebStyle
        public UiListBoxStyles WebStyle
        {
            get
            {
                IColorDropDown tab = bases["Web"];
                if (tab != null) return (UiListBoxStyles)tab.Tag;
                return null;
            }
            set
            {
                IColorDropDown tab = bases["Web"];
                if (tab != null) tab.Tag = value;
            }
        }
        #endregion

        #region CustomStyle
        public UiControlStyle CustomStyle
        {
            get
            {
                // Finds the panel titled Custom, which both the swatch grid and the honeycomb
                // editor carry.
                IColorDropDown tab = bases["Custom"];
                if (tab != null) return (UiControlStyle)tab.Tag;
                return null;
            }
            set
            {
                // In the tabbed layout the tab strip takes the same style sheet as the custom
                // panel.
                if (this.mTabView != null) this.mTabView.StyleSheet = value;
                IColorDropDown tab = bases["Custom"];
                if (tab != null) tab.Tag = value;
            }
        }
        #endregion

        public new Size PreferredSize
        {
            get
            {
                // The tabbed window has a fixed size, four pixels wider in the System flat style;
                // the single window is measured from its panel.
                if(this.HasMultiplePanels)
                {
                    UiFlatStyle sTyle = this.HostControl.GetEffectiveFlatStyle();
                    if(sTyle == UiFlatStyle.System) 
                        return new Size(178,196);
                    else
                        return new Size(174,196);
                } //if
				else
                { 
                    // Recomputed on each read, since a color list follows the combo's current
                    // width.
                    SetDropDownSize();
                    return this.mSize;
                }//else 
            }
        }

        internal bool HasMultiplePanels
        {
            get
            {
                // HoneyComb always means the single layout, whatever other flags are set.
                if ((this.colorPanels & ColorPanels.HoneyComb) != 0)
                    return false;

                int count = 0;
                if ((this.colorPanels & ColorPanels.Custom) != 0)
                    count++;
                if ((this.colorPanels & ColorPanels.Web) != 0)
                    count++;
                if ((this.colorPanels & ColorPanels.System) != 0)
                    count++;
                // For example Custom | Web counts 2 and gives true; Web alone, or HoneyComb | Web
                // | System, gives false.
                return count > 1;
            }
        }

		public void SelectPanelForColor(Color color) 
        {
			// SystemColors.Control goes to the System tab, Color.Red (known, not a system color)
			// to Web, a color built from ARGB values to Custom; when the fitting panel was not
			// requested, Custom or else the first tab is used.
			if(this.HasMultiplePanels) 
            {
				if (color.IsSystemColor && (colorPanels & ColorPanels.System) != 0)
					this.mTabView.SelectedTab = this.mTabView.Tabs["System"];
				else if (color.IsKnownColor && !color.IsSystemColor && (colorPanels & ColorPanels.Web) != 0)
					this.mTabView.SelectedTab = this.mTabView.Tabs["Web"];
				else if ((this.colorPanels & ColorPanels.Custom) != 0)
					this.mTabView.SelectedTab = this.mTabView.Tabs["Custom"];
				else
					this.mTabView.SelectedTab = this.mTabView.Tabs[0];
            } //if
            // Whatever panel is current at this point takes the color; in the single layout that
            // is the only panel.
            if(this.mCurrentContent != null) 
            {
                mCurrentContent.SetCurrentColor(color);
                mCurrentContent.Show();
            }
        }

		protected override bool ProcessDialogKey(System.Windows.Forms.Keys keyData)
		{
			Keys key = keyData; 

			//Handle tab navigation
			switch(key)
			{
				case Keys.Tab:
				case Keys.Control | Keys.Tab:
                    // Only the tabbed layout cycles tabs; otherwise the key falls through to the
                    // panel and the base handling.
                    if(this.mTabView == null) break;
                    // SelectedTab.Index is one-based in this code while Tabs[] is zero-based, so
                    // Tabs[Index] is the next page and Index == Count wraps to the first; with
                    // three tabs, Tab on the third selects the first.
                    if(this.mTabView.SelectedTab.Index == this.mTabView.Tabs.Count)
						this.mTabView.SelectedTab = this.mTabView.Tabs[0];
					else
						this.mTabView.SelectedTab =	this.mTabView.Tabs[this.mTabView.SelectedTab.Index];
                    base.ProcessDialogKey(keyData);
                    return true;

				case Keys.Shift | Keys.Tab:
                    if(this.mTabView == null) break;
                    // Index 1 is the first page and wraps to the last; otherwise Tabs[Index - 2]
                    // is the previous page, e.g. from page 3 to page 2.
                    if(this.mTabView.SelectedTab.Index ==1)
						this.mTabView.SelectedTab = mTabView.Tabs[this.mTabView.Tabs.Count - 1];
                    else
                        this.mTabView.SelectedTab = this.mTabView.Tabs[this.mTabView.SelectedTab.Index - 2];
                    base.ProcessDialogKey(keyData);
                    return true;

				default:
					break;
			}

			// Other keys go to the visible panel first, then to the base handling.
			mCurrentContent.ProcessKey(keyData);
			return base.ProcessDialogKey(keyData);
		}

		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad (e);

			// Makes the initially selected tab's panel current, sized and visible; the single
			// layout did this in InitializeComponentMinus.
			if(this.HasMultiplePanels) this.OnTabChanged(this, EventArgs.Empty);
        }

		protected override void OnKeyDown(KeyEventArgs e)
		{
		    Keys key = e.KeyCode;
            switch(key)
            {
                case Keys.Enter:
                    // Enter commits the visible panel's color and closes; other keys keep their
                    // normal handling.
                    this.OnChanged(new ColorChangedEventArgs(this.mCurrentContent.PanelColor, true));
                    e.Handled = true;
                    break;
				default: 
                    base.OnKeyDown(e);
                    break;
            }
        }
		
		#region Events
        private void OnTabChanged(object sender, EventArgs e) 
        {
            if(this.mCurrentContent != null) 
                this.mCurrentContent.Hide();
            // Tab index is one-based: with Custom, Web and System requested, the second tab (Index
            // 2) maps to bases[1], the Web panel.
            mCurrentContent = bases[mTabView.SelectedTab.Index - 1];
			
			// Each panel is resized to the tab view's content area on every switch.
			mCurrentContent.PanelBounds = mTabView.DisplayRectangle;
            mCurrentContent.Show();
        }
        #endregion

        #endregion
    }
}
