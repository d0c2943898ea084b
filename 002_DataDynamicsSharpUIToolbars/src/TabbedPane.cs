/*
 * Lays out and draws a tab strip for a pane, with one tab per tool window, along the edge named by
 * EzMdiOptions.Tabs.Position, plus a hide button and either two scroll arrows or an open-menu
 * button depending on OverflowStyle. AdjustTitlebar, or CalcPaneHeight for the left and right
 * edges, sizes the strip, has CalcToolWindowWidths or CalcToolWindowHeights place every tab
 * relative to TabStripBounds, positions the buttons, clamps the scroll offset and sets the
 * scroll-enabled flags. Draw then paints through the renderer chosen by CreateTabPainter, which
 * has to run before the first paint. Scrolling shifts TabStripBounds and lays everything out
 * again. A separate list keeps tool windows in most-recently-selected order for next and previous
 * navigation.
 */
namespace DataDynamics.SharpUI.Toolbars {
    #region Using

    using System;
    using System.Drawing;
    using System.Windows.Forms;
    #endregion

    internal class TabbedPane : Pane {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TabbedPane"/> class.
        /// </summary>
        public TabbedPane() {
    	    this.PinArea = PinAreaTypes.None;
    		// Keeps m_chronoToolWindows in step with ToolWindows whenever windows are added or
    		// removed.
    		ToolWindows.CollectionChanged += new EventHandler(this.OnToolWindowsChanged);

    	    // With StandardDoubleClick off, the control does not raise the standard DoubleClick
    	    // event.
    	    SetStyle(ControlStyles.StandardClick, true);
    	    SetStyle(ControlStyles.StandardDoubleClick, false);	
    	}

        #endregion

        #region Variables
        /// <summary>
        /// Hit area of the left scroll arrow. In arrow mode, its left edge (or top edge when
        /// vertical) also marks where the visible part of the strip ends.
        /// </summary>
        protected Rectangle ScrollLeftBounds;
        protected Rectangle ScrollRightBounds;
        /// <summary>
        /// X (or Y when vertical) is the scroll offset of the strip, 0 or negative once clamped.
        /// Width (or Height) is the summed length of all tabs. Every tab is placed from this
        /// rectangle's start.
        /// </summary>
        protected Rectangle TabStripBounds;
        /// <summary>
        /// Chosen by CreateTabPainter. Draw dereferences it without checking.
        /// </summary>
        private IPaneRenderer tabPainter;
        /// <summary>
        /// Recomputed on every layout. True when the first tab starts before the visible tab
        /// region.
        /// </summary>
        private bool scrollLeftEnabled = false;
        /// <summary>
        /// True when the last tab runs past the end of the visible tab region.
        /// </summary>
        private bool scrollRightEnabled = false;
        /// <summary>
        /// Empty in arrow mode, so HitTest and Draw ignore the menu button there.
        /// </summary>
        protected Rectangle OpenMenuBounds = Rectangle.Empty;
        /// <summary>
        /// Keeps the AutoScroll loop running. It is cleared by StopAutoScroll or once no more room
        /// is left to scroll.
        /// </summary>
        private bool scrolling = false;
        /// <summary>
        /// Reset in OnDragOver and set in OnQueryContinueDrag when the pointer is over the tab
        /// strip.
        /// </summary>
        internal bool IsDragOver = false;
        /// <summary>
        /// The same tool windows as ToolWindows, ordered with the most recently selected first.
        /// </summary>
        private ToolWindowCollection m_chronoToolWindows = new ToolWindowCollection();
		#endregion

		#region Properties
		/// <summary>
		/// Rectangle of the left arrow.
		/// </summary>
		internal Rectangle ScrollLeftArea { get { return ScrollLeftBounds; } }

		/// <summary>
		/// Rectangle of the right arrow.
		/// </summary>
		internal Rectangle ScrollRightArea { get { return this.ScrollRightBounds; } }

		/// <summary>
		/// Rectangle of the open menu button.
		/// </summary>
		internal Rectangle OpenMenuArea { get { return this.OpenMenuBounds; } }

        #endregion
        
        #region Private Members
		#region Scrolling
		/// <summary>
		/// Scroll the context of the tab area
		/// </summary>
		/// <param name="amount"></param>
		/// <param name="bLeft"></param>
		internal void ScrollTabStrip(int amount, bool bLeft)
		{
		    // Left and right positions scroll along Y, top and bottom along X. A true bLeft raises
		    // the offset and moves the tabs toward the strip's end, bringing earlier tabs back
		    // into view. For example, X = 0 scrolled by 20 with bLeft false gives X = -20, so
		    // every tab moves 20 pixels left.
		    var position = this.PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position;
            if (position == TabPositions.Left || position == TabPositions.Right)
			{
				if(!bLeft)
				{
					TabStripBounds.Y -= amount;
				}
				else
				{
					TabStripBounds.Y += amount;
				}

				// Clamps the new offset before the tabs are placed again.
				ValidateHeight();
			}
			else
			{
				if(!bLeft)
				{
					TabStripBounds.X -= amount;		        
				}
				else
				{
					TabStripBounds.X += amount;
				}

				ValidateWidth();
			}

			// Tabs are positioned from TabStripBounds, so a full layout is needed to move them and
			// to refresh the scroll-enabled flags.
			AdjustTitlebar();

			base.Invalidate();
		}

