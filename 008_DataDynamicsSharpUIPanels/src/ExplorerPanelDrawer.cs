/*
 * Paints the task bar and its groups with the visual styles ExplorerBar parts, or with bitmaps
 * taken from the current theme's shell style library when they were loaded. The constructor runs
 * InitializeXP once. It reads the current theme name and, for either of two skin names, loads
 * header and button bitmaps and the body fill color from that library. A bitmap field left null
 * makes DrawGroup draw that part through _xptheme instead. DrawGroup maps the group's and the
 * close button's draw states to explorer bar states and fills and borders the body. It then paints
 * the header, the button, the close button, the text, the image and the focus rectangle along two
 * parallel branches, one for special groups and one for normal groups. Text colors and the header
 * font are fixed at construction.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Security;
using System.Security.Permissions;
using System.Text;
using System.Windows.Forms;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Panels
{
	#region Class ExplorerPanelDrawer

	internal class ExplorerPanelDrawer : ITaskBarPainter 
	{
		#region Members

		/// <summary>
		/// Body fill for every group. It is assigned only in InitializeXP's bitmap branch.
		/// </summary>
		private Color _fillColor;
		private Color _textColor;
		private Color _textHoverColor;
		private Color _specialTextColor;
		private Color _specialTextHoverColor;
		private Font _headerFont;

		private UiTaskBar _taskBar;

		/// <summary>
		/// Theme bitmaps, null until InitializeXP loads them. The special-group buttons are loaded
		/// only for the second of the two checked skin names.
		/// </summary>
		private Bitmap _xpNormalExpandedButton = null;
		private Bitmap _xpSpecialExpandedButton = null;
		private Bitmap _xpNormalCollapsedButton = null;
		private Bitmap _xpSpecialCollapsedButton = null;
		private Bitmap _xpHotExpandedButton = null;
		private Bitmap _xpSpecialHotExpandedButton = null;
		private Bitmap _xpHotCollapsedButton = null;
		private Bitmap _xpSpecialHotCollapsedButton = null;
		private Bitmap _xpSpecialHeader = null;
		private Bitmap _xpNormalHeader = null;

		/// <summary>
		/// Visual styles wrapper used for every part that has no bitmap.
		/// </summary>
		private XPThemes _xptheme = new XPThemes();

		#endregion

		#region Constructors

		internal ExplorerPanelDrawer(UiTaskBar taskBar)
		{
			_taskBar = taskBar;
			InitializeXP();
		}

		#endregion

		#region Methods

		#region ITaskBarPainter Members

		public void DrawBackground(Graphics g, Rectangle rc,
			string s, UiPanelStyle styleSheet, DrawState drawState)
		{
			if (!_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}

            // The background ignores the style sheet and the draw state and always draws the
            // Normal background part.
            NativeMethods.ExplorerBarState eb = NativeMethods.ExplorerBarState.Normal;
            _xptheme.DrawExplorerBar(_taskBar.Handle, g, rc, NativeMethods.ExplorerBarPart.Background, eb);
		}

		public void DrawGroup(Graphics g, UiTaskBarGroup group, Rectangle rc, UiPanelStyle styleSheet, 
			UiPanelStyle buttonStyleSheet, DrawState drawState, Rectangle rcClip)
		{
			if (!_taskBar.Enabled)
			{
				drawState = DrawState.Disabled;
			}
			
            // headerState drives the header and the expand or collapse button. closeButtonState
            // follows the close button's own draw state, so the two can be highlighted separately.
            NativeMethods.ExplorerBarState headerState = NativeMethods.ExplorerBarState.Normal;
            NativeMethods.ExplorerBarState closeButtonState = NativeMethods.ExplorerBarState.Normal;
			// Hovered maps to Hot and Pressed maps to Pressed. Every other state, Disabled
			// included, maps to Normal.
			switch(drawState)
			{
				case DrawState.Hovered:
					headerState = NativeMethods.ExplorerBarState.Hot;
					break;
				case DrawState.Pressed:
					headerState = NativeMethods.ExplorerBarState.Pressed;
					break;
				default:
					headerState = NativeMethods.ExplorerBarState.Normal;
					break;
			}
            switch (group.CloseButtonDrawState)
            {
                case DrawState.Hovered:
                    closeButtonState = NativeMethods.ExplorerBarState.Hot;
                    break;
                case DrawState.Pressed:
                    closeButtonState = NativeMethods.ExplorerBarState.Pressed;
                    break;
                default:
                    closeButtonState = NativeMethods.ExplorerBarState.Normal;
                    break;
            }
			// The body is painted before the header parts so they overlay it.
			g.FillRectangle(new SolidBrush(_fillColor), group.ClientBounds);
			ControlPaint.DrawBorder( g, group.ClientBounds, SystemColors.ControlLightLight, ButtonBorderStyle.Solid); 
			if (group.Special)
			{
				// Header parts are painted only when the header is shown and meets the clip
				// rectangle.
				if (group.ShowHeader && rcClip.IntersectsWith(group.HeaderBounds))
				{
                    //draw special header
					if (_xpSpecialHeader == null)
					{
                        _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.HeaderBounds, NativeMethods.ExplorerBarPart.SpecialGroupHead, headerState);
					}
					else
					{
						// DrawImage with a rectangle stretches the header bitmap to HeaderBounds,
						// while the buttons below are drawn unscaled at their bounds.
						g.DrawImage(_xpSpecialHeader, group.HeaderBounds);
					}

					if (group.AllowExpandCollapse && group.ShowExpandCollapseButton)
					{
						if (group.Expanded)
						{
                            //		Draw Expanded Button
							if (_xpSpecialExpandedButton == null)
							{
                                // An expanded group draws the Collapse part and a collapsed group
                                // the Expand part, so the button shows the action a click would
                                // take.
                                _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.ButtonBounds, NativeMethods.ExplorerBarPart.SpecialGroupCollapse, headerState);
							}
							else if (drawState == DrawState.Hovered || drawState == DrawState.Pressed)
							{
								// One hot bitmap serves both the hovered and the pressed states.
								g.DrawImageUnscaled(_xpSpecialHotExpandedButton, group.ButtonBounds);
							}
							else
							{
								g.DrawImageUnscaled(_xpSpecialExpandedButton, group.ButtonBounds);
							}
						}
						else
						{
                            //  Draw Collapsed Button
							if (_xpSpecialCollapsedButton == null)
							{
                                _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.ButtonBounds, NativeMethods.ExplorerBarPart.SpecialGroupExpand, headerState);
							}
							else if (drawState == DrawState.Hovered || drawState == DrawState.Pressed)
							{
								g.DrawImageUnscaled(_xpSpecialHotCollapsedButton, group.ButtonBounds);
							}
							else
							{
								g.DrawImageUnscaled(_xpSpecialCollapsedButton, group.ButtonBounds);
							}
						}
					}

					if (group.ShowCloseButton)
					{
                        // The close button takes closeButtonState, so it lights up on its own
                        // hover or press.
                        _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.CloseButtonBounds, NativeMethods.ExplorerBarPart.HeaderClose, closeButtonState);
					}

					if (group.Text != null && group.Text.Length > 0)
					{
						Brush ForeBrush;
						// Hovered or pressed headers switch to the hover text color.
						if (drawState == DrawState.Hovered || drawState == DrawState.Pressed)
						{
							ForeBrush = new SolidBrush(_specialTextHoverColor);
						}
						else
						{
							ForeBrush = new SolidBrush(_specialTextColor);
						}

						g.DrawString(group.Text, _headerFont, ForeBrush, group.TextBounds);
					}

					if (group.Image != null)
					{
						g.DrawImageUnscaled(group.Image, group.ImageBounds);
					}

					
					if (group == _taskBar.FocusedGroup && _taskBar.Focused)
					{
						Rectangle focusRect = group.HeaderBounds;
						focusRect.Inflate(-2, -1);
						focusRect.Y += 1;
						ControlPaint.DrawBorder(g, focusRect, SystemColors.ControlText, ButtonBorderStyle.Dotted);
					}
				}
			}
			else
			{
				// Normal groups follow the same steps as special ones, with the normal parts,
				// bitmaps and text colors.
				if (group.ShowHeader && rcClip.IntersectsWith(group.HeaderBounds))
				{
					if (_xpNormalHeader == null)
					{
                        _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.HeaderBounds, NativeMethods.ExplorerBarPart.NormalGroupHead, headerState);
					}
					else
					{
						g.DrawImage(_xpNormalHeader, group.HeaderBounds);
					}

					if (group.AllowExpandCollapse && group.ShowExpandCollapseButton)
					{
						if (group.Expanded)
						{
							if (_xpNormalExpandedButton == null)
							{
                                // As for special groups, an expanded group draws the Collapse
                                // part.
                                _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.ButtonBounds, NativeMethods.ExplorerBarPart.NormalGroupCollapse, headerState);
							}
							else if (drawState == DrawState.Hovered || drawState == DrawState.Pressed)
							{
								g.DrawImageUnscaled(_xpHotExpandedButton, group.ButtonBounds);
							}
							else
							{
								g.DrawImageUnscaled(_xpNormalExpandedButton, group.ButtonBounds);
							}
						}
						else
						{
							if (_xpNormalCollapsedButton == null)
							{
                                _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.ButtonBounds, NativeMethods.ExplorerBarPart.NormalGroupExpand, headerState);
							}
							else if (drawState == DrawState.Hovered || drawState == DrawState.Pressed)
							{
								g.DrawImageUnscaled(_xpHotCollapsedButton, group.ButtonBounds);
							}
							else
							{
								g.DrawImageUnscaled(_xpNormalCollapsedButton, group.ButtonBounds);
							}
						}
					}
					if (group.ShowCloseButton)
					{
                        _xptheme.DrawExplorerBar(_taskBar.Handle, g, group.CloseButtonBounds, NativeMethods.ExplorerBarPart.HeaderClose, closeButtonState);
					}
					if (group.Text != null && group.Text.Length > 0)
					{
						Brush ForeBrush;
						if (drawState == DrawState.Hovered || drawState == DrawState.Pressed)
						{
							ForeBrush = new SolidBrush(_textHoverColor);
						}
						else
						{
							ForeBrush = new SolidBrush(_textColor);
						}
						g.DrawString(group.Text, _headerFont, ForeBrush, group.TextBounds);
					}
					if (group.Image != null)
					{
						g.DrawImageUnscaled(group.Image, group.ImageBounds);
					}

					if (group == _taskBar.FocusedGroup && _taskBar.Focused)
					{
						Rectangle focusRect = group.HeaderBounds;
						focusRect.Inflate(-2, -1);
						focusRect.Y += 1;
						ControlPaint.DrawBorder(g, focusRect, SystemColors.ControlText, ButtonBorderStyle.Dotted);
					}
				}
			}
		}

		#endregion

		/// <summary>
		/// Reads the theme file path and skin name into 1000-character buffers. GetCurrentThemeName
		/// returns 0 on success. Only for one of the two skin names does it load bitmaps from the
		/// skin's shell style library. In every case it then sets the text colors and the bold
		/// header font.
		/// </summary>
		private void InitializeXP()
		{
			int hr = 0;
			StringBuilder path = new StringBuilder(" ", 1000);
			StringBuilder colorName = new StringBuilder(" ", 1000);
			StringBuilder skinName = new StringBuilder(" ", 1000);
			string homestead = "homestead";
			string metallic = "metallic";

			try
			{
				SecurityPermission sp = new SecurityPermission(SecurityPermissionFlag.UnmanagedCode);
				// Demand fails with a SecurityException when the callers lack unmanaged code
				// rights. That leaves hr at 0 with the buffers unchanged, so the skin name test
				// below will not match.
				sp.Demand();
				sp.Assert();

				CodeAccessPermission.RevertAssert();
	
				ThemeNativeMethods.OpenThemeData(_taskBar.Handle, "ExplorerBar");
				hr = ThemeNativeMethods.GetCurrentThemeName(path, 1000, skinName, 1000, colorName, 1000);
			}
			catch (SecurityException)
			{
				hr = 0;
			}
			if (hr == 0)
			{
				// The skin name is compared lower-cased, so either of the two names matches in any
				// casing.
				if (skinName.ToString().ToLower() == homestead ||
					skinName.ToString().ToLower() == metallic)
				{
					string themePath = path.ToString();
					// The theme file name is cut off at its last backslash and the skin's library
					// path is built beside it: a theme at D\T.msstyles with skin S gives
					// D\Shell\S\shellstyle.dll.
					themePath = themePath.Substring(0, themePath.LastIndexOf(@"\"));
					themePath = themePath + @"\Shell\" + skinName.ToString() + @"\shellstyle.dll";
					if (themePath.Length > 0 && File.Exists(themePath))
					{
						IntPtr dll = ThemeNativeMethods.LoadLibrary(themePath);

						IntPtr res = ThemeNativeMethods.LoadImage(dll, 110, 0, 0, 0, 0);
						// Each bitmap is loaded by resource id from the library handle and turned
						// into a managed Bitmap.
						_xpSpecialHeader = Image.FromHbitmap(res);
						// The top-left pixel becomes the transparent key. The bottom-right pixel
						// is read as this header's background color and passed along with the
						// matching buttons.
						_xpSpecialHeader.MakeTransparent(_xpSpecialHeader.GetPixel(0, 0));
						Color specialHeaderBack = _xpSpecialHeader.GetPixel(_xpSpecialHeader.Width - 1, _xpSpecialHeader.Height - 1);
						res = ThemeNativeMethods.LoadImage(dll, 112, 0, 0, 0, 0);
						_xpNormalHeader = Image.FromHbitmap(res);
						_xpNormalHeader.MakeTransparent(_xpNormalHeader.GetPixel(0, 0));
						Color normalHeaderBack = _xpNormalHeader.GetPixel(_xpNormalHeader.Width - 1, _xpNormalHeader.Height - 1);
						
						res = ThemeNativeMethods.LoadImage(dll, 100, 0, 0, 0, 8192 | 32);
						_xpNormalExpandedButton = Image.FromHbitmap(res);
						PremultiplyAlpha(ref _xpNormalExpandedButton, normalHeaderBack);						 
						
						res = ThemeNativeMethods.LoadImage(dll, 101, 0, 0, 0, 0);						
						_xpHotExpandedButton = Image.FromHbitmap(res);
						PremultiplyAlpha(ref _xpHotExpandedButton, normalHeaderBack);
						
						res = ThemeNativeMethods.LoadImage(dll, 102, 0, 0, 0, 0);						
						_xpNormalCollapsedButton = Image.FromHbitmap(res);
						PremultiplyAlpha(ref _xpNormalCollapsedButton, normalHeaderBack);
						
						res = ThemeNativeMethods.LoadImage(dll, 103, 0, 0, 0, 0);						
						_xpHotCollapsedButton = Image.FromHbitmap(res);
						PremultiplyAlpha(ref _xpHotCollapsedButton, normalHeaderBack);
						
						// Special-group buttons are loaded only for this skin. For the other skin
						// they stay null and are drawn through the theme.
						if (skinName.ToString().ToLower() == metallic)
						{
							res = ThemeNativeMethods.LoadImage(dll, 104, 0, 0, 0, 0);						
							_xpSpecialExpandedButton = Image.FromHbitmap(res);
							PremultiplyAlpha(ref _xpSpecialExpandedButton, specialHeaderBack);
							
							res = ThemeNativeMethods.LoadImage(dll, 105, 0, 0, 0, 0);						
							_xpSpecialHotExpandedButton = Image.FromHbitmap(res);
							PremultiplyAlpha(ref _xpSpecialHotExpandedButton, specialHeaderBack);
							
							res = ThemeNativeMethods.LoadImage(dll, 106, 0, 0, 0, 0);						
							_xpSpecialCollapsedButton = Image.FromHbitmap(res);
							PremultiplyAlpha(ref _xpSpecialCollapsedButton, specialHeaderBack);
							
							res = ThemeNativeMethods.LoadImage(dll, 107, 0, 0, 0, 0);						
							_xpSpecialHotCollapsedButton = Image.FromHbitmap(res);
							PremultiplyAlpha(ref _xpSpecialHotCollapsedButton, specialHeaderBack);
						}

						//Change body color
						res = ThemeNativeMethods.LoadImage(dll, 14, 0, 0, 0, 0);
						Bitmap tempbmp = Image.FromHbitmap(res);
						
						// The body fill color is the top-left pixel of this bitmap. The temporary
						// bitmap is disposed and the library freed once every image has been read.
						_fillColor = tempbmp.GetPixel(0, 0);
						tempbmp.Dispose();					
						ThemeNativeMethods.FreeLibrary(dll);
					} 
				}
			}

			// Fixed text colors: special text is white, and its hover color is white blended with
			// the highlight color at weight 128. Normal text uses ControlText for both states.
			_specialTextHoverColor = ColorHelper.BlendColors(Color.White, SystemColors.Highlight, 128);
			_specialTextColor = Color.White;
			_textColor = SystemColors.ControlText;
			_textHoverColor = SystemColors.ControlText;
			_headerFont = new Font(Control.DefaultFont, FontStyle.Bold);
		}
		
		/// <summary>
		/// Scales each pixel's blue, green and red bytes by alpha/255 in place, then calls
		/// MakeTransparent. For example, a channel of 200 with alpha 128 becomes 200*128/255 = 100
		/// with integer division. If the permission demand throws, the bitmap stays as loaded.
		/// </summary>
		private unsafe void PremultiplyAlpha(ref Bitmap bitmap, Color colorBack)
		{
			try
			{
				SecurityPermission sp = new SecurityPermission(SecurityPermissionFlag.UnmanagedCode);
				sp.Demand();
				sp.Assert();

				CodeAccessPermission.RevertAssert();

				BitmapData bmd = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), 
					ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
				// offset is the padding at the end of each row, the stride minus width*4 bytes. It
				// is skipped after every row: a stride of 68 at width 16 skips 4 bytes.
				int scanStep = bmd.Stride;
				IntPtr scan0 = bmd.Scan0;
				byte* pointer = (byte*)scan0;
				int offset = scanStep - (bitmap.Width * 4);

				int width = bitmap.Width;
				int alphaValue = 0;
			
				for (int i = 0; i < bitmap.Height; i++)
				{
					for (int j = 0; j < width; j++)
					{
						// In 32bpp ARGB memory a pixel's bytes run blue, green, red, alpha, so
						// byte 3 holds alpha. The fourth increment below skips that alpha byte
						// unchanged.
						alphaValue = pointer[3];
						pointer[0] =  (byte)(pointer[0] * alphaValue / 255);
						pointer++;
						pointer[0] =  (byte)(pointer[0] * alphaValue / 255);
						pointer++;
						pointer[0] =  (byte)(pointer[0] * alphaValue / 255);
						pointer++;
						pointer++;
					}
					pointer += offset;
				}
				bitmap.UnlockBits(bmd);
				bitmap.MakeTransparent();
			}
			catch(System.Security.SecurityException)
			{

			}
		}
		#endregion
	}

	#endregion
} //namespace DataDynamics.SharpUI.Panels
