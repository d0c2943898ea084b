/*
 * Paints a UiTabView's tab strip, page pane, close button and scroll buttons with the visual-style
 * tab and button parts that XPThemes wraps, serving as one ITabPagePainter for the view. The tab
 * view is the only shared state: every method reads its handle, colors, selected tab, tab position
 * and the layout rectangles it has already computed (PagesArea, TabArea, TextArea, ImageArea,
 * NonClipRegion, ScrollButtonsBounds). DrawTabPage therefore needs the view's layout to have run
 * first, since text, image and focus border go straight into each page's stored rectangles. In
 * VS.NET tab style a tab frame is themed upright into a bitmap and then rotated onto the strip for
 * bottom, left and right positions; other styles use a themed push button.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	internal class ThemedTabViewRenderer : ITabPagePainter
	{
		/// <summary>
		/// Owning view: its handle goes to every theme call, and its colors and layout rectangles
		/// drive all painting here.
		/// </summary>
		private UiTabView m_tabView;

		XPThemes xpThemes = new XPThemes();
		
		internal ThemedTabViewRenderer(UiTabView tabView) 
		{
			m_tabView = tabView;
		}

		/// <summary>
		/// Fills rc with the view's back color, then themes the pane part over the view's PagesArea
		/// rather than over rc, always in the normal tab state.
		/// </summary>
		public void DrawBackground(Graphics g, Rectangle rc, string s, UiPanelStyle styleSheet, DrawState drawState) 
		{
			NativeMethods.TabState state = NativeMethods.TabState.Normal;
			UiStyle resolved = null;
			switch( drawState ) 
			{
				case DrawState.Hot:
					resolved = styleSheet.ResolvedHot;
					break;
				case DrawState.Disabled:
					resolved = styleSheet.ResolvedDisabled;
					break;
				case DrawState.Focused:
					resolved = styleSheet.ResolvedFocused;
					break;
				default:
					resolved = styleSheet.ResolvedNormal;
					break;
			}
			g.FillRectangle ( new SolidBrush(m_tabView.BackColor), rc );
			xpThemes.DrawTab ( m_tabView.Handle, g, m_tabView.PagesArea, NativeMethods.TabPart.Pane, state ); 
		}

		public void DrawTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip, System.Drawing.Bitmap bmpBack) 
		{
			// Special case for selected page:
			bool selected = ( m_tabView.SelectedTab == tabPage ) ;

			// A disabled view or page overrides whatever state was passed in, so below, disabled
			// wins even over the selected look.
			if ( !m_tabView.Enabled || !tabPage.Enabled )
			{
				drawState = DrawState.Disabled;
			}

			if ( m_tabView.TabStyle == TabStyle.VsNetTabStyle ) 
			{
				NativeMethods.TabState state = NativeMethods.TabState.Normal;
				UiStyle resolved = null;

				// The selected tab shows Selected for hot, focused and normal states; only
				// Disabled overrides it. Example: a hot unselected tab gets Hot, a hot selected
				// one gets Selected.
				switch( drawState ) 
				{
					case DrawState.Hot:
						state = selected ? NativeMethods.TabState.Selected : NativeMethods.TabState.Hot;
						resolved = styleSheet.ResolvedHot;
						break;
					case DrawState.Disabled:
						state = NativeMethods.TabState.Disabled;
						resolved = styleSheet.ResolvedDisabled;
						break;
					case DrawState.Focused:
						state = selected ? NativeMethods.TabState.Selected : NativeMethods.TabState.Focused;
						resolved = styleSheet.ResolvedFocused;
						break;
					default:
						if (selected) state = NativeMethods.TabState.Selected;
						resolved = styleSheet.ResolvedNormal;
						break;
				}

				NativeMethods.TabPart part = NativeMethods.TabPart.TabItem;


				// Increase height of tab area so that it is painted beyond the client
				// area.
				rc.Height += 2;

				// Sizes the frame per position. For the selected tab, Inflate(2, 2) then Height -=
				// 2 makes it 4 pixels wider and 2 taller, starting 2 up and 2 left. Example: an
				// unselected bottom tab 60x20 at Y=100 becomes Y=96 and 24 high after the earlier
				// +2 and this +2.
				switch( m_tabView.TabPosition ) 
					{
						case TabPosition.Bottom:
							rc.Y -= 4;
							rc.Height += 2;

							if ( tabPage == m_tabView.SelectedTab ) 
							{
								rc.Inflate( 2, 2 );
								rc.Height -= 2;
							}
							break;

						case TabPosition.Top:
							if ( tabPage == m_tabView.SelectedTab ) 
							{
								rc.Inflate( 2, 2 );
								rc.Height -= 2;
							}
							break;

						case TabPosition.Left:
							rc.Height -= 2;
							if ( tabPage == m_tabView.SelectedTab ) 
							{
								rc.Inflate( 2, 2 );
								rc.Height -= 2;
							}

							break;

						case TabPosition.Right:
							rc.Height -= 2;
							if ( tabPage == m_tabView.SelectedTab ) 
							{
								rc.Inflate( 2, 2 );
								rc.Height -= 2;
							}
							break;
					}

				Bitmap bmp = null;
				Graphics gBmp = null;

				// Saved before any rotation so the Restore below returns g to plain view
				// coordinates for the focus border, text and image.
				System.Drawing.Drawing2D.GraphicsState gs = g.Save();
				switch( m_tabView.TabPosition )
				{
					// Rotating 180 and translating by the bitmap size maps bitmap pixel (x, y) to
					// (rc.Left + w - x, rc.Top + h - y), so the upside-down frame covers rc
					// exactly.
					case TabPosition.Bottom:
						bmp = new Bitmap ( rc.Width, rc.Height );
						gBmp = Graphics.FromImage ( bmp );
						xpThemes.DrawTab ( m_tabView.Handle, gBmp,  new Rectangle ( 0, 0, rc.Width, rc.Height ), part, state ); 

						g.RotateTransform ( 180 );
						g.TranslateTransform ( -bmp.Width, -bmp.Height );
						g.DrawImageUnscaled ( bmp, -rc.Left, -rc.Top );
						break;
					case TabPosition.Top:
						
						bmp = new Bitmap ( rc.Width, rc.Height );
						gBmp = Graphics.FromImage ( bmp );
						xpThemes.DrawTab ( m_tabView.Handle, gBmp,  new Rectangle ( 0, 0, rc.Width, rc.Height ), part, state ); 
						g.DrawImageUnscaled ( bmp, rc.Left, rc.Top );
						break;

					// The bitmap swaps the tab's width and height. With the 270 rotation, pixel
					// (x, y) lands at (rc.Left + y, rc.Top + rc.Height - x), so the frame reads
					// bottom to top and reaches 2 pixels past rc's right edge.
					case TabPosition.Left:
						bmp = new Bitmap ( rc.Height, rc.Width + 2 );
						gBmp = Graphics.FromImage ( bmp );
						xpThemes.DrawTab ( m_tabView.Handle, gBmp,  new Rectangle ( 0, 0, rc.Height, rc.Width + 2 ), part, state ); 
						
						// For rotated left tabs the text goes into the bitmap before rotation, so
						// it turns with the frame; the text step further down skips this case.
						if ( tabPage.Text != null && tabPage.Text.Length > 0 )
						{
							if ( !tabPage.TextArea.Size.IsEmpty && m_tabView.RotateVertical )
							{
								gBmp.DrawString ( tabPage.Text, m_tabView.Font, new SolidBrush ( m_tabView.ForeColor ), new Rectangle ( 2, 2,
									tabPage.TextArea.Height, tabPage.TextArea.Width + 2 ) );
							}
						}


						g.RotateTransform ( 270 );
						g.TranslateTransform ( -bmp.Width, 0 );
						g.DrawImageUnscaled ( bmp, -rc.Top, rc.Left );
						break;

					// With the 90 rotation, pixel (x, y) lands at (rc.Left + rc.Width - y, rc.Top
					// + x); the theme fills only rc.Width - 2 rows, leaving the 2 columns at rc's
					// left edge unpainted.
					case TabPosition.Right:
						bmp = new Bitmap ( rc.Height, rc.Width );
						gBmp = Graphics.FromImage ( bmp );
						xpThemes.DrawTab ( m_tabView.Handle, gBmp,  new Rectangle ( 0, 0, rc.Height, rc.Width - 2 ), part, state ); 

						g.RotateTransform ( 90 );
						g.TranslateTransform ( 0, -bmp.Height );
						g.DrawImageUnscaled ( bmp, rc.Top, -rc.Left );
						break;
				}

				if ( gBmp != null ) 
				{
					gBmp.Dispose();
				}
				
				g.Restore( gs );
				if ( bmp != null ) 
				{
					bmp.Dispose(); 
				}
			}
			else 
			{
				// Non-VS.NET styles draw the tab as a themed button. Focused is always Pushed;
				// Normal and Hot are Pushed only for the selected tab. Example: a hot unselected
				// tab shows Hot, a normal unselected one stays Normal.
				NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;

				UiStyle apperance = TabPainter.SelectStyle ( styleSheet, drawState );

				UiStyleInfo styleInfo = new UiStyleInfo (apperance);
				styleInfo.GetContentRectangle ( Rectangle.Inflate(rc,-2,-2 ) );


				switch ( drawState ) 
				{
					case DrawState.Disabled:
						state = NativeMethods.ButtonState.Inactive;
						break;
					case DrawState.Normal:
						if (selected ) state = NativeMethods.ButtonState.Pushed;
						break;
					case DrawState.Hot:
						if (selected ) state = NativeMethods.ButtonState.Pushed;
						else state = NativeMethods.ButtonState.Hot;
						break;
					case DrawState.Focused:
						state = NativeMethods.ButtonState.Pushed;
						break;
				}
				xpThemes.DrawButton ( m_tabView.Handle, g, rc, state ) ;
			}

			// The dotted border goes only on the selected tab, inset 2 pixels left and right and 3
			// top and bottom from its TabArea.
			if ( m_tabView.HasKeyboardFocus )
			{
				Rectangle rcFocus = tabPage.TabArea;
				rcFocus.Inflate ( -2, -3 ); 

				if ( tabPage == m_tabView.SelectedTab )
				{
		            ControlPaint.DrawBorder ( g, rcFocus, SystemColors.ControlText, ButtonBorderStyle.Dotted );
				}				
			}

			if ( tabPage.Text != null && tabPage.Text.Length > 0 )
			{
				if ( !tabPage.TextArea.Size.IsEmpty )
				{	
					StringFormat format = new StringFormat ( );
					
					Rectangle r = tabPage.TextArea;

					bool draw = true;

					// Top and bottom tabs draw text horizontally. With RotateVertical on, right
					// tabs use vertical text, and left tabs draw none here because their text is
					// already in the rotated bitmap.
					if ( m_tabView.RotateVertical )
					{
						// left text is already drawn into the tab bitmap
						if ( m_tabView.TabPosition == TabPosition.Left )
						{
							draw = false;
						}
						// right is drawn vertically
						else if ( m_tabView.TabPosition == TabPosition.Right )
						{
							format.FormatFlags |= StringFormatFlags.DirectionVertical;
						}
					}
					
					if ( draw )
					{
						// Bottom tabs get their text 3 pixels lower, following the frame that was
						// shifted for that position.
						if ( m_tabView.TabPosition == TabPosition.Bottom )
						{
							r.Y += 3;
						}

						g.DrawString ( tabPage.Text, m_tabView.Font, new SolidBrush ( m_tabView.ForeColor ), r, format );
					}
				}
			}

			// Paint Image
			System.Drawing.Image image = tabPage.Image ;
			if ( image != null )
			{
				// Only ImageArea's location is used; the image is drawn at its own size.
				g.DrawImageUnscaled ( image, tabPage.ImageArea );
			}			

			// Draw this last last:
			if ( tabPage.TabArea.IntersectsWith ( m_tabView.ScrollButtonsBounds ) )
			{
				// Drawn last: copies the same rectangle from bmpBack back over the scroll buttons,
				// so a tab running under them never covers them.
				g.DrawImage ( bmpBack, m_tabView.ScrollButtonsBounds, m_tabView.ScrollButtonsBounds, GraphicsUnit.Pixel ) ;
			}
		}

		/// <summary>
		/// Maps Disabled to Inactive, Hot to Hot and Focused to Pushed, with Normal left unchanged.
		/// The X glyph uses the style's fore color, or the view's ForeColor when the style's is
		/// empty.
		/// </summary>
		public void DrawCloseButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{	
			NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
			UiStyle apperance = TabPainter.SelectStyle ( styleSheet, drawState ) ;
			UiStyleInfo styleInfo = new UiStyleInfo ( apperance );
			styleInfo.GetContentRectangle ( Rectangle.Inflate(rc, -2,-2 ) );

			switch( drawState ) 
			{
				case DrawState.Disabled:
					state = NativeMethods.ButtonState.Inactive;
					break;
				case DrawState.Hot:
					state = NativeMethods.ButtonState.Hot;
					break;	
				case DrawState.Focused:
					state = NativeMethods.ButtonState.Pushed;
					break;
			}

			xpThemes.DrawButton ( m_tabView.Handle, g, rc, state );

			Color foreColor = apperance.ForeColor.IsEmpty ? m_tabView.ForeColor : apperance.ForeColor ;

			ArrowGlyphs.DrawCloseX( g, rc, foreColor, apperance);
		}

		#region NavigationButton

		/// <summary>
		/// Same state mapping and glyph color fallback as the close button, with a left arrow and
		/// bar for moving to the first tab.
		/// </summary>
		public void DrawFirstButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
			UiStyle apperance = TabPainter.SelectStyle ( styleSheet, drawState ) ;
			UiStyleInfo styleInfo = new UiStyleInfo ( apperance );
			styleInfo.GetContentRectangle ( Rectangle.Inflate(rc, -2,-2 ) );

			switch( drawState ) 
			{
				case DrawState.Disabled:
					state = NativeMethods.ButtonState.Inactive;
					break;
				case DrawState.Hot:
					state = NativeMethods.ButtonState.Hot;
					break;
				case DrawState.Focused:
					state = NativeMethods.ButtonState.Pushed;
					break;
			}

			xpThemes.DrawButton ( m_tabView.Handle, g, rc, state );
			
			Color foreColor = apperance.ForeColor.IsEmpty ? m_tabView.ForeColor : apperance.ForeColor ;
			ArrowGlyphs.DrawLeftArrowWithBar( g, rc, foreColor, apperance);
		}

        
		/// <summary>
		/// Same as the first button but with a plain left arrow.
		/// </summary>
		public void DrawPreviousButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
			UiStyle apperance = TabPainter.SelectStyle ( styleSheet, drawState ) ;
			UiStyleInfo styleInfo = new UiStyleInfo ( apperance );
			styleInfo.GetContentRectangle ( Rectangle.Inflate(rc, -2,-2 ) );

			switch( drawState ) 
			{
				case DrawState.Disabled:
					state = NativeMethods.ButtonState.Inactive;
					break;
				case DrawState.Hot:
					state = NativeMethods.ButtonState.Hot;
					break;
				case DrawState.Focused:
					state = NativeMethods.ButtonState.Pushed;
					break;
			}

			xpThemes.DrawButton ( m_tabView.Handle, g, rc, state );
			
			Color foreColor = apperance.ForeColor.IsEmpty ? m_tabView.ForeColor : apperance.ForeColor ;
			ArrowGlyphs.DrawLeftArrow( g, rc, foreColor, apperance);
		}

        
		/// <summary>
		/// Same state mapping, with a right arrow.
		/// </summary>
		public void DrawNextButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
			UiStyle apperance = TabPainter.SelectStyle ( styleSheet, drawState ) ;
			UiStyleInfo styleInfo = new UiStyleInfo ( apperance );
			styleInfo.GetContentRectangle ( Rectangle.Inflate(rc, -2,-2 ) );

			switch( drawState ) 
			{
				case DrawState.Disabled:
					state = NativeMethods.ButtonState.Inactive;
					break;
				case DrawState.Hot:
					state = NativeMethods.ButtonState.Hot;
					break;
				case DrawState.Focused:
					state = NativeMethods.ButtonState.Pushed;
					break;
			}

			xpThemes.DrawButton ( m_tabView.Handle, g, rc, state );

			Color foreColor = apperance.ForeColor.IsEmpty ? m_tabView.ForeColor : apperance.ForeColor ;
			ArrowGlyphs.DrawRightArrow( g, rc, foreColor, apperance);
		}

        
		/// <summary>
		/// Same state mapping, with a right arrow and bar.
		/// </summary>
		public void DrawLastButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
			NativeMethods.ButtonState state = NativeMethods.ButtonState.Normal;
			UiStyle apperance = TabPainter.SelectStyle ( styleSheet, drawState ) ;
			UiStyleInfo styleInfo = new UiStyleInfo ( apperance );
			styleInfo.GetContentRectangle ( Rectangle.Inflate(rc, -2,-2 ) );

			switch( drawState ) 
			{
				case DrawState.Disabled:
					state = NativeMethods.ButtonState.Inactive;
					break;
				case DrawState.Hot:
					state = NativeMethods.ButtonState.Hot;
					break;
				case DrawState.Focused:
					state = NativeMethods.ButtonState.Pushed;
					break;
			}

			xpThemes.DrawButton ( m_tabView.Handle, g, rc, state );

			Color foreColor = apperance.ForeColor.IsEmpty ? m_tabView.ForeColor : apperance.ForeColor ;
			ArrowGlyphs.DrawRightArrowWithBar( g, rc, foreColor, apperance);
		}

        
		public void DrawMoreTabsButton(Graphics g, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState) 
		{
   
		}
		
		#endregion NavigationButton

		/// <summary>
		/// Themes the pane part across rc using the page's own handle. For top tabs it also themes
		/// the body part over the page's NonClipRegion. It then fills rc inset by 4 left and right,
		/// 2 at the top and 4 at the bottom with the page's BackColor. Example: 200x100 at (0, 0)
		/// fills (4, 2, 192, 94).
		/// </summary>
		public void DrawClientTabPage(Graphics g, UiTabPage tabPage, Rectangle rc, UiPanelStyle styleSheet, DrawState drawState, Rectangle rcClip ) 
		{
			NativeMethods.TabState state = NativeMethods.TabState.Normal;

			//background
			xpThemes.DrawTab ( tabPage.Handle, g, rc, NativeMethods.TabPart.Pane, state );
			
			if ( m_tabView.TabPosition == TabPosition.Top) 
			{
				xpThemes.DrawTab (tabPage.Handle,
					g, tabPage.NonClipRegion, NativeMethods.TabPart.Body, state );
			}
		
			rc.X += 4;
			rc.Y += 2;
			rc.Width -= 8;
			rc.Height -= 6;
			g.FillRectangle ( new SolidBrush(tabPage.BackColor), rc);
		}
	}
}