		/// <summary>
		/// Vertical counterpart of ValidateWidth. It clamps the Y offset against the top of the
		/// left arrow.
		/// </summary>
		private void ValidateHeight()
		{
		    if (this.PaneManager.ToolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Menu)
			{
				TabStripBounds.Y = 0;
				return;
			}
			int	rectTop = ScrollLeftBounds.Top;

			if(TabStripBounds.Top < 0 && TabStripBounds.Bottom < rectTop)
			{
				// Puts the strip's bottom 6 pixels above the left arrow's top.
				TabStripBounds.Y += (rectTop - TabStripBounds.Bottom) - 6;
			}

			if(TabStripBounds.Top > 0)
			{
				TabStripBounds.Y = 0;
			}
		}
        
		private void ValidateWidth()
		{
		    // The menu overflow style never scrolls, so the offset stays pinned at 0.
		    if (this.PaneManager.ToolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Menu)
			{
				TabStripBounds.X = 0;
				return;
			}

			int	rectLeft = ScrollLeftBounds.Left;

			// When the strip has scrolled so far that its end sits before the left arrow, it is
			// pulled back until it ends 6 pixels short of the arrow. For example, arrow left 300,
			// X -200, Width 400 gives Right 200. X grows by 94 to -106, and Right becomes 294.
			if(TabStripBounds.Left < 0 && TabStripBounds.Right < rectLeft)
			{
				TabStripBounds.X += (rectLeft - TabStripBounds.Right) - 6;
			}

			// A positive offset would push the first tab away from the strip's start, so it is
			// reset to 0.
			if(TabStripBounds.Left > 0)
			{
				TabStripBounds.X = 0;
			}
		}
		#endregion        

		#region Layout
		/// <summary>
		/// Calculate the width the tab pane for tabs is is aligned to the top or bottom of the control.
		/// </summary>
		/// <param name="g"></param>
		protected override void CalcToolWindowWidths(Graphics g)
		{
			// Starts 4 pixels into the strip, so the scroll offset in TabStripBounds carries every
			// tab with it.
			int start = TabStripBounds.Left + 4;
			int i = 0, totalWidth = 0;
			int count = base.ToolWindows.Count;
			ToolWindow window;
			Rectangle rect = Rectangle.Empty;
			Rectangle tabArea =	Rectangle.Empty;
		    var ezMdiOptions = this.PaneManager.ToolbarManager.EzMdiOptions;
		    // The WindowsXP tab style never draws angled tabs, whatever IsTabAngled says.
		    bool angled = ezMdiOptions.Tabs.IsTabAngled && ezMdiOptions.Tabs.Style != TabStyles.WindowsXP;
		    bool tabsOnBottom = ezMdiOptions.Tabs.Position == TabPositions.Bottom;
			bool codeJockStyle = ezMdiOptions.Tabs.Style == TabStyles.OfficeXP;

			for(; i < count; i++)
			{
				window = base.ToolWindows[i];
				rect = Rectangle.Empty;
				rect.X = start;

				// In the OfficeXP style the selected tab starts one pixel further left.
				if(codeJockStyle && i == selectedIndex)
				{
					rect.X -= 1;
				}

				// Reads tabAreaBounds, which AdjustTitlebar assigns just before calling this
				// method.
				tabArea = tabAreaBounds;
				rect.Y = tabsOnBottom ? tabArea.Top : tabArea.Top + 2;
				rect.Height = tabArea.Height - 2;

				if (!angled)
				{
					// Fixed padding in each tab: 8 pixels for square tabs and 19 for angled ones,
					// before icon and text are added.
					rect.Width = 8;
				}
				else
				{
					rect.Width = 19;
				}

				if (this.PaneManager.ToolbarManager.EzMdiIcons)
				{
					Image image = window.Image;
					if (image != null)
					{
						if (!angled)
						{
							// The icon width plus a gap of 4 pixels, or 8 for angled tabs, is
							// added only when EzMdiIcons is on and the window has an image.
							rect.Width += image.Width + 4;
						}
						else
						{
							rect.Width += image.Width + 8;
						}

					}
				}
				
				if(i == base.selectedIndex)
				{
					// The selected tab is measured in a bold version of the manager's font, so the
					// wider bold text fits. A new Font is made on each pass.
					Font font = new Font(this.PaneManager.ToolbarManager.Font, PaneManager.ToolbarManager.Font.Style | FontStyle.Bold);
					rect.Width += Convert.ToInt32(g.MeasureString(window.Text, font).Width);
				}
				else
				{
					rect.Width += Convert.ToInt32(g.MeasureString(window.Text, PaneManager.ToolbarManager.Font).Width);
				}

				if (!angled)
				{
					start += rect.Width;
				}
				else
				{
					// Angled tabs overlap by 10 pixels. For example, an angled tab with 50 pixels
					// of text and no icon is 69 wide, and the next tab starts 59 pixels later.
					start += rect.Width - 10;
				}
				base.ToolWindows[i].TabArea = rect;

				totalWidth += rect.Width;
			}

			// The sum of full tab widths. The 10-pixel overlaps of angled tabs are not subtracted.
			TabStripBounds.Width = totalWidth;
		}

