/*
 * Lays out and paints a strip of tabs along one edge of a docking area, with one group of tabs per
 * pinned pane and one tab per tool window in that pane. RecalculateLayout measures each tool
 * window's text and image, sets the strip's thickness and rebuilds m_tabInfos with one PaneSlot
 * per pane. draw, PaneAt and GetPaneBounds then read those slots by the same index as
 * m_tpinnedPanes, so RecalculateLayout has to run after the pinned panes change and before
 * painting or hit testing. The edge served is taken from the Name prefix together with
 * m_Horizontal. Mouse input, both at runtime and through DesignTimeWndProc, is handed on to the
 * PaneDockManager.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;


namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	///		Channel control that hosts the tabs of pinned panes.
	/// </summary>
	[DesignTimeVisible(false)]
	[Designer("DataDynamics.SharpUI.Toolbars.Design.ChannelDesigner, SharpUI.Toolbars.Design", typeof(System.ComponentModel.Design.IDesigner))]
	[TypeConverter("DataDynamics.SharpUI.Toolbars.Design.ChannelTypeConverter, SharpUI.Toolbars.Design")]
	[ToolboxItem(false)]
	[DesignerSerializer("DataDynamics.SharpUI.Toolbars.Design.ChannelCodeDomSerializer, SharpUI.Toolbars.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design")]
	public sealed class Channel : Control
	{
		#region members
		/// <summary>
		/// Added once per tool window to a group's length in the bOfficeTabs style, where it equals
		/// the 10-pixel tab base plus the 1-pixel separator step, and GAP-1 separates groups in
		/// vertical channels.
		/// </summary>
		private static int GAP = 11;
		/// <summary>
		/// RecalculateLayout adds m_ChnSpace + 2*m_ChnEdge, which is 6, to the thickest tab.
		/// m_ChnSpace also shifts bottom and right channels' tabs off their outer edge.
		/// </summary>
		private static int m_ChnSpace = 2, m_ChnEdge = 2;

		/***** channel name prefixes *****/
		internal static string	TopChannelName		 = "channelTop";		
		/// <summary>
		/// These prefixes and TopChannelName are matched with Name.StartsWith to choose tab
		/// outlines, offsets and border lines. They also serve as base names for
		/// MakeUniqueComponentName.
		/// </summary>
		internal static string	RightChannelName		 = "channelRight";
		internal static string	BottomChannelName		 = "channelBottom";		
		internal static string	LeftChannelName		 = "channelLeft";
		
		// holds pinned panes
		internal PaneCollection		m_tpinnedPanes;

		// holds channel dimension and tab information
		private System.Collections.ArrayList	m_tabInfos;

		// determines the control orientation
		private bool				m_Horizontal;

		// stores reference to the pane manager instance
		private PaneDockManager			m_PaneManager;	
	
		/// <summary>
		/// Layout record for one pinned pane. Bounds covers the whole group. ToolWindowBounds holds
		/// one boxed Rectangle per tool window in ToolWindows order, so entry iTab belongs to
		/// pane.ToolWindows[iTab].
		/// </summary>
		private struct PaneSlot
		{
			public Rectangle		Bounds;
			public System.Collections.ArrayList	ToolWindowBounds;
			
			/// <summary>
			/// A default struct leaves ToolWindowBounds null, so this must run before tab
			/// rectangles are added.
			/// </summary>
			public void Initialize()
			{
				Bounds = Rectangle.Empty;
				ToolWindowBounds = new System.Collections.ArrayList();
			}
		} ;
		#endregion

		#region ctos

		/// <summary>
		/// Runtime constructor, parented to owner with empty text. The pinned pane collection gets
		/// the manager's Layout as its Container, which the PaneManager setter repeats lazily for
		/// the parameterless constructor.
		/// </summary>
		internal Channel(bool bHorizontal, Control owner, PaneDockManager pm)
			:base(owner,String.Empty)
		{		
			ClientPaneLayout tmp = pm.Layout;			
						
			m_tpinnedPanes = new PaneCollection(pm);
			m_tpinnedPanes.Container = tmp;			

			m_tabInfos = new System.Collections.ArrayList();
			m_Horizontal = bHorizontal;						
			m_PaneManager = pm;

			TabStop = false;

			// With UserPaint, AllPaintingInWmPaint and the empty OnPaintBackground, all pixels
			// come from draw, and DoubleBuffer composes them off-screen.
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);			
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.UserMouse, true);
			SetStyle(ControlStyles.UserPaint, true);
		}
		
		/// <summary>
		/// Initializes a new instance of the Channel class
		/// </summary>
		public Channel()
		{		
			// This constructor leaves m_PaneManager and m_tpinnedPanes null. draw,
			// RecalculateLayout and the mouse handlers dereference m_PaneManager, so PaneManager
			// must be assigned first.
			m_tabInfos = new System.Collections.ArrayList();
							
			TabStop = false;

			SetStyle(ControlStyles.AllPaintingInWmPaint, true);			
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.UserMouse, true);
			SetStyle(ControlStyles.UserPaint, true);
		}
		#endregion

		#region props
		/// <summary>
		/// Gets or sets the host container maintaing this channe.
		/// </summary>
		public SharpUI.Toolbars.UiToolbarManager		UiToolbarManager
		{
			// The setter stores nothing here; it only adds this channel to value.reserveList. The
			// getter instead reads m_PaneManager.ToolbarManager and returns null until a
			// PaneManager is assigned.
			set
			{
				value.reserveList.Add(this);
			}
			get
			{
				if (m_PaneManager == null)
					return null;

				return m_PaneManager.ToolbarManager;
			}
		}	


		/// <summary>
		/// Gets or sets the collection of pinned panes
		/// </summary>
		internal PaneCollection PinnedPanes
		{
			set
			{
				m_tpinnedPanes = value;
			}
			get
			{
				return m_tpinnedPanes;
			}
		}

		internal PaneDockManager PaneManager
		{
			get
			{
				return m_PaneManager;
			}
			set
			{
				// A pinned pane collection is created only when none exists. An existing
				// collection keeps its earlier manager and Container when the manager is replaced.
				if (m_PaneManager != value)
				{
					m_PaneManager = value;

					if (m_tpinnedPanes == null && m_PaneManager != null)
					{
						m_tpinnedPanes = new PaneCollection(m_PaneManager);
						m_tpinnedPanes.Container = m_PaneManager.Layout;
					}
				}
			}
		}

		/// <summary>
		/// Write-only, and nothing is recomputed here. The new orientation takes effect at the next
		/// RecalculateLayout and paint.
		/// </summary>
		internal bool Horizontal
		{
			set
			{
				m_Horizontal = value;
			}
		}
		#endregion

		#region rendering
		/// <summary>
		/// Main drawing function
		/// </summary>
		/// <param name="g">Graphics surface on which to perform the drawing.</param>
		private void draw(Graphics g)
		{									
			// RecalculateLayout sets the thickness to 0 when there are no panes, so an empty
			// channel returns here and paints nothing.
			if (Width == 0 || Height == 0)
				return;

			// When set, the group is painted as one block with separator lines, and only the
			// selected tab shows text. Otherwise each tab gets its own outline path, and every tab
			// shows its text.
			bool bOfficeTabs = m_PaneManager.ToolbarManager.ToolWindowOptions.Tabs.Style == TabStyles.OfficeXP;

			m_PaneManager.tabPainter.DrawChannelBack(g, this, ClientRectangle, m_PaneManager.ToolbarManager);

			Pen outerBorderPen = new Pen(new SolidBrush(SystemColors.ControlDark),1);

			// "Iy" gives a line height that covers ascender and descender. This matches the
			// measurement RecalculateLayout used, and it centres text across the strip.
			int textHeight = (int)g.MeasureString("Iy", m_PaneManager.ToolbarManager.Font).Height;
			int iPaneCount = m_tabInfos.Count;
			
			Pane pane;
			Rectangle rChannel = Rectangle.Empty;

			PaneSlot info;
			Rectangle rTab = Rectangle.Empty;
			ToolWindow window;		

			Point point=Point.Empty;
			Point pointFrom=Point.Empty;
			Point pointTo=Point.Empty;
			Image pImage;
			GraphicsPath path=new GraphicsPath();
			Brush br = null;

			// Slot iPanes is paired with pinned pane iPanes, relying on both lists being built in
			// the same order.
			for(int iPanes=0; iPanes < iPaneCount; iPanes++)
			{
				info = (PaneSlot)m_tabInfos[iPanes];
				
				pane = m_tpinnedPanes[iPanes];

				if (bOfficeTabs)
				{
					m_PaneManager.tabPainter.DrawChannel(g, this, info.Bounds, UiToolbarManager, null);				
				}

				rChannel = info.Bounds;
				
				int iTabsOnThisPane = info.ToolWindowBounds.Count;

				if (m_Horizontal)
				{
					for (int iTab=0; iTab < iTabsOnThisPane; iTab ++)
					{
						rTab = (Rectangle)info.ToolWindowBounds[iTab];
						path.Reset();

						if (!bOfficeTabs)
						{
							if (br != null)
								br.Dispose();
							br = new LinearGradientBrush(rTab, m_PaneManager.ToolbarManager.EzMdiTabEndColor, m_PaneManager.ToolbarManager.EzMdiTabStartColor, LinearGradientMode.Vertical);

							// Top channels get a tab outline open at the top with 2-pixel
							// chamfered lower corners. For rTab (10,0,50,20) the lines are
							// (9,0)-(9,18), (11,20)-(58,20) and (60,18)-(60,0). Other horizontal
							// channels get the mirror image, open at the bottom.
							if (this.Name.StartsWith(TopChannelName))
							{
								path.AddLine(rTab.Left-1, rTab.Top, rTab.Left-1, rTab.Bottom-2);
								path.AddLine(rTab.Left+1, rTab.Bottom, rTab.Right-2, rTab.Bottom);
								path.AddLine(rTab.Right, rTab.Bottom-2, rTab.Right, rTab.Top);
							}
							else
							{
								path.AddLine(rTab.Left-1, rTab.Bottom, rTab.Left-1, rTab.Top+2);
								path.AddLine(rTab.Left+1, rTab.Top, rTab.Right-2, rTab.Top);
								path.AddLine(rTab.Right, rTab.Top+2, rTab.Right, rTab.Bottom);
							}
						}					
			

						window=pane.ToolWindows[iTab];
						if (bOfficeTabs)
						{
							// Each tab except the first gets a vertical separator at its left
							// edge, so the group's own left border is not doubled.
							if (iTab != 0)
							{
								pointFrom = rTab.Location;
								pointTo = Point.Empty;
								pointTo.X = rTab.Left;
								pointTo.Y = rTab.Bottom-1;

								g.DrawLine(outerBorderPen, pointFrom, pointTo);
							}
						}
						else
						{
							m_PaneManager.tabPainter.DrawChannel(g, this, rTab, UiToolbarManager, path);
						}

						point.X = rTab.Left+3;
						point.Y = rTab.Top+3;
					
						if ( (pImage=window.Image) != null)
						{
							// The image is centred across the strip. With a 22-pixel strip and a
							// 16-pixel image, y is 3. Bottom channels add 2 because their tabs
							// begin m_ChnSpace below the top.
							point.Y = (rChannel.Height - pImage.Height)/2;
							if (Dock == DockStyle.Bottom)						
								point.Y +=2;
							
							g.DrawImageUnscaled(pImage, point);
							// Text then starts just past the image, and y returns to the tab's
							// default row.
							point.X += pImage.Width;
							point.Y = rTab.Top+3;
						}


						if (bOfficeTabs)
						{
							// Only the selected tab has room for its text, since layout gave only
							// that tab the widest text width.
							if (pane.SelectedIndex == iTab)
							{
								point.Y = (rChannel.Height - textHeight)/2;
								if (Dock == DockStyle.Bottom)						
									point.Y +=2;

								g.DrawString(window.Text,
									m_PaneManager.ToolbarManager.Font,
									new SolidBrush(m_PaneManager.ToolbarManager.TextColor),
									point, null);
							}
						}
						else
						{
							point.Y = (rChannel.Height - textHeight)/2;
							if (Dock == DockStyle.Bottom)						
								point.Y +=2;

							g.DrawString(window.Text,
								m_PaneManager.ToolbarManager.Font,
								new SolidBrush(m_PaneManager.ToolbarManager.BackTabTextColor),
								point, null);
						}
					}

					// This closes the group with left and right borders, plus a line on the side
					// facing the docked panes: the bottom for top channels and the top otherwise.
					if (bOfficeTabs)
					{
						//draw inferior border
						pointFrom=rChannel.Location;
						pointTo=Point.Empty;
						pointTo.X = rChannel.Left;
						pointTo.Y = rChannel.Bottom-1;
						g.DrawLine(outerBorderPen, pointFrom, pointTo);

						//draw right border
						pointFrom.X = rChannel.Right-1;
						pointFrom.Y = rChannel.Top;
						pointTo.X = rChannel.Right-1;
						pointTo.Y = rChannel.Bottom-1;
						g.DrawLine(outerBorderPen, pointFrom, pointTo);

						//draw last line
						if (this.Name.StartsWith(TopChannelName))
						{
							pointFrom.X = rChannel.Left;
							pointFrom.Y = rChannel.Bottom;
							pointTo.X = rChannel.Right-1;
							pointTo.Y = rChannel.Bottom;
						}
						else
						{
							pointFrom.X = rChannel.Left;
							pointFrom.Y = rChannel.Top;
							pointTo.X = rChannel.Right-1;
							pointTo.Y = rChannel.Top;
						}
						g.DrawLine(outerBorderPen, pointFrom, pointTo);					
					}
				}
				else
				{
					for (int iTab=0; iTab < iTabsOnThisPane; iTab ++)
					{
						rTab = (Rectangle)info.ToolWindowBounds[iTab];
						path.Reset();

						if (!bOfficeTabs)
						{
							if (br != null)
								br.Dispose();
							br = new LinearGradientBrush(rTab, m_PaneManager.ToolbarManager.EzMdiTabEndColor, m_PaneManager.ToolbarManager.EzMdiTabStartColor, LinearGradientMode.Horizontal);

							// Left channels get a tab outline open on the left edge, and right
							// channels the mirror, open on the right. Both have chamfered corners
							// like the horizontal tabs.
							if (this.Name.StartsWith(LeftChannelName))
							{
								path.AddLine(rTab.Left, rTab.Top-1, rTab.Right-2, rTab.Top-1);
								path.AddLine(rTab.Right, rTab.Top+1, rTab.Right, rTab.Bottom-2);
								path.AddLine(rTab.Right-2, rTab.Bottom, rTab.Left, rTab.Bottom);
							}
							else
							{
								path.AddLine(rTab.Right, rTab.Top-1, rTab.Left+2, rTab.Top-1);
								path.AddLine(rTab.Left, rTab.Top+1, rTab.Left, rTab.Bottom-2);
								path.AddLine(rTab.Left+2, rTab.Bottom, rTab.Right, rTab.Bottom);
							}
						}					

						window=pane.ToolWindows[iTab];
						if (bOfficeTabs)
						{
							if (iTab != 0)
							{
								pointFrom = rTab.Location;
								pointTo.X = rTab.Right-1;
								pointTo.Y = rTab.Top;
								g.DrawLine(outerBorderPen, pointFrom, pointTo);
							}
						}
						else
						{
							m_PaneManager.tabPainter.DrawChannel(g, this, rTab, UiToolbarManager, path);
						}

						point.X = rTab.Left+3;
						point.Y = rTab.Top+3;
					
						if ( (pImage=window.Image) != null)
						{
							// The image is centred across the strip's width. Right channels add 2
							// because their tabs start m_ChnSpace in from the left.
							point.X = (rChannel.Width - pImage.Width)/2;
							if (Dock == DockStyle.Right)						
								point.X += 2;
							
							g.DrawImageUnscaled(pImage, point);
							point.Y += pImage.Height;
							point.X = rTab.Left+3;
						}


						if (bOfficeTabs)
						{
							if (pane.SelectedIndex == iTab)
							{
								// This places the rotated text line across the strip's centre.
								// Left channels move it 2 pixels toward the outer edge.
								point.X = (rChannel.Width - textHeight)/2;
								if (Dock == DockStyle.Left)						
									point.X -= 2;

								DrawVertical(g, window.Text, new SolidBrush(m_PaneManager.ToolbarManager.TextColor), point, textHeight);
							}
						}
						else
						{
							point.X = (rChannel.Width - textHeight)/2;
							if (Dock == DockStyle.Left)						
								point.X -= 2;

							DrawVertical(g, window.Text, new SolidBrush(m_PaneManager.ToolbarManager.BackTabTextColor), point, textHeight);
						}
					}

					// This draws the top and bottom borders of the vertical group, then a side
					// border on the right for left channels and on the left otherwise.
					if (bOfficeTabs)
					{
						//draw right border
						pointFrom=rChannel.Location;
						pointTo.X = rChannel.Right-1;
						pointTo.Y = rChannel.Top;
						g.DrawLine(outerBorderPen, pointFrom, pointTo);

						//draw bottom border
						pointFrom.X = rChannel.Left;
						pointFrom.Y = rChannel.Bottom-1;
						pointTo.X = rChannel.Right-1;
						pointTo.Y = rChannel.Bottom-1;
						g.DrawLine(outerBorderPen, pointFrom, pointTo);					

						//draw last line
						if (this.Name.StartsWith(LeftChannelName))
						{
							pointFrom.X = rChannel.Right;
							pointFrom.Y = rChannel.Top;
							pointTo.X = rChannel.Right;
							pointTo.Y = rChannel.Bottom-1;
							g.DrawLine(outerBorderPen, pointFrom, pointTo);					
						}
						else
						{
							pointFrom = rChannel.Location;
							pointTo.X = rChannel.Left;
							pointTo.Y = rChannel.Bottom-1;
							g.DrawLine(outerBorderPen, pointFrom, pointTo);					
						}
					}
				}				
			}
		}	

		/// <summary>
		/// Draws text turned a quarter clockwise, its line from point across textHeight: Mono's
		/// GDI+ draws no text with StringFormatFlags.DirectionVertical at a point.
		/// </summary>
		private void DrawVertical(Graphics g, string text, Brush brush, Point point, int textHeight)
		{
			// A 90° clockwise turn makes glyphs grow toward negative x from the origin.
			// Translating by textHeight keeps the line between point.X and point.X+textHeight.
			// Save and Restore undo the transform for later drawing.
			GraphicsState state = g.Save();
			g.TranslateTransform(point.X + textHeight, point.Y);
			g.RotateTransform(90);
			g.DrawString(text, m_PaneManager.ToolbarManager.Font, brush, 0, 0);
			g.Restore(state);
		}

		/// <summary>
		/// Paints the channel.
		/// </summary>
		/// <param name="e">Paint event data.</param>
		protected override void OnPaint(PaintEventArgs e)
		{
			draw(e.Graphics);
		}

		/// <summary>
		/// On becoming visible with slots already laid out, the channel asks the toolbar manager to
		/// redo the dock layout so its thickness is accounted for.
		/// </summary>
		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged (e);

			if (Visible && m_tabInfos.Count > 0)
				m_PaneManager.ToolbarManager.RefreshDockLayout();
		}

		/// <summary>
		/// Suppresses background painting.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}


		/// <summary>
		/// Panes not held by this channel are ignored. Removing one shifts the later indices, so
		/// the layout is rebuilt to keep m_tabInfos aligned.
		/// </summary>
		internal void RemovePane(Pane pane)
		{
			int iIndex = m_tpinnedPanes.IndexOfPane(pane);
			if (iIndex == -1)
				return;

			// remove pane from collection 
			m_tpinnedPanes.RemoveAt(iIndex); 
			
			// recalculate channel position
			RecalculateLayout();
		}

		/// <summary>
		/// Converts the screen point to client coordinates, then tests each group's Bounds and the
		/// tabs within it. A tab is reported only where it also lies inside its group's Bounds. The
		/// result is null with index -1 for a point between groups or outside them.
		/// </summary>
		internal Pane PaneAt(Point ptScreen, out int iToolWindowIndex)
		{
			Point pt = PointToClient(ptScreen);
			iToolWindowIndex = -1;
			int c = m_tabInfos.Count;
			for (int i = 0; i < c; i ++)
			{
				PaneSlot		info=(PaneSlot)m_tabInfos[i];
				if (info.Bounds.Contains(pt))
				{
					Rectangle			rTab;
					int iTabs = info.ToolWindowBounds.Count;
					for (int iTab = 0; iTab < iTabs; iTab++)
					{
						rTab=(Rectangle)info.ToolWindowBounds[iTab];
						if (rTab.Contains(pt))
						{
							iToolWindowIndex = iTab;
							return m_tpinnedPanes[i];
						}
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Treats the tool windows of all pinned panes as one flat sequence. With panes of 2 and 3
		/// windows, index 3 gives the second pane and its second window. If the index is out of
		/// range, pPane stays null and tw holds the last window visited, or null when there are
		/// none.
		/// </summary>
		internal void GetToolWindowByIndex(int iIndex, out Pane pPane, out ToolWindow tw)
		{
			int iCounter=0;
			pPane = null;
			tw = null;

			int iPanesCount=PinnedPanes.PaneCount;
			Pane pPaneCurrent;
			int iWindowsCount=0;

			for(int iPanes=0; iPanes < iPanesCount; iPanes++)
			{
				pPaneCurrent=PinnedPanes[iPanes];
				iWindowsCount=pPaneCurrent.ToolWindows.Count;

				for(int iTabs=0; iTabs < iWindowsCount; iTabs++)
				{					
					tw=pPaneCurrent.ToolWindows[iTabs];
					if(iCounter == iIndex)
					{
						pPane=pPaneCurrent;
						return;
					}
					iCounter++;
				}
			}
		}

		/// <summary>
		/// Returns Empty for a null or foreign pane, and for a pane whose slot has not been built
		/// by RecalculateLayout yet.
		/// </summary>
		internal Rectangle GetPaneBounds(Pane pPane)
		{
			if (pPane == null || !m_tpinnedPanes.ContainsPane(pPane))
				return Rectangle.Empty;

			int index = m_tpinnedPanes.IndexOfPane(pPane);
			if (index == -1)
				return Rectangle.Empty;
			if (index >= m_tabInfos.Count)
				return Rectangle.Empty;

			PaneSlot		info=(PaneSlot)m_tabInfos[index];
			return info.Bounds;
		}


		/// <summary>
		/// Works in three phases: it sizes the strip's thickness, rebuilds the slot rectangles,
		/// then repaints and registers or unregisters the channel as a design component.
		/// </summary>
		internal void RecalculateLayout()
		{
			int		maxHeight = 0;
			Graphics g = CreateGraphics();
			bool bOfficeTabs = m_PaneManager.ToolbarManager.ToolWindowOptions.Tabs.Style == TabStyles.OfficeXP;

			int textHeight = (int)g.MeasureString("Iy", m_PaneManager.ToolbarManager.Font).Height;
			Pane pPane;
			int widthIcon = 0;
			ToolWindow tw;
			int w;
			int iIcon;
			Image pImage;

			if (m_tpinnedPanes != null && m_tpinnedPanes.PaneCount != 0)
			{
				int len = m_tpinnedPanes.PaneCount;
				for (int i=0; i < len; i++)
				{
					pPane = m_tpinnedPanes[i];
					if (pPane != null)
					{
						widthIcon = pPane.ToolWindows.Count;
						{
							// Search the max tab thickness.
							for (int k=0; k < widthIcon; k ++)
							{
								tw=pPane.ToolWindows[k];
								w = 0;
								// A tab's thickness is textHeight if it has text, or the image's
								// cross-strip size if that is larger. With textHeight 15 and a
								// 16-pixel image, the strip becomes 16 + 6 = 22.
								if (tw.Text != null && tw.Text.Length > 0)
									w += textHeight;

								if (tw.Image != null)
								{
									iIcon = m_Horizontal ? tw.Image.Height : tw.Image.Width ;

									if (iIcon>w)
										w = iIcon;
								}

								// keep bigger
								if (w > maxHeight)
									maxHeight = w;
							}
						}
					}
				}
				// Add the extra gap
				maxHeight += m_ChnSpace + 2*m_ChnEdge;
			}

			// Check to see if we need to resize this channel
			if (m_Horizontal)
			{
				if (Height != maxHeight)
					Height = maxHeight;
			}
			else
			{
				if (Width  != maxHeight)
					Width = maxHeight;
			}


			// create tab rectangles based on above calculations
			m_tabInfos.Clear();

			// x and tabTop track the running position along the strip. In vertical channels y
			// serves as the tab width: Width-3 on the left, Width-2 on the right, with x moved in
			// by m_ChnSpace. Bottom channels start tabs m_ChnSpace down and one pixel taller.
			int x=0;
			int y=-1;
			int h=Height-3;
			int tabTop=0;

			if (Name.StartsWith(BottomChannelName))
			{
				tabTop=m_ChnSpace;
				h++;
			}
			else if (Name.StartsWith(LeftChannelName))
			{
				y=Width-3;
			}
			else if (Name.StartsWith(RightChannelName))
			{
				y=Width-2;
				x=m_ChnSpace;
			}

			int iPanesCount0=m_tpinnedPanes.PaneCount;
			for(int iPanes=0; iPanes < iPanesCount0; iPanes++)
			{
				pPane=m_tpinnedPanes[iPanes];

				if(pPane != null)
				{
					PaneSlot		rect = new PaneSlot();
					rect.Initialize();

					if(m_Horizontal)
					{
						int widthTextSum=0;

						// The first group starts one pixel in from the strip's start.
						if (iPanes==0)
							x++;
						
						rect.Bounds.X = x;
						rect.Bounds.Y = tabTop;
						rect.Bounds.Height = h;

						SizeF sizef = (SizeF) Size.Empty;
						int widthIconSum=0;
						widthIcon = pPane.ToolWindows.Count;
						for(int iTabs1=0; iTabs1 < widthIcon; iTabs1++)
						{
							tw=pPane.ToolWindows[iTabs1];

							sizef = g.MeasureString(tw.Text, m_PaneManager.ToolbarManager.Font);
							pImage=tw.Image;
							if(pImage != null)
							{
								sizef.Width += pImage.Width;
								widthIconSum+=pImage.Width;
							}

							// In the bOfficeTabs style only the widest text counts, because only
							// the selected tab shows text. Otherwise all text widths are summed.
							if (bOfficeTabs)
							{
								if (sizef.Width > widthTextSum)
									widthTextSum = Convert.ToInt32(sizef.Width);
							}
							else
							{
								widthTextSum+=Convert.ToInt32(sizef.Width);
							}
						}
						if (bOfficeTabs)
						{
							// Example for two windows with texts measuring 40 and 60 and no
							// images: widthTextSum is 60, so the width is 60 + 2*11 = 82. The tabs
							// then take 10+1 and 70+1 pixels, which also total 82.
							rect.Bounds.Width = widthTextSum+(pPane.ToolWindowCount*GAP)+widthIconSum;
						}
						else
						{
							rect.Bounds.Width = widthTextSum+widthIconSum;
						}


						// The selected window is matched by IdentityId rather than by position in
						// ToolWindows.
						int selectedIndex=-1;
						if (pPane.SelectedToolWindow != null)
							selectedIndex=pPane.SelectedToolWindow.IdentityId;
						for(int iTabs2=0; iTabs2 < widthIcon; iTabs2++)
						{
							tw = pPane.ToolWindows[iTabs2];
							pImage=tw.Image;

							// Every tab gets a 10-pixel base. Its x advances by the tab width plus
							// one pixel between tabs.
							int widthTab=10;
							if (bOfficeTabs)
							{
								if (tw.IdentityId == selectedIndex)
								{
									widthTab+=widthTextSum;
								}
							}
							else
							{
								sizef = g.MeasureString(tw.Text, m_PaneManager.ToolbarManager.Font);
								widthTab+=Convert.ToInt32(sizef.Width);
							}

							if (pImage != null)
							{
								widthTab+=pImage.Width;
							}

							Rectangle rTab=Rectangle.Empty;
							rTab.X=x;
							rTab.Y=tabTop;							
							rTab.Width=widthTab;
							rTab.Height=h;
							rect.ToolWindowBounds.Add(rTab);

							x+=rTab.Width;
							
							x++;
						}
						// The next group starts 10 pixels past this group's Bounds rather than
						// past the last tab.
						x = rect.Bounds.Right+10;
					}
					else
					{
						// Vertical measuring makes the text's length come out in sizef.Height,
						// which is why heights are summed below.
						StringFormat format = new StringFormat(StringFormatFlags.DirectionVertical);
						int widthTextSum=0;

						if (iPanes==0)
							tabTop++;

						rect.Bounds.X = x;
						rect.Bounds.Y = tabTop;
						rect.Bounds.Width = y;

						SizeF sizef = (SizeF) Size.Empty;
						int widthIconSum=0;
						widthIcon = pPane.ToolWindowCount;
						for(int iTabs1=0; iTabs1 < widthIcon; iTabs1++)
						{
							tw=pPane.ToolWindows[iTabs1];

							sizef = g.MeasureString(tw.Text, m_PaneManager.ToolbarManager.Font, Point.Empty, format);
							pImage=tw.Image;
							if(pImage != null)
							{
								sizef.Height += pImage.Height;
								widthIconSum+=pImage.Height;
							}

							if (bOfficeTabs)
							{
								if (sizef.Height > widthTextSum)
									widthTextSum = Convert.ToInt32(sizef.Height);
							}
							else
							{
								widthTextSum+=Convert.ToInt32(sizef.Height);
							}
						}
						if (bOfficeTabs)
						{
							rect.Bounds.Height = widthTextSum+(pPane.ToolWindows.Count*GAP)+widthIconSum;
						}
						else
						{
							rect.Bounds.Height = widthTextSum+widthIconSum;
						}


						int selectedIndex=-1;
						if (pPane.SelectedToolWindow != null)
							selectedIndex=pPane.SelectedToolWindow.IdentityId;
						for(int iTabs2=0; iTabs2 < widthIcon; iTabs2++)
						{
							tw = pPane.ToolWindows[iTabs2];
							pImage=tw.Image;

							int widthTab=10;
							if (bOfficeTabs)
							{
								if (tw.IdentityId == selectedIndex)
								{
									widthTab+=widthTextSum;
								}
							}
							else
							{
								// Per-tab lengths here use a horizontal measurement, taking
								// sizef.Width as the text length.
								sizef = g.MeasureString(tw.Text, m_PaneManager.ToolbarManager.Font);
								widthTab+=Convert.ToInt32(sizef.Width);
							}

							if (pImage != null)
							{
								widthTab+=pImage.Height;
							}

							Rectangle rTab=Rectangle.Empty;
							rTab.X=x;
							rTab.Y=tabTop;							
							rTab.Width=y;
							rTab.Height=widthTab;
							rect.ToolWindowBounds.Add(rTab);

							tabTop+=rTab.Height;
							
							tabTop++;
						}
						// The next group begins GAP-1, which is 10 pixels, below this group's
						// Bounds.
						tabTop = rect.Bounds.Bottom+(GAP-1);
					}
					m_tabInfos.Add(rect);
				}
			}

			g.Dispose();
			// Update repaints at once, so the new slots appear before the method registers the
			// channel.
			Invalidate();
			Update();

			/******* register the channel with the toolbar manager *******/
			if(Width>0 && Height>0)
			{
				// Only unsited channels with a manager are registered. An invalid name is replaced
				// by a unique one built from its prefix, with the top prefix as the fallback. A
				// sited channel that has shrunk to zero size is removed instead.
				if(Site == null && m_PaneManager != null && m_PaneManager.ToolbarManager != null)
				{
					if(!m_PaneManager.ToolbarManager.IsValidComponentName(Name))
					{
						string className=TopChannelName;
						if (Name.StartsWith(TopChannelName))
							className=TopChannelName;
						else if (Name.StartsWith(RightChannelName))
							className=RightChannelName;
						else if (Name.StartsWith(BottomChannelName))
							className=BottomChannelName;
						else if (Name.StartsWith(LeftChannelName))
							className=LeftChannelName;

						Name=m_PaneManager.ToolbarManager.MakeUniqueComponentName(className);
					}
					m_PaneManager.ToolbarManager.AddDesignComponent(this, Name);
				}
			}
			else if(Site != null)
				m_PaneManager.ToolbarManager.RemoveDesignComponent(this);
		}
		#endregion

		#region events

		/// <summary>
		/// The mouse overrides below forward to the pane manager without calling the base handlers,
		/// so their Mouse events are not raised to subscribers; only OnMouseEnter calls its base.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			m_PaneManager.OnChannelMouseMove(e, this);
		}
		
		protected override void OnMouseUp(MouseEventArgs e)
		{
			m_PaneManager.ShowPinnedPanesMenu(e, this);
		}
		
		/// <summary>
		/// A mouse press is handed to the manager's OnChannelMouseUp, while a release opens the
		/// pinned panes menu.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			m_PaneManager.OnChannelMouseUp(e, this);
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter (e);
			Cursor = Cursors.Default;
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			// Leaving the channel is reported to the manager through OnChannelEnter.
			m_PaneManager.OnChannelEnter(e, this);
		}
		#endregion


		/// <summary>
		/// Maps raw design-time messages to the same manager calls as the runtime handlers. It
		/// returns true for the four handled messages, and false otherwise, including hover, which
		/// only resets the cursor.
		/// </summary>
		[DesignOnly(true)] 
		public bool DesignTimeWndProc(ref Message msg)
		{
			// WM_LBUTTONDOWN
			if (msg.Msg == NativeConstants.WmLButtonDown)
			{
				// The low word holds x as a signed 16-bit value. For 0xFFFE, the 0x8000 bit is
				// set, x ^= 0xffff gives 1, and negating gives -1.
				int x = msg.LParam.ToInt32() & 0xffff;
				if ((x&0x8000) > 0)
				{
					x ^= 0xffff;
					x *= -1;
				}
				// An arithmetic right shift of the int keeps the sign of the high word, so y is
				// already signed.
				int y = msg.LParam.ToInt32() >> 16;

				// MouseButtons is the current button state, since the message carries no button
				// argument here.
				PaneManager.OnChannelMouseUp(new MouseEventArgs(MouseButtons, 0, x, y, 0), this);
				return true;
			}

			// WM_MOUSEMOVE
			if (msg.Msg == NativeConstants.WmMouseMove)
			{
				int x = msg.LParam.ToInt32() & 0xffff;
				if ((x&0x8000) > 0)
				{
					x ^= 0xffff;
					x *= -1;
				}
				int y = msg.LParam.ToInt32() >> 16;

				PaneManager.OnChannelMouseMove(new MouseEventArgs(MouseButtons, 0, x, y, 0), this);
				return true;
			}

			// WM_LBUTTONUP
			if (msg.Msg == NativeConstants.WmLButtonUp)
			{
				int x = msg.LParam.ToInt32() & 0xffff;
				if ((x&0x8000) > 0)
				{
					x ^= 0xffff;
					x *= -1;
				}
				int y = msg.LParam.ToInt32() >> 16;

				PaneManager.ShowPinnedPanesMenu(new MouseEventArgs(MouseButtons, 0, x, y, 0), this);
				return true;
			}

			// WM_MOUSELEAVE
			if (msg.Msg == NativeConstants.WmMouseLeave)
			{
				PaneManager.OnChannelEnter(EventArgs.Empty, this);
				return true;
			}

			// WM_MOUSEHOVER
			if (msg.Msg == NativeConstants.WmMouseHover)
			{
				Cursor = Cursors.Default;
			}
			return false;
		}
	}
}
