using System;

namespace DataDynamics.SharpUI.Toolbars
{
	using System.IO;
	using System.Xml;
	using System.ComponentModel;
	using System.ComponentModel.Design.Serialization;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Represents a <b>ListTool</b> object.
	/// </summary>
	[DefaultProperty("Items")]
	public class ListTool : Tool
	{
		/// <summary>
		/// ListTool constructor.
		/// </summary>
		public ListTool()
		{
			toolItems.CollectionChanged += new System.EventHandler(this.OnToolsChanged);
			listItems.CollectionChanged += new System.EventHandler(this.OnItemsChanged);
			listItems.ItemRemoved += new InternalBandEventHandler(this.OnItemRemoved);
		}
		
		/// <summary>
		/// ListTool constructor.
		/// </summary>
        /// <param name="command">command</param>
		public ListTool(ListCommand command)
			: this()
		{
			Command = command;
		}

		/// <summary>
		/// Clone constructor. It copies the settings and items from toolArray. Each item is copied
		/// without its Tag tool, so the clone's OnItemsChanged builds tools of its own.
		/// </summary>
		internal ListTool(ListTool toolArray, Band band, string name)
			: base(toolArray, band, name)
		{
			toolItems.CollectionChanged += new System.EventHandler(this.OnToolsChanged);
			listItems.CollectionChanged += new System.EventHandler(this.OnItemsChanged);
			listItems.ItemRemoved += new InternalBandEventHandler(this.OnItemRemoved);
			// The fields are copied straight from the source, so the property setters and their
			// rebuilds do not run.
			DisplayMode = toolArray.DisplayMode;
			showItemNumbers = toolArray.showItemNumbers;
			maxItems = toolArray.maxItems;
			isGrouped = toolArray.isGrouped;
			mruDisplayed = toolArray.mruDisplayed;
			InternalBand = band;
			Items.Clear();
			foreach (ListItem item in toolArray.Items)
				Items.Add(new ListItem(item.Text, item.Image));
			if (DisplayMode == ListToolDisplayTypes.Inline)
				CalcCustomizedSize(null);
			else
				AlignToDisplayStyle();
		}