		/// <summary>
		/// Calculate the height of the tab pane for tabs aligned to the left or right hand side of the control
		/// </summary>
		/// <param name="g"></param>
		protected override void CalcToolWindowHeights(Graphics g)
		{
			int start = TabStripBounds.Top + 4;
			int i = 0, totalHeight = 0;
			int count = base.ToolWindows.Count;
			ToolWindow window;
			Rectangle rect = Rectangle.Empty;
			Rectangle tabArea =	Rectangle.Empty;

            var ezMdiOptions = this.PaneManager.ToolbarManager.EzMdiOptions;
            bool angled = ezMdiOptions.Tabs.IsTabAngled && ezMdiOptions.Tabs.Style != TabStyles.WindowsXP;
            bool tabsOnRight = ezMdiOptions.Tabs.Position == TabPositions.Right;
		    bool codeJockStyle = ezMdiOptions.Tabs.Style == TabStyles.OfficeXP; 

			for(; i < count; i++)
			{
				window = base.ToolWindows[i];
				rect = Rectangle.Empty;
				rect.Y = start;

				if(codeJockStyle && i == selectedIndex)
				{
					rect.Y -= 1;
				}

				tabArea = tabAreaBounds;
				// Tabs on the right start at the strip's left edge. Tabs on the left start 2
				// pixels in, mirroring the top and bottom case.
				rect.X = tabsOnRight ? tabArea.Left : tabArea.Left + 2;
				rect.Width = tabArea.Width - 2;

				if (!angled)
				{
					rect.Height = 8;
				}
				else
				{
					rect.Height = 19;
				}

				if (this.PaneManager.ToolbarManager.EzMdiIcons)
				{
					Image image = window.Image;
					if (image != null)
					{
						if (!angled)
						{
							rect.Height += image.Height + 4;
						}
						else
						{
							rect.Height += image.Height + 8;
						}
					}
				}
				
				if(i == base.selectedIndex)
				{
					Font font = new Font(this.PaneManager.ToolbarManager.Font, PaneManager.ToolbarManager.Font.Style | FontStyle.Bold);
					// The text runs along the vertical strip, so its measured width adds to the
					// tab's height.
					rect.Height += Convert.ToInt32(g.MeasureString(window.Text, font).Width);
				}
				else
				{
					rect.Height += Convert.ToInt32(g.MeasureString(window.Text, PaneManager.ToolbarManager.Font).Width);
				}

				if (!angled)
				{
					start += rect.Height;
				}
				else
				{
					start += rect.Height - 10;
				}

				base.ToolWindows[i].TabArea = rect;
				totalHeight += rect.Height;
			}

			TabStripBounds.Height = totalHeight;
		}

		/// <summary>
		/// Vertical layout for tabs on the left or right. It mirrors the horizontal branch of
		/// AdjustTitlebar, with buttons stacked upward from the bottom.
		/// </summary>
		private void CalcPaneHeight()
		{
			bool tabsOnRight = PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position == TabPositions.Right;
			Rectangle rect = Rectangle.Empty;
			if (this.ToolWindows.Count >= 0)
			{
				// A small off-screen bitmap supplies a Graphics for text measurement. Both are
				// disposed after the tabs are placed.
				Bitmap bitmap = new Bitmap(6, 6);
				Graphics g = Graphics.FromImage(bitmap);

				// Get the max height for the font.
				int maxHeight = (int)g.MeasureString("Iy", PaneManager.ToolbarManager.Font).Height;

			    var options = PaneManager.ToolbarManager.EzMdiOptions;
				bool overflowArrows = options.OverflowStyle == OverflowStyles.Arrows;

			    // With icons on, the strip's thickness grows to the tallest image.
			    if (PaneManager.ToolbarManager.EzMdiIcons)
				{
					int count = this.ToolWindows.Count, i;
					ToolWindow window;
					for(i = 0; i < count; i++)
					{
						window = this.ToolWindows[i];
						if (window.Image != null && window.Image.Height > maxHeight)
						{
							maxHeight = window.Image.Height;
						}
					}
				}

				// Setup the hide rect.
				rect = Rectangle.Empty;
				rect.Height = Height;
				// The strip spans the full pane height and is 8 pixels thicker than the text or
				// icon. A 15-pixel font gives a strip 23 wide.
				rect.Width = maxHeight + 8;

				if (tabsOnRight)
				{
					// For tabs on the right, the strip hugs the right edge, one pixel in.
					rect.X = Width - rect.Width - 1;
				}

				if (!overflowArrows)
				{
					TabStripBounds.Y = 0;
				}

				// X and Width change only when the thickness changes, so the scroll offset in Y
				// survives repeated layouts.
				if (TabStripBounds.Width != rect.Width)
				{
					TabStripBounds.Width = rect.Width;
					TabStripBounds.X = rect.Left;
				}

				// Must be assigned before CalcToolWindowHeights, which reads it.
				tabAreaBounds = rect;

				// Get the pane tab locations.
				CalcToolWindowHeights(g);
				
				int bottom = rect.Bottom;
				// Buttons are centred across the strip using a width of 15. A 23-pixel strip gives
				// a left of 4.
				int left = rect.Left + (rect.Width - 15) / 2;

				// Setup open pin list button.
				Rectangle pinListRect;

				// Pin list button
				if (SelectedToolWindow == null || SelectedToolWindow.AllowHide)
				{
					pinListRect = Rectangle.Empty;
					pinListRect.Y = bottom - 21;
					pinListRect.X = left;
					pinListRect.Width = 17;
					pinListRect.Height = 15;
					this.hideButtonBounds = pinListRect;		

					bottom = bottom - 21;
				}
				else
				{
					this.hideButtonBounds = Rectangle.Empty;
				}

				// Scroll left and right buttons
				if (overflowArrows)
				{
					Rectangle arrowLeftRect, arrowRightRect;

					// Setup the arrow right rect
					arrowRightRect = Rectangle.Empty;
					// The right arrow sits just above the hide button, and the left arrow above
					// that. With Height 200: hide button at Y 179, right arrow at 162, left arrow
					// at 145.
					arrowRightRect.Y = bottom - 17;
					arrowRightRect.X = left;
					arrowRightRect.Width = 17;
					arrowRightRect.Height = 15;
					this.ScrollRightBounds = arrowRightRect;		

					bottom = bottom - 17;

					// Setup the arrow left rect.
					arrowLeftRect = Rectangle.Empty;
					arrowLeftRect.Y = bottom - 17;
					arrowLeftRect.X = left;
					arrowLeftRect.Width = 17;
					arrowLeftRect.Height = 15;
					this.ScrollLeftBounds = arrowLeftRect;		

					this.OpenMenuBounds = Rectangle.Empty;
				}
				// Open menu button
				else
				{
					this.ScrollRightBounds = Rectangle.Empty;
					this.ScrollLeftBounds = Rectangle.Empty;
					Rectangle OpenFilesRect = Rectangle.Empty;

					// The open-menu button sits 19 pixels above the hide button, or above the
					// bottom edge when there is no hide button.
					OpenFilesRect.Y = bottom - 19;
					OpenFilesRect.X = left;
					OpenFilesRect.Width = 17;
					OpenFilesRect.Height = 15;
					this.OpenMenuBounds = OpenFilesRect;							
				}

				bitmap.Dispose();
				g.Dispose();

				// Runs after the buttons are placed because the clamp reads ScrollLeftBounds.Top.
				ValidateHeight();

				// Calc the scroll status
                Rectangle rectTabsArea = Rectangle.FromLTRB(rect.Left, rect.Top, rect.Right, overflowArrows ? this.ScrollLeftBounds.Top - 2 : this.OpenMenuBounds.Top - 2);
				// The visible region ends 2 pixels before the left arrow or the menu button. A
				// flag turns on when the first tab starts above the region or the last tab ends
				// below it.
				if (this.ToolWindows.Count > 0)
				{
					if (this.ToolWindows[0].TabArea.Top < rectTabsArea.Top)
					{
						this.scrollLeftEnabled = true;
					}

					if (this.ToolWindows[this.ToolWindows.Count - 1].TabArea.Bottom > rectTabsArea.Bottom)
					{
						this.scrollRightEnabled = true;
					}
				}

			}
			else
			{
				this.hideButtonBounds = Rectangle.Empty;
			}				
			this.tabAreaBounds = rect;
		}

		/// <summary>
		/// Lays out the tab strip, its buttons and the dock padding of the pane.
		/// </summary>
		protected override void AdjustTitlebar()
		{
			// A pane with no parent is attached to the pane the layout returns for identity 0.
			if (this.Parent == null && PaneManager != null && PaneManager.Layout != null && PaneManager.Layout.Panes != null)
			{
				this.Parent = PaneManager.Layout.Panes.FindPaneByIdentity(0);
			}

			// Cleared on every layout, so only the checks further down can turn them on.
			this.scrollLeftEnabled = false;
			this.scrollRightEnabled = false;

			var position = PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position;
			if (position == TabPositions.Left || position == TabPositions.Right)
			{
				// Vertical strips take a separate path. The dock padding at the end still applies
				// to them.
				CalcPaneHeight();
			}
			else
			{
				bool tabsOnBottom = PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position == TabPositions.Bottom;
				Rectangle rect = Rectangle.Empty;
				if (this.ToolWindows.Count >= 0)
				{
					Bitmap bitmap = new Bitmap(6, 6);
					Graphics g = Graphics.FromImage(bitmap);

					// Get the max height for the font.
					int maxHeight = (int)g.MeasureString("Iy", PaneManager.ToolbarManager.Font).Height;

					bool overflowArrows = PaneManager.ToolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Arrows;

					if (PaneManager.ToolbarManager.EzMdiIcons)
					{
						int count = this.ToolWindows.Count, i;
						ToolWindow window;
						for(i = 0; i < count; i++)
						{
							window = this.ToolWindows[i];
							if (window.Image != null && window.Image.Height > maxHeight)
							{
								maxHeight = window.Image.Height;
							}
						}
					}

					rect = Rectangle.Empty;
					rect.Width = Width;
					// The horizontal strip spans the full pane width. Its height is the tallest of
					// font and icons plus 8.
					rect.Height = maxHeight + 8;

					if (tabsOnBottom)
					{
						// For tabs at the bottom, the strip sits one pixel above the pane's bottom
						// edge.
						rect.Y = Height - rect.Height - 1;
					}

					if (!overflowArrows)
					{
						TabStripBounds.X = 0;
					}

					// Y and Height are updated only when the height changes, so the X scroll
					// offset carries across layouts.
					if (TabStripBounds.Height != rect.Height)
					{
						TabStripBounds.Height = rect.Height;
						TabStripBounds.Y = rect.Top;
					}

					tabAreaBounds = rect;

					// Get the pane tab locations.
					CalcToolWindowWidths(g);

					int right = rect.Right;
					// Buttons are centred vertically using a height of 15. A 23-pixel strip at the
					// top gives top = 4.
					int top = rect.Top + (rect.Height - 15) / 2;

					// Pin list button
					Rectangle pinListRect;
					if (SelectedToolWindow == null || SelectedToolWindow.AllowHide)
					{
						pinListRect = Rectangle.Empty;
						// Buttons are laid out right to left. With Width 300: hide button at X
						// 279, right arrow at 262, left arrow at 245. Visible tabs then end at
						// 243.
						pinListRect.X = right - 21;
						pinListRect.Y = top;
						pinListRect.Width = 17;
						pinListRect.Height = 15;
						this.hideButtonBounds = pinListRect;

						right = right - 21;
					}
					else
					{
						this.hideButtonBounds = Rectangle.Empty;
					}

					// Scroll left and right buttons
					if (overflowArrows)
					{
						Rectangle arrowRect = Rectangle.Empty;
						arrowRect.X = right - 17;
						arrowRect.Y = top;
						arrowRect.Width = 17;
						arrowRect.Height = 15;
						this.ScrollRightBounds = arrowRect;

						right = right - 17;

						arrowRect.X = right - 17;
						arrowRect.Y = top;
						arrowRect.Width = 17;
						arrowRect.Height = 15;
						this.ScrollLeftBounds = arrowRect;

						this.OpenMenuBounds = Rectangle.Empty;
					}
					// Open menu button
					else
					{
						this.ScrollRightBounds = Rectangle.Empty;
						this.ScrollLeftBounds = Rectangle.Empty;
						Rectangle openMenuRect = Rectangle.Empty;

						// The open-menu button leaves 19 pixels before the hide button, or before
						// the right edge.
						openMenuRect.X = right - 19;
						openMenuRect.Y = top;
						openMenuRect.Width = 17;
						openMenuRect.Height = 15;
						this.OpenMenuBounds = openMenuRect;
					}

					bitmap.Dispose();
					g.Dispose();

					// Clamps the X offset against the arrow just placed, or zeroes it in menu
					// mode.
					ValidateWidth();

					// Calc the scroll status
					Rectangle rectTabsArea = Rectangle.FromLTRB(rect.Left, rect.Top, overflowArrows ? this.ScrollLeftBounds.Left - 2 : this.OpenMenuBounds.Left - 2, rect.Bottom);
					// Same overflow test as the vertical case, along X.
					if (this.ToolWindows.Count > 0)
					{
						if (this.ToolWindows[0].TabArea.Left < rectTabsArea.Left)
						{
							this.scrollLeftEnabled = true;
						}

						if (this.ToolWindows[this.ToolWindows.Count - 1].TabArea.Right > rectTabsArea.Right)
						{
							this.scrollRightEnabled = true;
						}
					}
				}
				else
				{
					this.hideButtonBounds = Rectangle.Empty;
				}
				this.tabAreaBounds = rect;
			}

			// A tabbed pane has no pin button or title bar, so their bounds are cleared.
			this.pinButtonBounds = Rectangle.Empty;
			this.titleBarBounds = Rectangle.Empty;

			// Reserves room for the strip on the tab side, so docked hosted controls do not cover
			// it. The other sides get 2 pixels.
			switch (PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position)
			{
				case TabPositions.Top:
					base.DockPadding.Left = 2;
					base.DockPadding.Right = 2;
					base.DockPadding.Bottom = 2;
					base.DockPadding.Top = TabArea.Height + 1;
					break;
				case TabPositions.Left:
					base.DockPadding.Left = TabArea.Width + 1;
					base.DockPadding.Right = 2;
					base.DockPadding.Bottom = 2;
					base.DockPadding.Top = 2;
					break;
				case TabPositions.Bottom:
					base.DockPadding.Left = 2;
					base.DockPadding.Right = 2;
					base.DockPadding.Bottom = TabArea.Height + 2;
					base.DockPadding.Top = 2;
					break;
				case TabPositions.Right:
					base.DockPadding.Left = 2;
					base.DockPadding.Right = TabArea.Width + 1;
					base.DockPadding.Bottom = 2;
					base.DockPadding.Top = 2;
					break;
			}
		}
		#endregion