		/// <summary>
		/// Clones this <see cref="Tool"/>. Inherited from <see cref="Tool.Clone"/>.
		/// </summary>
		/// <returns>A cloned object</returns>
		public override Tool Clone()
		{
			ListTool newTool = new ListTool(this,this.ownerBand,string.Empty);
			return newTool;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void CleanUp()
		{
			// Handlers are detached before the collections are cleared, so the Clear calls do not
			// trigger a rebuild on a tool being torn down.
			if (null != toolItems)
			{
				toolItems.CollectionChanged -= new System.EventHandler(this.OnToolsChanged);
				toolItems.Clear();
				toolItems.Dispose();
				toolItems = null;
			}

			if (null != listItems)
			{
				listItems.CollectionChanged -= new System.EventHandler(this.OnItemsChanged);
				listItems.ItemRemoved -= new InternalBandEventHandler(this.OnItemRemoved);
				listItems.Clear();
				listItems = null;
			}

			currentTool = null;
			customizeTool = null;
			dropdownTool = null;

			if( listImage != null )
			{
				listImage.Dispose();
				listImage = null;
			}

			base.CleanUp ();
		}

		/// <summary>
		/// Inherited from <see cref="Tool.ShouldSerializeImage"/>.
		/// </summary>
		/// <returns>true: If the image has been modified from the default.
		/// false: if not modified.</returns>
		protected override bool ShouldSerializeImage()
		{
			return null != listImage;
		}

		/// <summary>
		/// Gets or sets the <see cref="System.Drawing.Image"/>
		/// associated with this <see cref="ListTool"/>.
		/// </summary>
		/// <value>An image</value>
		[Description("Gets or sets the Image associated with this ListTool.")]
		public override Image Image
		{
			get
			{
				return listImage;
			}
			set
			{
				// Setting the same image again does nothing, so no change is recorded.
				if (listImage != value)
				{
					listImage = value;

					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();

					// The change is recorded only when the manager can be reached through
					// Tools.UiToolbarManager.
					if (null != Tools && null != Tools.UiToolbarManager)
                        Tools.UiToolbarManager.RecordToolPropertyChange(this, nameof(Image), value, ToolbarFeature.ImageProperty);
				}
			}
		}

		/// <summary>
		/// Gets or sets how to display the <see cref="ListTool"/>.
		/// </summary>
		/// <value>How to display the <see cref="ListTool"/>.</value>
		/// <remarks>
		/// <para class="body">
		/// The <b>ListTool</b> can be displayed in as either its
		/// list of options in the <see cref="ListTool"/> itself, in a
		/// sub <see cref="PopupMenu"/> or a sub <see cref="PopupToolbar"/>.
		/// </para>
		/// </remarks>
		/// <seealso cref="ListToolDisplayTypes"/>
		[Description("Gets or sets how to display the ListTool.")]
		[Localizable(true)]
		[DefaultValue(ListToolDisplayTypes.Inline)]
		public ListToolDisplayTypes DisplayAs
		{
			get
			{
				return DisplayMode;
			}
			set
			{
				if (DisplayMode != value)
				{
					DisplayMode = value;
					customizeTool = null;
					dropdownTool = null;
					this.OnItemsChanged(this, EventArgs.Empty);

					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets the Maximum number of items to display.
		/// </summary>
		/// <value>Maximum number of items to display.</value>
		[Localizable(true)]
		[DefaultValue(4)]
		[Description("Gets or sets the Maximum number of items to display.")]
		public int MaxDisplayItems
		{
			get
			{
				return maxItems;
			}
			set
			{
				// The cap must be at least 1. Lower values throw before any state changes.
				if(value < 1)
				{
					throw new ArgumentOutOfRangeException("value must be at least 1");
				}

				if (maxItems != value)
				{
					maxItems = value;
					
					customizeTool = null;
					dropdownTool = null;

					this.OnItemsChanged(this, EventArgs.Empty);
					
					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the most recent tool array item is to be checked.
		/// </summary>
		/// <value>Whether the most recent tool array item is to be checked.</value>
		[DefaultValue(false)]
		[Localizable(true)]
		[Description("Gets or sets whether the most recent tool array item is to be checked.")]
		public bool Grouped
		{
			get
			{
				return isGrouped;
			}
			set
			{
				// Takes effect at once on the existing tools, with no relayout, because only the
				// check marks change.
				isGrouped = value;
				UpdateChecked();
			}
		}

		/// <summary>
		/// Gets or sets whether the most recent tool properties are displayed on the ListTool.
		/// </summary>
		/// <value>Whether the most recent tool properties are displayed on the ListTool.</value>
		[DefaultValue(false)]
		[Description("Gets or sets whether the most recent tool properties are displayed on the ListTool.")]
		[Localizable(true)]
		public bool ShowMruTool
		{
			get
			{
				return mruDisplayed;
			}
			set
			{
				if (mruDisplayed != value)
				{
					mruDisplayed = value;
					customizeTool = null;
					dropdownTool = null;

					this.OnItemsChanged(this, EventArgs.Empty);
					
					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether to display numbers before each <see cref="ListTool"/> item.
		/// </summary>
		/// <value>Whether to display numbers before each <see cref="ListTool"/> item.</value>
		[Localizable(true)]
		[DefaultValue(true)]
		[Description("Gets or sets whether to display numbers before each ListTool item.")]
		public bool DisplayItemNumbers
		{
			get
			{
				return showItemNumbers;
			}
			set
			{
				if (showItemNumbers != value)
				{
					showItemNumbers = value;
					customizeTool = null;
					dropdownTool = null;

					// All items are marked dirty so their captions are rebuilt from item.Text.
					// This adds or removes the "n. " prefix.
					foreach(ListItem item in listItems)
						item.IsDirty = true;

					if (null != ListCommandItems)
						foreach(ListItem item in ListCommandItems)
							item.IsDirty = true;

					this.OnItemsChanged(this, EventArgs.Empty);

					this.NeedsCalcSize = true;
					this.NeedsInvalidate = true;
					dirtyFlag = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Gets all the <see cref="Tool"/> objects associated with this <see cref="ListTool"/>.
		/// </summary>
		/// <value>A <see cref="ToolCollection"/> containing the <see cref="Tool"/>
		/// objects associated with this <see cref="ListTool"/>.</value>
		[Browsable(false)]
		[ReadOnly(true)]
		[Description("Gets all the Tool objects associated with this ListTool.")]
		public virtual ToolCollection Tools
		{
			get
			{
				return toolItems;
			}
		}

		/// <summary>
		/// Gets the <see cref="ListItem"/> associated with this <see cref="ListTool"/>.
		/// </summary>
		/// <value>A <see cref="ListItemCollection"/>
		/// containing the <see cref="ListItem"/> objects associated with this <see cref="ListTool"/>.</value>
		[Description("Gets the ListItems associated with this ListTool.")]
		[Localizable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ListItemCollection Items
		{
			get
			{
				return listItems;
			}
		}

		/// <summary>
		/// Gets or sets the size of this <see cref="ListTool"/>.
		/// </summary>
		/// <value>The size of this <see cref="ListTool"/>.</value>
		/// <remarks>
		/// <para class="body">
		/// For a <b>ListTool</b>, size cannot be changed! Attempting
		/// so will have no effect.
		/// </para>
		/// </remarks>
		public override System.Drawing.Size Size
		{
			get 
			{
				return cachedSize;
			}
			// Sets are ignored. The size always comes from the layout pass, through cachedSize.
			set 
			{
			}
		}

		internal override Band InternalBand
		{
			set
			{
				if (value != this.ownerBand)
				{
					base.InternalBand = value;
					customizeTool = null;
					dropdownTool = null;
					UiToolbarManager uitlm = ParentBand.UiToolbarManager;
					if (null != uitlm)
					{
						this.toolItems.UiToolbarManager = uitlm;
						uitlm.CustomizeFormShow +=new CustomizeEventHandler(HandleCustomizeShow);
						uitlm.CustomizeFormHide +=new System.EventHandler(HandleCustomizeHide);
					}
					this.toolItems.OwnerBand = value;
				}
			}
		}

		/// <summary>
		/// Event handler for when the Customize dialog is shown.
		/// </summary>
		/// <param name="sender">Sending object.</param>
		/// <param name="e">Arguments associated with event.</param>
		protected void HandleCustomizeShow(object sender, CustomizeEventArgs e)
		{
			this.NeedsCalcSize = true;
			this.NeedsInvalidate = true;
        	
			this.Refresh();
		}

		/// <summary>
		/// Event handler for when the Customize dialog is Hidden.
		/// </summary>
		/// <param name="sender">Sending object.</param>
		/// <param name="e">Arguments associated with event.</param>
		protected void HandleCustomizeHide(object sender, EventArgs e)
		{
			this.NeedsCalcSize = true;
			this.NeedsInvalidate = true;
			
			this.Refresh();
		}

		/// <summary>
		/// Builds customizeTool, a disabled text-only button that carries this tool's text. It
		/// stands in for the whole list in Customize mode, in design mode, or when the list is
		/// empty. It returns early if customizeTool already exists.
		/// </summary>
		void CalcCustomizedSize(Graphics graphics)
		{
			int itmCnt = listItems.Count;
			if(null != ListCommandItems)
				itmCnt += ListCommandItems.Count;

			if (itmCnt != this.toolItems.Count)
				OnItemsChanged(null, EventArgs.Empty);

			if(null != this.customizeTool)
				return;

			if(null == this.ownerBand)
				return;

			if(null != this.dropdownTool)
				this.dropdownTool = null;			

			// Needs an owner band that has a UiToolbarManager; the check above covers only a null
			// owner band.
			bool autoRedraw = this.ownerBand.UiToolbarManager.AutoRedraw;
			if (autoRedraw)
                this.ownerBand.UiToolbarManager.SuspendLayout();

			this.customizeTool = new ButtonTool();
			this.customizeTool.InternalBand = this.ownerBand;
			this.customizeTool.CaptionStyle = ToolCaptionStyles.TextOnly;

			this.customizeTool.Command = new Command();
			this.customizeTool.Command.Enabled = false;
			this.customizeTool.Command.Text = this.Text;
			this.customizeTool.Text = this.Text;

			if (autoRedraw)
                this.ownerBand.UiToolbarManager.ResumeLayout(false);
		}


		internal void RefreshItems()
		{
			OnItemsChanged(this, EventArgs.Empty);
		}

		private void AlignToDisplayStyle()
		{
			int itmCnt = listItems.Count;
			if(null != ListCommandItems)
				itmCnt += ListCommandItems.Count;

			// Brings toolItems up to date with the item collections before toolItems[0] is read
			// below.
			if (itmCnt != toolItems.Count)
				OnItemsChanged(null, EventArgs.Empty);

			if(null != this.dropdownTool)
				return;
			
			if(null == this.ownerBand)
				return;

			// customizeTool and dropdownTool are never live together. Each builder clears the
			// other.
			if(null != this.customizeTool)
				this.customizeTool = null;			

			// Layout is suspended only while AutoRedraw is on, so the matching ResumeLayout call
			// is guarded the same way.
			bool autoRedraw = this.ownerBand.UiToolbarManager.AutoRedraw;
			if (autoRedraw)
                this.ownerBand.UiToolbarManager.SuspendLayout();

			if(DisplayMode == ListToolDisplayTypes.Inline)
				this.dropdownTool = new ButtonTool();
			else
				this.dropdownTool = new PopupTool();
			
			// reuse an existing command so the tool keeps the structure it was serialized with
			if(this.Command==null)
			{
				this.dropdownTool.Command = new Command();
			}
			else
			{
				this.dropdownTool.Command = this.Command;
			}

			this.dropdownTool.InternalBand = this.ownerBand;
			
			// Picks the first tool when nothing has been clicked yet. This needs at least one
			// tool; callers reach this path only when toolItems.Count is not 0.
			if(null == this.currentTool)
				this.currentTool = toolItems[0];

			// In MRU mode the button shows the last clicked entry; otherwise it shows this tool's
			// own text and image.
			if(this.mruDisplayed)
			{
				this.dropdownTool.Text = this.currentTool.Text;
				this.dropdownTool.Image = this.currentTool.Image;
			}
			else
			{
				this.dropdownTool.Text = this.Text;
				this.dropdownTool.Image = this.Image;
			}
			if(this.isGrouped)
				UpdateChecked();

			this.dropdownTool.CaptionStyle = this.CaptionStyle;
			
			if(this.dropdownTool.Command != this.Command)
				this.dropdownTool.Command.Enabled = true;

			this.dropdownTool.NeedsCalcSize = true;

			switch(this.DisplayMode)
			{
				case ListToolDisplayTypes.PopupMenu:
					// A popup band of the wrong kind is replaced with a new one. An existing band
					// of the right kind is added back to the manager if it was removed from Bands.
					if(null == popupBand || popupBand is PopupToolbar)
					{
						popupBand = new PopupMenu();
						popupBand.AutoGenerated = true;
						this.ownerBand.UiToolbarManager.Bands.Add(popupBand);
					}
					else
						if(this.ownerBand.UiToolbarManager.Bands.IndexOf(popupBand) == -1)
						this.ownerBand.UiToolbarManager.Bands.Add(popupBand);
					this.SubBand = popupBand;
					break;
				case ListToolDisplayTypes.PopupToolbar:
					if(null == popupBand || popupBand is PopupMenu)
					{
						popupBand = new PopupToolbar();
						popupBand.AutoGenerated = true;
						this.ownerBand.UiToolbarManager.Bands.Add(popupBand);
					}
					else
						if(this.ownerBand.UiToolbarManager.Bands.IndexOf(popupBand) == -1)
                            this.ownerBand.UiToolbarManager.Bands.Add(popupBand);
					this.SubBand = popupBand;
					break;
			}

			this.dropdownTool.SubBand = this.SubBand;
			if(this.dropdownTool.Command != this.Command)
				this.dropdownTool.Command.Enabled = true;

			// SetTools hands this tool collection to the sub band, so each tool must be
			// re-parented to the sub band and sized again.
			this.SubBand.SetTools(this.toolItems);
			this.toolItems.OwnerBand = this.SubBand;
			int cnt = this.SubBand.Tools.Count;
			for(int i=0; i < cnt; i++) 
			{
				this.SubBand.Tools[i].InternalBand = this.SubBand;
				this.SubBand.Tools[i].NeedsCalcSize = true;
				this.SubBand.Tools[i].NeedsInvalidate = true;
			}
			this.SubBand.NeedsCalcSize = true;
			this.SubBand.NeedsLocationSet = true;
			this.SubBand.Refresh();

			if (autoRedraw)
                this.ownerBand.UiToolbarManager.ResumeLayout(false);
		}

		/// <summary>
		/// Virtual method to determine the <see cref="ListTool"/>'s
		/// preferred size.
		/// </summary>
		/// <param name="graphics">Graphics object to use to calculate
		/// the <b>ListTool</b>'s preferred size.</param>
		/// <remarks>
		/// <para class="body">
		/// <b>CalcSize</b> is used to determine the size the
		/// <see cref="ListTool"/>'s should have based. This
		/// size should be based on the parent <see cref="Band"/>.
		/// This means that if the parent <b>Band</b> is
		/// <see cref="PopupToolbar"/> are then the <see cref="Size"/>
		/// must be determined based on that, though things must
		/// base the size on the parent.
		/// </para>
		/// <para class="body">
		/// This method can also set up the sub band
		/// when the items are displayed in a popup, and
		/// the size of the popup tool is then taken into account
		/// when determining the size of the <see cref="ListTool"/>.
		/// </para>
		/// </remarks>
		protected override void CalcSize(Graphics graphics)
		{
            // Every layout method follows the same rule. In Customize mode, in design mode, or
            // with no tools, it uses customizeTool and clears SubBand so that no popup opens.
            // Otherwise it drops customizeTool and lays out by DisplayMode.
            if (this.ownerBand is null)
                return;

			needsSizeCalc = false;

			Size oldSize = this.Size;

			bool isVertical =
				((this.ownerBand is PopupMenu) ||
				(this.ownerBand is DockableBand &&
				 (((DockableBand)ownerBand).DockingArea == DockAreaTypes.Left || 
				  ((DockableBand)ownerBand).DockingArea == DockAreaTypes.Right)));

			Size maxSize = Size.Empty;

			if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                this.ownerBand.UiToolbarManager.DesignTimeMode || toolItems.Count == 0)
			{
				if(null == this.customizeTool)
					CalcCustomizedSize(graphics);

				this.SubBand = null;
				this.customizeTool.SubBand = null;

				this.customizeTool.Command.Enabled = false;
				this.customizeTool.InvokeCalcSize(graphics);
				if(this.cachedSize != this.customizeTool.Size)
					this.cachedSize = this.customizeTool.Size;

				borderAreaRect = this.customizeTool.BorderArea;
				textAreaRect   = this.customizeTool.TextArea;
			}
			else
			{			
				// Inside a PopupMenu, each visible tool is followed by one spare pixel.
				int gap = 0;
				if(this.ownerBand is PopupMenu)
					gap = 1;

				if(null != this.customizeTool)
					this.customizeTool = null;

				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:
						this.UpdateToolCollection();
						int tlCnt = toolItems.Count;
						Tool tool;
						int i,cnt;
						if(isVertical)
						{
							for(i = 0; i < tlCnt; i++)
							{
								tool = toolItems[i];
								if(tool.Visible && tool.InternalVisibleTool)
								{
									tool.InvokeCalcSize(graphics);
									if(maxSize.Width < tool.Size.Width)
										maxSize.Width = tool.Size.Width;
									maxSize.Height += tool.Size.Height + gap;
								}
							}
							// Takes back the trailing gap. The vertical branch always subtracts 1,
							// so in a vertical band that is not a PopupMenu, where gap is 0, the
							// height comes out one pixel short. For example, three 20 px tools in
							// a PopupMenu give 3 * 21 - 1 = 62.
							if(tlCnt > 0)
								maxSize.Height -= 1; 
							this.cachedSize = maxSize;
						}
						else
						{
							for(cnt = 0; cnt < tlCnt; cnt++)
							{
								tool = toolItems[cnt];
								if(tool.Visible && tool.InternalVisibleTool)
								{
									tool.InvokeCalcSize(graphics);
									if(maxSize.Height < tool.Size.Height)
										maxSize.Height = tool.Size.Height;
									maxSize.Width += tool.Size.Width + gap;
								}
							}
							if(tlCnt > 0)
								maxSize.Width -= gap;
							this.cachedSize = maxSize;
						}
						// The frame and text areas are borrowed from the first tool. This branch
						// runs only when toolItems is not empty.
						borderAreaRect = toolItems[0].BorderArea;
						textAreaRect   = toolItems[0].TextArea;
						break;
					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(null == this.dropdownTool)
							AlignToDisplayStyle();
						this.dropdownTool.InvokeCalcSize(graphics);
						if(this.cachedSize != this.dropdownTool.Size)
							this.cachedSize = this.dropdownTool.Size;

						this.popupBand.NeedsCalcSize = true;
						this.popupBand.NeedsLocationSet = true;
					
						borderAreaRect = this.dropdownTool.BorderArea;
						textAreaRect   = this.dropdownTool.TextArea;
						break;
				}
			}
			if(!this.Size.Equals(oldSize))
				this.NeedsInvalidate = true;
		}

		/// <summary>
		/// Gets or sets the <see cref="ListTool"/> Text.
		/// </summary>
		/// <value>The string for the <see cref="ListTool"/> Text.</value>
		public override string Text 
		{
			get
			{
                // In normal use with MRU on, the getter returns the last picked entry's text. It
                // falls back to the stored text when there is no band or manager, or in Customize
                // or design mode.
                if (this.ownerBand is null || null == ownerBand.UiToolbarManager || this.ownerBand.UiToolbarManager.CurrentMode != CurrentModeTypes.Customize &&
                    !this.ownerBand.UiToolbarManager.DesignTimeMode && this.toolItems.Count != 0 && mruDisplayed)
                    if (null != this.currentTool)
						return currentTool.Text;
				return base.Text;
			}
			set 
			{
				base.Text = value;

                if (this.ownerBand is null || null == ownerBand.UiToolbarManager)
					return;

				if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                    this.ownerBand.UiToolbarManager.DesignTimeMode || toolItems.Count == 0)
				{
					if(null == this.customizeTool)
						CalcCustomizedSize(null);

					this.SubBand = null;
					this.customizeTool.SubBand = null;

					this.customizeTool.Command.Enabled = false;
					this.customizeTool.Text = value;
				}
				else
				{
					if(null != this.customizeTool)
						this.customizeTool.Text = value;
				}
			}

		}

		/// <summary>
		/// Used by the sub band to set the width of the popup.
		/// </summary>
		/// <param name="graphics">Graphics object.</param>
		/// <param name="width">The width of the popup.</param>
		protected override void SetPopupWidth(Graphics graphics, int width)
		{
            // The width is imposed by the sub band. In Inline mode inside a PopupMenu, the height
            // is the sum of the visible tool heights plus a 1 px gap, minus the trailing gap. In
            // Inline mode elsewhere, the height stays 0.
            if (this.ownerBand is null)
				return;

			Size retSize;

			int height = 0;


			if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                this.ownerBand.UiToolbarManager.DesignTimeMode || toolItems.Count == 0)
			{
				if(null == this.customizeTool)
					CalcCustomizedSize(graphics);

				this.SubBand = null;
				this.customizeTool.SubBand = null;

				this.customizeTool.Command.Enabled = false;
				this.customizeTool.InvokeSetPopupWidth(graphics, width);
                    height = this.customizeTool.Size.Height;
                borderAreaRect = this.customizeTool.BorderArea;
				textAreaRect   = this.customizeTool.TextArea;
			}
			else
			{			
				if(null != this.customizeTool)
					this.customizeTool = null;

				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:
						

						if(this.ownerBand is PopupMenu)
						{
							int cnt = toolItems.Count;
							Tool tool;
							for(int i=0;i<cnt;i++)
							{
								tool = toolItems[i];
								if(tool.Visible && tool.InternalVisibleTool)
								{
									tool.InvokeSetPopupWidth(graphics, width);
									height += tool.Size.Height + 1; 
								}
							}
							if(cnt > 0)
								height--;
						}

						borderAreaRect = this.toolItems[0].BorderArea;
						textAreaRect   = this.toolItems[0].TextArea;
						break;

					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(null == this.dropdownTool)
							AlignToDisplayStyle();
						
						if(this.dropdownTool.Command != this.Command)
							this.dropdownTool.Command.Enabled = true;
						this.dropdownTool.InvokeSetPopupWidth(graphics, width);
						

						borderAreaRect = this.dropdownTool.BorderArea;
						textAreaRect   = this.dropdownTool.TextArea;
						height = this.dropdownTool.Size.Height;
						break;
				}
			}
			retSize = Size.Empty;

			retSize.Height = height;
			retSize.Width = width;

			this.cachedSize = retSize;
		}

		/// <summary>
		/// Gets the width of the text used in the tool.
		/// </summary>
		/// <param name="graphics">A Graphics object</param>
		/// <returns>A width value</returns>
		protected override int GetTextWidth(Graphics graphics)
		{
            if (this.ownerBand is null)
				return 0;

			int width = 0;


		    if (this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                this.ownerBand.UiToolbarManager.DesignTimeMode || this.toolItems.Count == 0)
			{
				if(null == this.customizeTool)
					CalcCustomizedSize(graphics);

				this.SubBand = null;
				this.customizeTool.SubBand = null;

				this.customizeTool.Command.Enabled = false;
				width = this.customizeTool.InvokeGetTextWidth(graphics);
			}
			else
			{			
				if(null != this.customizeTool)
					this.customizeTool = null;

				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:
						

						// Only a PopupMenu owner reports the widest entry text. Elsewhere, Inline
						// mode reports 0.
						if(this.ownerBand is PopupMenu)
						{
							int cnt = toolItems.Count;
							Tool tool;
							for(int i=0;i<cnt;i++)
							{
								tool = toolItems[i];
								int textWidth =	tool.InvokeGetTextWidth(graphics);
								if(textWidth > width)
									width = textWidth;
							}
						}
						break;

					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(null == this.dropdownTool)
							AlignToDisplayStyle();
						
						if(this.dropdownTool.Command != this.Command)
							this.dropdownTool.Command.Enabled = true;
						width = this.dropdownTool.InvokeGetTextWidth(graphics);
						break;
				}
			}

			return width;
		}

		/// <summary>
		/// Draws the <see cref="ListTool"/> at the specified
		/// location on the specified graphics layer.
		/// </summary>
		/// <param name="theGraphics">The <see cref="Graphics"/>
		/// context used to draw.</param>
		/// <param name="point">The location the
		/// <see cref="ListTool"/> is to draw at.</param>
		/// <remarks>
		/// <para class="body">
		/// <b>Remarks</b> This method simply asks the current
		/// <b>ListTool</b> to draw itself and normal redraw
		/// procedures take care of drawing.
		/// </para>
		/// </remarks>
		internal override void Draw(Graphics theGraphics, Point point)
		{
			// Draw advances only by tool size with no gap, while SetLocation adds the PopupMenu
			// gap. Each tool is actually drawn at its own location.
			needsRepaint = false;

			bool isVertical =
				((this.ownerBand is PopupMenu) ||
				(this.ownerBand is DockableBand &&
				 (((DockableBand)ownerBand).DockingArea == DockAreaTypes.Left || 
				  ((DockableBand)ownerBand).DockingArea == DockAreaTypes.Right)));

			if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
				this.ownerBand.UiToolbarManager.DesignTimeMode || toolItems.Count == 0)
			{
				if(null == this.customizeTool)
					CalcCustomizedSize(null);

				this.SubBand = null;
				this.customizeTool.SubBand = null;

				this.customizeTool.Command.Enabled = false;
				this.customizeTool.Draw(theGraphics, point);
			}
			else
			{			
				if(null != this.customizeTool)
					this.customizeTool = null;

				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:
						int cnt = toolItems.Count;
						Tool tool;

						for(int i=0;i<cnt;i++)
						{
							tool = toolItems[i];
							if(tool.Visible && tool.InternalVisibleTool)
							{
								tool.Draw(theGraphics, point);
								if(isVertical)
									point.Y += tool.Size.Height;
								else
									point.X += tool.Size.Width;
							}
						}

						break;

					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(null == this.dropdownTool)
							AlignToDisplayStyle();
						
						if(this.dropdownTool.Command != this.Command)
							this.dropdownTool.Command.Enabled = true;
						this.dropdownTool.Draw(theGraphics, point);
						break;
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="ListTool"/>
		/// has a sub band.
		/// </summary>
		/// <value>A <see cref="Boolean"/> indicating whether the
		/// <see cref="ListTool"/> has a <see cref="Band"/> associated
		/// with it.</value>
		protected override bool HasSubBand
		{
			get
			{
				// A sub band counts only in popup modes. An Inline list never opens a popup.
				return null != subBandPopup && ListToolDisplayTypes.Inline != DisplayMode;
			}
		}

		/// <summary>
		/// Called when the <see cref="ListTool"/> is to
		/// hit test a set of coordinates. This determines what area
		/// if any the mouse is over.
		/// </summary>
		/// <param name="pt">The point to do the hit testing from</param>
		/// <returns>A <see cref="ToolHitTestValues"/> value indicating
		/// what if any area the mouse is over.</returns>
		protected override ToolHitTestValues HitTest(Point pt)
		{
			ToolHitTestValues htvResults = ToolHitTestValues.None;

			if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                this.ownerBand.UiToolbarManager.DesignTimeMode || toolItems.Count == 0)
			{
				if(null == this.customizeTool)
					CalcCustomizedSize(null);

				this.SubBand = null;
				this.customizeTool.SubBand = null;

				this.customizeTool.Command.Enabled = false;
				htvResults = this.customizeTool.InvokeHitTest(pt);
			}
			else
			{			
				if(null != this.customizeTool)
					this.customizeTool = null;

				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:

						int cnt = toolItems.Count;
						Tool tool;

						for(int i=0;i<cnt;i++)
						{
							tool = toolItems[i];
							if(tool.Visible && tool.InternalVisibleTool)
							{
								// The first visible tool under the point becomes currentTool, so
								// hovering changes which entry a later click or key selection
								// starts from.
								htvResults = tool.InvokeHitTest(pt);
								if(htvResults != ToolHitTestValues.None)
								{
									this.currentTool = tool;
									break;
								}
							}
						}
						break;

					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(null == this.dropdownTool)
							AlignToDisplayStyle();
						
						if(this.dropdownTool.Command != this.Command)
							this.dropdownTool.Command.Enabled = true;
						htvResults = this.dropdownTool.InvokeHitTest(pt);
						break;
				}
			}
			return htvResults;
		}

		/// <summary>
		/// Virtual method used to adjust a <see cref="ListTool"/>'s
		/// location.
		/// </summary>
		/// <param name="pt">Point indicating the upper left corner of the tool.</param>
		protected override void SetLocation(Point pt)
		{
			if(null == this.ownerBand)
				return;

			base.SetLocation(pt);

			bool isVertical =
				((this.ownerBand is PopupMenu) ||
				(this.ownerBand is DockableBand &&
				 (((DockableBand)ownerBand).DockingArea == DockAreaTypes.Left || 
				  ((DockableBand)ownerBand).DockingArea == DockAreaTypes.Right)));

			if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                this.ownerBand.UiToolbarManager.DesignTimeMode || this.toolItems.Count == 0)
			{
				if(null == this.customizeTool)
					CalcCustomizedSize(null);

				this.SubBand = null;
				this.customizeTool.SubBand = null;

				this.customizeTool.Command.Enabled = false;
				this.customizeTool.InvokeSetLocation(pt);
				borderAreaRect = this.customizeTool.BorderArea;
				textAreaRect   = this.customizeTool.TextArea;
			}
			else
			{			
				
				int gap = 0;
				if(this.ownerBand is PopupMenu)
					gap = 1;

				if(null != this.customizeTool)
					this.customizeTool = null;

				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:
						int cnt = toolItems.Count;
						Tool tool;

						for(int i=0;i<cnt;i++)
						{
							tool = toolItems[i];
							if(tool.Visible && tool.InternalVisibleTool)
							{
								// Tools are placed one after another along the band axis. The
								// placement uses the same PopupMenu gap that CalcSize adds.
								tool.InvokeSetLocation(pt);
								if(isVertical)
									pt.Y += tool.Size.Height + gap;
								else
									pt.X += tool.Size.Width + gap;
							}
						}
						borderAreaRect = toolItems[0].BorderArea;
						textAreaRect   = toolItems[0].TextArea;
						break;

					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(null == this.dropdownTool)
							AlignToDisplayStyle();
						
						if(this.dropdownTool.Command != this.Command)
							this.dropdownTool.Command.Enabled = true;
						this.dropdownTool.InvokeSetLocation(pt);
						borderAreaRect = this.dropdownTool.BorderArea;
						textAreaRect   = this.dropdownTool.TextArea;
						break;
				}
			}
		}

		/// <summary>
		/// Rebuilds the tool list from listItems, then from ListCommandItems, keeping one
		/// ButtonTool per item in item.Tag. isUpdatingItems stops re-entry, because the Add, Insert
		/// and Remove calls on toolItems raise CollectionChanged, which would call OnToolsChanged
		/// partway through the pass. OnToolsChanged runs once at the end instead.
		/// </summary>
		private void OnItemsChanged(object sender, EventArgs e)
		{
			// Nothing is built until the tool has an owner band, because new commands take their
			// UiToolbarManager from it. Changes made before then are picked up later, when
			// CalcCustomizedSize or AlignToDisplayStyle finds that the item count and the tool
			// count differ.
			if (null == this.ownerBand)
				return;
			
			if(this.isUpdatingItems)
				return;

			this.isUpdatingItems = true;

			Tool tool;


			ListItem item;
			int i,cnt = listItems.Count, index = -1;
			for(i=0;i < cnt;i++)
			{
				item = listItems[i];

				// Fast path. If an item is unchanged and its tool already sits at the matching
				// index, only the image, the number prefix and the caption style are refreshed.
				if(!item.IsDirty && null != item.Tag)
				{
					Tool lTool = (Tool)item.Tag;
					if(null == lTool.Command)
					{
						lTool.Command = new Command();
						lTool.Command.UiToolbarManager = this.ownerBand.UiToolbarManager;
					}
					
					index = toolItems.IndexOf(lTool);

					lTool.Command.Image = item.Image;

					if(i == index)
					{
						// With numbering on, the caption is rebuilt from item.Text and never from
						// the tool's current text, so prefixes do not stack. For example, the
						// third item "Open" shows as "3. Open".
						if(this.showItemNumbers)
							lTool.Text = (1+i) + ". " + item.Text;
						lTool.CaptionStyle = this.CaptionStyle;
						continue;
					}
				}

				// A new item gets a new ButtonTool that is wired to OnToolClicked and marked
				// dirty, so its text and image are copied below.
				if(null == item.Tag)
				{
					tool = new ButtonTool();
					item.Tag = tool;
					tool.Click += new EventHandler(this.OnToolClicked);
					index = this.toolItems.Add(tool);
					item.IsDirty = true;
				}
				else
					tool = item.Tag as Tool;

				tool.CaptionStyle = this.CaptionStyle;

				if(null == tool.Command)
				{
					tool.Command = new Command();
					tool.Command.UiToolbarManager = this.ownerBand.UiToolbarManager;
				}

				if(item.IsDirty)
				{
					tool.Image = item.Image;
					tool.Text  = item.Text;	
					tool.Command.Image = item.Image;
					item.IsDirty = false;
				}

				if(this.showItemNumbers)
					tool.Text = (1+i) + ". " + item.Text;


				// Moves the tool so that its position in toolItems matches the item's index. A
				// tool added at the end above is removed and inserted at i.
				index = this.toolItems.IndexOf(tool);
				if(index != i)
				{
					if(index != -1)
						toolItems.Remove(tool);
					toolItems.Insert(i,tool);
				}

			}
			
			// The command's items are numbered from 1 again and placed after the items of
			// listItems.
			if(null != ListCommandItems)
			{
				cnt = ListCommandItems.Count;
				for(i=0;i < cnt;i++)
				{
					item = ListCommandItems[i];

					if(!item.IsDirty && null != item.Tag)
					{
						Tool lTool = (Tool)item.Tag;
						if(null == lTool.Command)
						{
							lTool.Command = new Command();
							lTool.Command.UiToolbarManager = this.ownerBand.UiToolbarManager;
						}
					
						index = toolItems.IndexOf(lTool);

						lTool.Command.Image = item.Image;

						if(listItems.Count + i == index)
						{
							if(this.showItemNumbers)
								lTool.Text = (1+i) + ". " + item.Text;
							lTool.CaptionStyle = this.CaptionStyle;
							continue;
						}
					}

					if(null == item.Tag)
					{
						tool = new ButtonTool();
						item.Tag = tool;
						tool.Click += new EventHandler(this.OnToolClicked);
						index = this.toolItems.Add(tool);
						item.IsDirty = true;
					}
					else
						tool = item.Tag as Tool;

					tool.CaptionStyle = this.CaptionStyle;

					if(null == tool.Command)
					{
						tool.Command = new Command();
						tool.Command.UiToolbarManager = this.ownerBand.UiToolbarManager;
					}

					if(item.IsDirty)
					{
						tool.Image = item.Image;
						tool.Text  = item.Text;
						tool.Command.Image = item.Image;
						item.IsDirty = false;
					}

					if(this.showItemNumbers)
						tool.Text = (1+i) + ". " + item.Text;

					index = this.toolItems.IndexOf(tool);
					if(index != listItems.Count + i)
					{
						if(index != -1)
							toolItems.Remove(tool);
						toolItems.Insert(listItems.Count + i,tool);
					}
				}
			}
			// The guard is cleared before OnToolsChanged runs, because that method returns at once
			// while isUpdatingItems is set.
			this.isUpdatingItems = false;

			OnToolsChanged(null, EventArgs.Empty);
		}
		/// <summary>
		/// Removing an item also removes its tool, so no orphaned button is left behind.
		/// </summary>
		private void OnItemRemoved(object sender, ListItemEventArgs e)
		{
			if(null != e.Item && null != e.Item.Tag && e.Item.Tag is Tool)
				toolItems.Remove(e.Item.Tag as Tool);
		}
		/// <summary>
		/// Moves every tool onto the band that shows it: the owner band for Inline, or the popup
		/// band otherwise. It then asks for a new layout and applies the MaxDisplayItems cap.
		/// </summary>
		private void OnToolsChanged(object sender, EventArgs e)
		{
            if (this.ownerBand is null)
				return;

			if(this.isUpdatingItems)
				return;

			int cnt = toolItems.Count;
			Tool tool;
			for(int i = 0; i < cnt;i++)
			{
				tool = toolItems[i];
				switch(DisplayMode)
				{
					case ListToolDisplayTypes.Inline:
						if(tool.ParentBand != ownerBand)
							tool.InternalBand = this.ownerBand;
						break;
					case ListToolDisplayTypes.PopupMenu:
					case ListToolDisplayTypes.PopupToolbar:
						if(tool.ParentBand != this.popupBand)
							tool.InternalBand = popupBand;
						break;
				}
			}

			this.NeedsCalcSize = true;
			this.ownerBand.NeedsLocationSet = true;
			this.ownerBand.Refresh();

			UpdateToolCollection();
		}

		/// <summary>
		/// Updates the visibility of the <see cref="Tool"/>
		/// collections based on <see cref="MaxDisplayItems"/>.
		/// </summary>
		protected virtual void UpdateToolCollection()
		{
			// Only the first MaxDisplayItems tools stay visible. For example, with 6 tools and a
			// cap of 4, the tools at indexes 4 and 5 are hidden. Layout, drawing and hit testing
			// all skip hidden tools.
			int count = MaxDisplayItems;
			for(int i = 0, cnt=toolItems.Count; i < cnt; i++)
				toolItems[i].Visible = (i < count);
		}

		private void UpdateToolStates()
		{
            if (this.ownerBand is null)
				return;

			int itmCnt = this.toolItems.Count;
			if(stateValue == ToolState.Normal)
			{
				if(null != this.dropdownTool)
					this.dropdownTool.State = stateValue;
				for(int i = 0; i < itmCnt; i++)
					toolItems[i].State = stateValue;
				return;
			}
			switch(DisplayMode)
			{
				case ListToolDisplayTypes.Inline:
					Tool tool;
					int i;
					for(i = 0; i < itmCnt; i++)
					{
						tool = toolItems[i];
						if(tool == currentTool)
							tool.State = stateValue;
						else
							tool.State = ToolState.Normal;
					}
					break;
				case ListToolDisplayTypes.PopupMenu:
				case ListToolDisplayTypes.PopupToolbar:
					// Assumes AlignToDisplayStyle has already built dropdownTool. This path has no
					// null check.
					dropdownTool.State = stateValue;
					break;
			}
		}

		/// <summary>
		/// Gets or sets the current <see cref="ToolState"/> associated
		/// with this <see cref="ListTool"/>. Used internally to update the
		/// visual state of the tool when the mouse moves.
		/// </summary>
		/// <value>The <see cref="ToolState"/> associated
		/// with this <see cref="ListTool"/>.</value>
		/// <seealso cref="ToolState"/>
		protected override ToolState StateInternal
		{
			get
			{
				return stateValue;
			}
			set
			{
				stateValue = value;
				// States are passed on only in normal runtime with tools present, which matches
				// the cases where the child tools are actually shown.
				if (this.ownerBand.UiToolbarManager.CurrentMode != CurrentModeTypes.Customize &&
                    !this.ownerBand.UiToolbarManager.DesignTimeMode && toolItems.Count != 0)
					UpdateToolStates();
			}
		}


		/// <summary>
		/// Virtual method used to update the <see cref="Tool"/>
		/// check state based on which <see cref="Tool"/> was
		/// clicked.
		/// </summary>
		protected virtual void UpdateChecked()
		{
            if (toolItems is null)
                return;

			int cnt = toolItems.Count;
			Tool t;

			for(int i = 0; i < cnt; i++)
			{
				t = toolItems[i];
				
                if (t.Command is null)
					t.Command = new Command();

				// With Grouped on, only the last clicked tool is checked, so the entries behave
				// like a radio group. With Grouped off, every check is cleared.
				t.Command.Checked = isGrouped && t == currentTool;
			}
		}

		/// <summary>
		/// Called when a tool is clicked
		/// in this ListTool's collection.
		/// </summary>
		/// <param name="sender">Sender.</param>
		/// <param name="e">Arguments.</param>
		internal void OnToolClicked(object sender, EventArgs e)
		{
			// Records the pick first, so that the MRU caption, the check marks and the Click
			// argument all see the same tool.
			if(sender is Tool)
				currentTool = sender as Tool;

			if(null != dropdownTool && null != currentTool && mruDisplayed)
			{
				dropdownTool.Image = currentTool.Image;
				dropdownTool.Text = currentTool.Text;
				NeedsCalcSize = true;
			}

			UpdateChecked();
			OnClick(currentTool);
			UpdateAdaptiveCounters();
		}

		internal ListItemCollection ListCommandItems
		{
			get
        	{
                // The items owned by a ListCommand are listed after the tool's own items.
                if (Command is not null && Command is ListCommand)
					return ((ListCommand)Command).Items; 
				return null;
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="Command"/> associated with this tool.
		/// </summary>
		/// <value>A <see cref="Command"/> object.</value>
		public override Command Command
		{
			get 
			{
				return base.Command;
			}
			set
			{
				if (base.Command != value)
				{
					base.Command = value;
					if(value is ListCommand)
					{
						((ListCommand)value).Create(this);
						((ListCommand)value).Items.CollectionChanged += new System.EventHandler(OnItemsChanged);
					} 
				}
				dropdownTool = null;
				customizeTool = null;
			}
		}

		/// <summary>
		/// This method is overloaded and handles the generation
		/// of the click event.
		/// </summary>
		protected override void GenerateClick()
		{
            // A keyboard or programmatic click fires on the selected entry, or on the list itself
            // when nothing is selected.
            if (this.currentTool is not null)
			{
                if (this.dropdownTool is not null && this.mruDisplayed)
				{
					dropdownTool.Image = currentTool.Image;
					dropdownTool.Text = currentTool.Text;
				}
				OnClick(currentTool);
			}
			else
				OnClick();
			UpdateChecked();
			UpdateAdaptiveCounters();
		}

		/// <summary>
		/// Moves the selection forward without wrapping. It returns false at the last tool, or when
		/// currentTool is no longer in the list. With no selection it picks the first tool.
		/// </summary>
		internal bool SelectNextTool()
		{
			if(toolItems.Count == 0)
				return false;

            if (this.currentTool is null)
			{
				currentTool = toolItems[0];
				return true;
			}

			int index = toolItems.IndexOf(this.currentTool);

			if(index < 0)
				return false;

			if(index >= toolItems.Count - 1)
				return false;

			currentTool = toolItems[index+1];
			return true;

		}
		/// <summary>
		/// Moves the selection back without wrapping. With no selection it picks the last tool.
		/// </summary>
		internal bool SelectPreviousTool()
		{
			if(toolItems.Count == 0)
				return false;

            if (this.currentTool is null)
			{
				currentTool = toolItems[toolItems.Count - 1];
				return true;
			}

			int index = toolItems.IndexOf(this.currentTool);
			if(index <= 0)
				return false;

			if(index > toolItems.Count - 1)
				return false;

			currentTool = toolItems[index-1];
			return true;

		}

		/// <summary>
		/// Loads a binary resource file.
		/// </summary>
		/// <param name="brIn">The <see cref="BinaryReader"/> to load from.</param>
		protected override void Load (BinaryReader brIn)
		{

			base.Load(brIn);

            // Reads tagged blocks until the 0xfff end marker. Tags that are not recognised are
            // skipped without reading a payload, so every known tag must consume exactly what Save
            // writes for it.
            for (short block = brIn.ReadInt16(); block != 0xfff; block = brIn.ReadInt16()) 
			{
                switch (block) 
				{
                    case 0x610:
                        // The fields are set directly, with no range check or rebuild. A loaded
                        // maxItems of 0 or less is not caught here, although the MaxDisplayItems
                        // setter would reject it.
                        DisplayMode = (ListToolDisplayTypes) brIn.ReadInt32();
                        break;

                    case 0x611:
                        showItemNumbers = brIn.ReadBoolean();
                        break;

                    case 0x612:
                        isGrouped = brIn.ReadBoolean();
						
                        break;

                    case 0x613:
                        maxItems = brIn.ReadInt32();
                        break;

                    case 0x614:
                        mruDisplayed = brIn.ReadBoolean();
						
                        break;
                } /* switch block */
            } /* next block */
		}

		/// <summary>
		/// Allows the derived classes to load specific "xml" layout data.
		/// </summary>
		/// <param name="elm">The <see cref="XmlElement"/> to load from.</param>
		protected override void LoadXml (XmlElement elm)
		{
			base.LoadXml (elm);

			int iDisplayAs = 0;

			// A missing attribute leaves the current value unchanged.
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DisplayAs", ref iDisplayAs))
			{
				this.DisplayMode = (ListToolDisplayTypes) iDisplayAs;
			}

			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "DisplayItemNumbers", ref showItemNumbers);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Grouped", ref isGrouped);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "MaxDisplayItems", ref maxItems);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "ShowMruTool", ref mruDisplayed);

			//	clear for each load.
			this.listItems.Clear();

			XmlNode node;
			XmlNode element;
			// Only element children named ListItems are read. Other node types such as comments or
			// whitespace are skipped at both levels.
			int cnt = elm.ChildNodes.Count;
			int i;
			for (i = 0;i < cnt; i++)
			{
				node = elm.ChildNodes[i];
				if (node.NodeType == XmlNodeType.Element &&
					((XmlElement)node).Name == "ListItems")
				{
					int cItems = node.ChildNodes.Count;
					int j;
					for (j = 0; j < cItems; j++)
					{
						element = node.ChildNodes[j];
                        if (element is not null && element.NodeType == XmlNodeType.Element)
						{
							ListItem item = new ListItem();
							item.LoadXml((XmlElement)element);
							this.listItems.Add(item);
						}
					}
				}
			}
		}


		/// <summary>
		/// Allows the derived classes to save specific "xml" layout data.
		/// </summary>
		/// <param name="elm">The <see cref="XmlElement"/> to save data into.</param>
		/// <param name="layoutDoc">The <see cref="XmlDocument"/> containing the
		/// document that is being saved.</param>
		protected override void SaveXml(XmlElement elm, XmlDocument layoutDoc)
		{
			base.SaveXml (elm, layoutDoc);

			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DisplayAs", (int)this.DisplayMode);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "DisplayItemNumbers", this.showItemNumbers);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Grouped", this.isGrouped);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "MaxDisplayItems", this.maxItems);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "ShowMruTool", this.mruDisplayed);

			int cnt = listItems.Count;

			// An empty list writes no ListItems element. LoadXml then finds none and leaves the
			// cleared list empty.
			if (cnt > 0)
			{
				XmlElement listItemsElem = layoutDoc.CreateElement("ListItems");
				elm.AppendChild(listItemsElem);

				XmlElement listItemElem;
				for (int i = 0; i < cnt; i++)
				{
					listItemElem = layoutDoc.CreateElement("ListItem");
					listItems[i].SaveXml(listItemElem, layoutDoc);
					listItemsElem.AppendChild(listItemElem);
				}
			}
		}

		/// <summary>
		/// Allows the derived classes to save specific "binary" layout data.
		/// </summary>
		/// <param name="bwOut">The <see cref="BinaryWriter"/> to write to.</param>
		protected override void Save (BinaryWriter bwOut)
		{
			base.Save(bwOut);

            // Each field is written as a short tag followed by its value, in the order Load
            // expects, and 0xfff closes the block.
            bwOut.Write((short) 0x610);
            bwOut.Write((int) DisplayMode);

            bwOut.Write((short) 0x611);
			bwOut.Write(showItemNumbers);

            bwOut.Write((short) 0x612);
			bwOut.Write(isGrouped);

            bwOut.Write((short) 0x613);
			bwOut.Write(maxItems);

            bwOut.Write((short) 0x614);
			bwOut.Write(mruDisplayed);

            bwOut.Write((short) 0xfff);
		}

		/// <summary>
		/// Gets or sets whether a tool is visible.
		/// </summary>
		/// <value>A <see cref="Boolean"/> indicating whether
		/// the <see cref="Tool"/> is visible.</value>
		public override bool Visible
		{
			get
			{
                if (this.ownerBand is null)
					return false;

				if(null == this.ownerBand.UiToolbarManager)
					return false;
				if(this.ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize ||
                    this.ownerBand.UiToolbarManager.DesignTimeMode)
					return base.Visible;

				return this.toolItems.Count > 0 
                    && base.Visible;
			}
			set
			{
				base.Visible = value;
			}
		}

        private System.Drawing.Image listImage;

        /// <summary>
        /// Gets or sets how to display the ListTool.
        /// </summary>
        protected ListToolDisplayTypes DisplayMode = ListToolDisplayTypes.Inline;

        /// <summary>
        /// Gets or sets whether the number will be displayed with each item
        /// </summary>
        protected bool showItemNumbers = true;

        /// <summary>
        /// Gets or sets whether the most recent item will be checked.
        /// </summary>
        protected bool isGrouped = false;

        /// <summary>
        /// Gets or sets whether the most recent item will be displayed on the ListTool
        /// instead of the standard ListTool properties.
        /// </summary>
        protected bool mruDisplayed = false;

        /// <summary>
        /// Gets or sets the maximum number of items to display in the ToolCollection.
        /// </summary>
        protected int maxItems = 4;

        /// <summary>
        /// A collection of the <see cref="Tool"/> objects
        /// that are associated with this <see cref="ListTool"/>.
        /// </summary>
        protected ToolCollection toolItems = new ToolCollection();

        private PopupBand popupBand;

        /// <summary>
        /// Gets the currently selected tool.
        /// </summary>
        protected Tool currentTool = null;

        /// <summary>
        /// Gets the button to be used when generating a list inline.
        /// </summary>
        protected Tool customizeTool = null;

        /// <summary>
        /// Gets the tool to be used when displaying a list in a popup.
        /// </summary>
        protected Tool dropdownTool = null;

        /// <summary>
        /// Gets the listItems
        /// </summary>
        protected ListItemCollection listItems = new ListItemCollection();

        bool isUpdatingItems = false;
	}
}