		/// <summary>
		/// Creates the painter that matches the current tab style.
		/// </summary>
		internal void CreateTabPainter()
		{
			// Chooses one renderer per tab style. A style not listed leaves the previous painter
			// in place.
			var manager = PaneManager.ToolbarManager;
			switch (manager.EzMdiOptions.Tabs.Style)
			{
				case TabStyles.VisualStudio2005:
					this.tabPainter = new DefaultToolbarRenderer(manager, manager.EzMdiOptions.Tabs);
					break;
				case TabStyles.Office2000:
					this.tabPainter = new ToolbarPaneRenderer();
					break;
				case TabStyles.Office2003:
					this.tabPainter = new PaneRenderer(manager, manager.EzMdiOptions.Tabs);
					break;
				case TabStyles.WindowsXP:
					this.tabPainter = new ThemedToolbarRenderer();
					break;
				case TabStyles.OfficeXP:
					this.tabPainter = new ToolWindowRenderer();
					break;
			}
		}

		/// <summary>
		/// Draws the pane.
		/// </summary>
		/// <param name="g"></param>
		/// <param name="rc"></param>
		protected override void Draw(Graphics g, ref Rectangle rc)
		{		    
			// The background is painted even when there are no tool windows, then the method
			// returns early.
			this.tabPainter.DrawBackground(g, this);
         
			Rectangle rect = this.tabAreaBounds;
			int toolWindowCount = this.ToolWindows.Count;

			if (toolWindowCount < 1)
			{
				return;
			}

            var tabOptions = this.PaneManager.ToolbarManager.EzMdiOptions.Tabs;
		    bool isVertical = tabOptions.Position != TabPositions.Bottom && tabOptions.Position != TabPositions.Top;
			this.tabPainter.DrawTabBackground(g, this, rect, tabOptions);
			bool overflowArrows = this.PaneManager.ToolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Arrows;

			Rectangle tabsArea = Rectangle.Empty;
			if (!isVertical)
			{
				// Tabs are drawn inside a region that ends 2 pixels before the left arrow, or 3
				// pixels before the menu button.
				tabsArea = Rectangle.FromLTRB(rect.Left, rect.Top, overflowArrows ? ScrollLeftBounds.Left - 2 : OpenMenuBounds.Left - 3, rect.Bottom);
			}
			else
			{
				tabsArea = Rectangle.FromLTRB(rect.Left, rect.Top, rect.Right, overflowArrows ? ScrollLeftBounds.Top - 2 : OpenMenuBounds.Top - 3);
			}

			ToolWindow window;
			Rectangle tabArea =	Rectangle.Empty;
			int i;

			// Drawn from last to first, skipping the selected tab, so earlier tabs paint over
			// later ones where angled tabs overlap. The selected tab is painted afterwards, on
			// top.
			for (i = toolWindowCount - 1; i >= 0; i--)
			{
				// Draw Tab
				window = this.ToolWindows[i];
				tabArea = window.TabArea;

				// In arrow mode, except with the VisualStudio2005 style, tabs are drawn even when
				// they cross the region's edge. Otherwise only tabs wholly inside it are drawn, so
				// overflowed tabs vanish in menu mode.
				if ((overflowArrows && tabOptions.Style != TabStyles.VisualStudio2005) || tabsArea.Contains(tabArea))
				{
					if (i != selectedIndex)
					{
						this.tabPainter.DrawTab(g, this, window, tabArea, tabOptions);
					}
				}
			}

			window = this.SelectedToolWindow;
			if (window != null)
			{
				tabArea =	window.TabArea;
				if ((overflowArrows && tabOptions.Style != TabStyles.VisualStudio2005) || tabsArea.Contains(tabArea))
				{
					this.tabPainter.DrawSelectedTab(g, this, window, tabArea, tabOptions);
				}
			}


			Rectangle mdiButtonArea = Rectangle.Empty;

			if (isVertical)
			{
				// The button background runs from 2 pixels before the left arrow or menu button to
				// the strip's end.
				mdiButtonArea = Rectangle.FromLTRB(rect.Left, overflowArrows ? ScrollLeftBounds.Top - 2 : OpenMenuBounds.Top - 2, rect.Right, rect.Bottom);
			}
			else
			{
				mdiButtonArea = Rectangle.FromLTRB(overflowArrows ? ScrollLeftBounds.Left - 2 : OpenMenuBounds.Left - 2, rect.Top, rect.Right, rect.Bottom);
			}

			// Draw background behind buttons.
			this.tabPainter.DrawEzMdiButtonArea(g, this, mdiButtonArea);
			
			// Draw close button
			if (SelectedToolWindow == null || SelectedToolWindow.AllowHide)
			{
				Rectangle closeRect = hideButtonBounds;
				// An empty rectangle means the hide button was not laid out.
				if (!closeRect.IsEmpty)
				{
					this.tabPainter.DrawClose(g, this, closeRect, false);
				}
			}


			// Draw scroll left and right buttons
			if (!ScrollLeftBounds.IsEmpty)
			{
				// The arrows are drawn enabled or disabled from the flags of the last layout.
				this.tabPainter.DrawScrollLeft(g, this, ScrollLeftBounds, this.scrollLeftEnabled);
			}

			if (!ScrollRightBounds.IsEmpty)
			{
				this.tabPainter.DrawScrollRight(g, this, ScrollRightBounds, this.scrollRightEnabled);
			}

			if (!OpenMenuBounds.IsEmpty)
			{
				this.tabPainter.DrawOpenMenu(g, this, OpenMenuBounds, true);
			}		
		}
		#endregion        
        
        #region Overrided Members

		#region Close
		/// <summary>
		/// Closes the current tool window.
		/// </summary>
		protected override void CloseToolWindow()
		{
			// Closing from the base pane goes through the selection-based Close below.
			this.Close();
		}

		/// <summary>
		/// Called when the tool window is closed by the user.
		/// </summary>
		protected override void Close()
		{
			// Retrieve the close window.
			if (this.selectedIndex >= 0 && this.selectedIndex < this.ToolWindows.Count)
			{
				// A hosted Form is closed through its own Close. Any other control only has its
				// tool window hidden. With no valid selection, nothing happens.
				Control control = this.ToolWindows[this.selectedIndex].HostedControl;
				if (control is Form)
				{
					((Form)control).Close();
				}
				else
				{
					this.ToolWindows[this.selectedIndex].Visible = false;
				}
			}
		}
		#endregion

		/// <summary>
		/// Returns where a point is.
		/// </summary>
		/// <param name="ptScreen"></param>
		/// <returns></returns>
		protected override HitTestValues HitTest(Point ptScreen)
		{
			// Callers pass screen coordinates. Bounds are compared in client coordinates.
			Point pos = PointToClient(ptScreen);
			Rectangle tabArea = this.tabAreaBounds;
			// Buttons are checked only inside the strip: hide, then right arrow, left arrow and
			// menu. An empty rectangle never contains a point, so buttons that were not laid out
			// cannot match.
			if (tabArea.Contains(pos))
			{
				// Check if the mouse is over the close button
				if (HideButtonBounds.Contains(pos))
				{
					return HitTestValues.Delete;
				}
				// Check for right scroll arrow.
				else if (ScrollRightBounds.Contains(pos))
				{
					return HitTestValues.ScrollRight;
				}
				// Check for left scroll arrow.
				else if (ScrollLeftBounds.Contains(pos))
				{
					return HitTestValues.ScrollLeft;
				}
				else if (OpenMenuBounds.Contains(pos))
				{
					return HitTestValues.OpenFiles;
				}

				return HitTestValues.TabArea;
			}

			return HitTestValues.None;
		}
		#endregion

		#region Scroll Helper Routines
		/// <summary>
		/// Scroll the tabs.
		/// </summary>
		/// <param name="bLeft"></param>
		internal void AutoScroll(bool bLeft)
		{
		    // Scrolls 10 pixels per step, or 20 when icons are shown.
		    int amount = 10;
			if (PaneManager.ToolbarManager.EzMdiIcons)
			{
				amount = 20;
			}
             
		    scrolling = true;
			this.Refresh();
            
			// Each pass scrolls and re-lays out, then continues only while the flag for that
			// direction is still on. DoEvents lets input, such as a call to StopAutoScroll, end
			// the loop.
			while (scrolling)
			{
				ScrollTabStrip(amount, bLeft);
				if(bLeft)
					scrolling = scrollLeftEnabled;
				else
					scrolling = scrollRightEnabled;
		            
				System.Windows.Forms.Application.DoEvents();
			}
		}

		internal void StopAutoScroll()	{ this.scrolling = false; }
		#endregion
        
        #region Events
        /// <summary>
        /// Overridden. Raises the <see cref="Control.DoubleClick"/> event.
        /// </summary>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        protected override void OnDoubleClick(EventArgs e)
        {
		    base.OnDoubleClick(e);
        }
        
        #region Drag & Drop

		/// <summary>
		/// Overrided. This event occurs when the user drags an object over a control.
		/// </summary>
		/// <param name="e">Contains state information and event information associated with a System.Windows.Forms.Control.DragEventArgs event.</param>
		protected override void OnDragEnter(DragEventArgs e)
		{
			// Both paths set DragDropEffects.None, so nothing is accepted on entry.
			if (e.Data.GetDataPresent(typeof(TabbedPane).FullName))
			{
				e.Data.GetData(typeof(TabbedPane).FullName);
				e.Effect = DragDropEffects.None;
				return;
			}
            
			e.Effect = DragDropEffects.None;
		}

		/// <summary>
		/// Overrided. This event occurs when the user drags an object over a control.
		/// </summary>
		/// <param name="e">Contains state information and event information associated with a System.Windows.Forms.Control.DragEventArgs event.</param>
		protected override void OnDragOver(DragEventArgs e)
		{
			// reset the state
			this.IsDragOver = false;

		    if (e.Data.GetDataPresent(typeof(TabbedPane).FullName))
			{
                // check the data
				e.Data.GetData(typeof(TabbedPane).FullName);				
				e.Effect = DragDropEffects.None;
			}
			else
			{
				e.Effect = DragDropEffects.None;
		    }
		}

		/// <summary>
		/// Overrided. This event occurs when the user drops an object on a control.
		/// </summary>
		/// <param name="e">Contains state information and event information associated with a System.Windows.Forms.Control.DragEventArgs event.</param>
		protected override void OnDragDrop(DragEventArgs e)
		{
			ToolWindowHolder toolWindowData = null;

			// check that the data is valid
			if (e.Data.GetDataPresent(typeof(TabbedPane).FullName))
			{
				// check the data
				toolWindowData = e.Data.GetData(typeof(TabbedPane).FullName) as ToolWindowHolder;
			}
			
			if (toolWindowData == null)
				return;
		}        

		/// <summary>
		/// Overrided. This event occurs during a drag operation.
		/// </summary>
		/// <param name="e">Contains state information and event information associated with a System.Windows.Forms.QueryContinueDragEventArgs event.</param>
		protected override void OnQueryContinueDrag(QueryContinueDragEventArgs e)
		{
			// is the mouse in the tab area?
			if(HitTest(Control.MousePosition) == HitTestValues.TabArea)
			{
				// don't drag & drop it
				e.Action = DragAction.Cancel;
				// A drag that reaches the tab strip is cancelled, and IsDragOver records it.
				// HitTest takes screen coordinates, as MousePosition provides.
				IsDragOver = true;
			}
			else
			{
				base.OnQueryContinueDrag (e);
			}
		}

		/// <summary>
		/// Overrided. This event occurs during a drag operation.
		/// </summary>
		/// <param name="e">Contains state information and event information associated with a System.Windows.Forms.GiveFeedbackEventArgs event.</param>
		protected override void OnGiveFeedback(GiveFeedbackEventArgs e)
		{		
			base.OnGiveFeedback (e);
		}
        #endregion        
        #endregion

		#region Tool Window Collection Overrided Methods
        protected override ToolWindow GetNextToolWindow()
        {
			// With the list ordered most recent first, next means the less recently used window.
			// For example, with 3 entries and the selection at index 2, the result wraps to index
			// 0.
			if (m_chronoToolWindows.Count == 0)
			{
				return null;
			}

			// Returns null when the selected window is not in the list, including when nothing is
			// selected.
			int nIndex = m_chronoToolWindows.IndexOf(SelectedToolWindow);

			if (nIndex < 0 || nIndex >= m_chronoToolWindows.Count)
			{
				return null;
			}

			nIndex += 1;

			if (nIndex >= m_chronoToolWindows.Count)
			{
				nIndex = 0;
			}

			return m_chronoToolWindows[nIndex];
        }

		protected override ToolWindow GetPreviousToolWindow()
        {
			if (m_chronoToolWindows.Count == 0)
			{
				return null;
			}

			// Moves toward more recently used windows. Index 0 wraps to the last entry.
			int nIndex = m_chronoToolWindows.IndexOf(SelectedToolWindow);

			if (nIndex < 0 || nIndex >= m_chronoToolWindows.Count)
			{
				return null;
			}

			nIndex -= 1;

			if (nIndex < 0)
			{
				nIndex = m_chronoToolWindows.Count - 1;
			}

			return m_chronoToolWindows[nIndex];
        }

		internal void OnToolWindowsChanged(object sender, EventArgs e)
		{
			// Only the counts are compared. Equal counts leave the list untouched, even if the
			// members differ.
			int countChrono = this.m_chronoToolWindows.Count;
			int count = ToolWindowCount;

			if (countChrono > count)
			{
				// Walks backwards so RemoveAt does not shift entries that are still to be checked.
				for (int i = countChrono - 1; i >= 0; i--)
				{
					if (!ToolWindows.Contains(m_chronoToolWindows[i]))
					{
						m_chronoToolWindows.RemoveAt(i);
					}
				}

				return;
			}

			if (countChrono < count)
			{
				for (int i = 0; i < count; i++)
				{
					if (!m_chronoToolWindows.Contains(ToolWindows[i]))
					{
						// New windows are appended, so they count as least recently used until
						// selected.
						m_chronoToolWindows.Add(ToolWindows[i]);
					}
				}
			}
		}

		private void BeginValidateChrono()
		{
		    // While PaneManager.CtrlTabPending is set, the order is left unchanged, so next and
		    // previous step through a fixed list.
		    if (this.PaneManager.CtrlTabPending)
                return;

			if (this.SelectedToolWindow != null)
			{
				// Moves the selected window to the front of the list. ResumeLayout(false) does not
				// force a layout pass.
				this.PaneManager.ToolbarManager.SuspendLayout();
				int index = m_chronoToolWindows.IndexOf(this.SelectedToolWindow);
				if (index != -1)
				{
					this.m_chronoToolWindows.RemoveAt(index);
				}
				
				this.m_chronoToolWindows.Insert(0, this.SelectedToolWindow);
				this.PaneManager.ToolbarManager.ResumeLayout(false);
			}
		}
		#endregion

		internal override int SelectedIndex
		{
			get
			{
				return base.SelectedIndex;
			}
			set
			{
				if (value >= this.ToolWindows.Count || value < 0)
				{
					throw new ArgumentOutOfRangeException("value must be in the range 0 - ToolWindows.Count - 1");
				}
				// Goes through the SelectedToolWindow setter, so the recent-use order and
				// visibility are updated too.
				SelectedToolWindow = this.ToolWindows[value];
			}
		}

		public override ToolWindow SelectedToolWindow
		{
			get
			{				
				return base.SelectedToolWindow;
			}
			set
			{
				// Reselecting the current window skips the base setter but still raises
				// OnSelectedIndexChanged.
				if (base.SelectedToolWindow != value)
				{
					base.SelectedToolWindow = value;
				}
				else
				{
					OnSelectedIndexChanged();
				}

				// Runs on every assignment: the window moves to the front of the recent-use list,
				// then its tab is scrolled or moved into view.
				BeginValidateChrono();
				EnsureSelectedTabVisible();
			}
		}

		internal void EnsureSelectedTabVisible()
		{
            var position = this.PaneManager.ToolbarManager.EzMdiOptions.Tabs.Position;
            if (position == TabPositions.Left || position == TabPositions.Right)
			{
				EnsureSelectedTabVisibleVertical();
			}
			else
			{
				ToolWindow tab = this.SelectedToolWindow;

				if (tab == null)
					return;

			    if (this.PaneManager.ToolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Arrows)
				{
					Rectangle arrowLeftRect = this.ScrollLeftBounds;
					int rightLimit = arrowLeftRect.Left;
					int selectedTabLeft = tab.TabArea.Left;
					int selectedTabRight = tab.TabArea.Right;
					
					if (selectedTabLeft < 0)
					{
						// A tab cut off at the left is scrolled back so it starts 25 pixels in. A
						// left edge of -40 scrolls by 65.
						this.ScrollTabStrip(-1 * selectedTabLeft + 25, true);
					}
					else if	(selectedTabRight > rightLimit)
					{
						// A tab running past the left arrow is scrolled by its overhang plus 25.
						// Right 270 against an arrow at 245 scrolls by 50. ScrollTabStrip then
						// clamps the result.
						this.ScrollTabStrip(selectedTabRight - rightLimit + 25, false);
					}
				}
				else
				{
					// In menu mode, a selected tab that ends past the menu button is moved to the
					// front of ToolWindows and becomes index 0. Index 0 is skipped because it
					// already starts the strip.
					if (selectedIndex > 0)
					{
						int menuLeft = OpenMenuBounds.Left;
						int selectedTabRight = tab.TabArea.Right;
						if (selectedTabRight > menuLeft)
						{
							// Move to first tab
						    this.ToolWindows.MoveToIndex(0, tab);
						    selectedIndex = 0;
						}
					}
				}

			}
		}

		internal void EnsureSelectedTabVisibleVertical()
		{
            ToolWindow tab = this.SelectedToolWindow;

			if (tab == null)
				return;

            if (this.PaneManager.ToolbarManager.EzMdiOptions.OverflowStyle == OverflowStyles.Arrows)
			{
				Rectangle arrowLeftRect = this.ScrollLeftBounds;
				int scrollPosition = arrowLeftRect.Top;
				int topPosition = tab.TabArea.Top;
				int bottomPosition = tab.TabArea.Bottom;

				if (topPosition < 0)
				{
					// Same rule as the horizontal case along Y: scroll the tab to 25 pixels from
					// the top, or scroll by its overhang below the left arrow plus 25.
					this.ScrollTabStrip(-1 * topPosition + 25, true);
				}
				else if	(bottomPosition > scrollPosition)
				{
					this.ScrollTabStrip(bottomPosition - scrollPosition + 25, false);
				}
			}
			else
			{
				// In menu mode, a tab ending below the menu button's top is moved to index 0.
				if (selectedIndex > 0)
				{
				    int menuPosition = OpenMenuBounds.Top;
					int selectedTabRight = tab.TabArea.Bottom;
					if (selectedTabRight > menuPosition)
					{
						// Move to first tab
                        ToolWindows.MoveToIndex(0, tab);
                        selectedIndex = 0;
					}
				}
			}

		}
	}
}
