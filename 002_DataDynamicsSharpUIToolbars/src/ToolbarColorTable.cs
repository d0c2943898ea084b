/*
 * Fills a table of internal Color fields from a UiToolbarManager, choosing a style method from its
 * ToolbarStyle at construction or from a TabStyles value through ApplyTabStyle. Every style method
 * first settles BaseColor and BackColor, then sets the remaining colors from BaseColor, the
 * manager's ForeColor and HighlightColor, ColorUtils shades or fixed RGB values. A style method
 * assigns only its own subset of fields; the rest keep what they held, Color.Empty on a new table
 * or values from an earlier call. The Office 2003 path switches to the Blue, Olive or Silver
 * palettes when VisualTheme reports an enabled theme.
 */
using System.Drawing;


namespace DataDynamics.SharpUI.Toolbars
{
	internal class ToolbarColorTable
	{
		/// <summary>
		/// Read before it is written by every style method: Color.Empty is replaced by
		/// SystemColors.Control, and any other value decides BackColor and TabBorderColor.
		/// </summary>
		internal Color BaseColor;
        internal Color BackColor;
        internal Color ButtonBorderColor; 
        internal Color ButtonBorderPressedColor; 
        internal Color ButtonBorderCheckedColor; 
        internal Color ItemSelectedColor; 
        internal Color TextColor; 
        internal Color DisabledTextColor; 
        internal Color TextDisabledBlend; 
        internal Color ActiveColor; 
        internal Color PressedFillColor; 
        internal Color SelectedFillColor; 
        internal Color HoverFillColor; 
        internal Color CheckedFillColor; 
        internal Color CheckedHoverFillColor; 
        internal Color CheckedBorderColor; 
        internal Color PressedBorderColor; 
        internal Color HotBorderColor; 
        internal Color SelectedBorderColor; 
        internal Color MenuBackColor; 
        internal Color MenuSideColor; 
        internal Color SeparatorColor; 
        internal Color ShadowColor; 
        internal Color TabBorderColor; 
        internal Color DragHandleColor; 
        internal Color AccentColor; 
        internal Color SeparatorLightColor; 
        internal Color HoverBackColor; 
        internal Color TitleBackColor; 
        internal Color TitleEdgeColor; 
        internal Color GripBackColor; 
        internal Color GripColor; 
        internal Color TitleHighlightColor; 
        internal Color TitleHighlightEdge; 
        internal Color TextHighlightColor; 
        internal Color ScrollBarColor; 
        internal Color ScrollBarBorderColor; 
        internal Color ContentHighlightColor; 
        internal Color GlowColor; 
        internal Color HighlightLightColor;
        internal Color GlowBorderColor;
        /// <summary>
        /// Assigned only by ApplyOffice2003, on every path through it, so other styles leave these
        /// five at earlier values.
        /// </summary>
        internal Color ChromeColor; 
        internal Color ControlDarkColor; 
        internal Color BorderSoftColor; 
        internal Color LightEdgeColor;
        internal Color FrameColor; 


		/// <summary>
		/// Fields start as Color.Empty, so the first style applied takes the empty-BaseColor
		/// branch.
		/// </summary>
		internal ToolbarColorTable(UiToolbarManager bar)
		{
			ApplyToolbarStyle(bar);
		}


		/// <summary>
		/// Leaves the title, glow, pressed and hover fill, checked-hover, pressed, checked and
		/// selected border, text highlight, separator light and accent fields untouched.
		/// </summary>
		private void ApplyOffice2000(UiToolbarManager bar)
		{
			// No base yet gives Control for both; a custom base is blended into Window at weight
			// 200; Control keeps Control. Color equality also compares known-color identity, so a
			// FromArgb color with Control's RGB counts as custom.
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = SystemColors.Control;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = SystemColors.Control;
			}
			// Placed after the branch so TabBlend sees the settled BaseColor rather than
			// Color.Empty.
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			HoverBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 53);
			GripBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 100);
			GripColor = BaseColor;
			ScrollBarColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 213);
			ScrollBarBorderColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 170);
			// Blends GripBackColor, so it must stay below the line that sets it.
			ContentHighlightColor = ColorUtils.BlendColors(GripBackColor, bar.HighlightColor, 226);
			HighlightLightColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 85);
			ButtonBorderColor = ColorUtils.DarkBorder;
			ButtonBorderPressedColor = ColorUtils.DarkBorderShade;
			ButtonBorderCheckedColor = ColorUtils.DarkerBorder;
			TextColor = bar.ForeColor;
			DisabledTextColor = SystemColors.GrayText;
			// Depends on TextColor having been assigned on the line above.
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			SelectedFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 76);
			CheckedFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 128);
			HotBorderColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 34);
			ActiveColor = bar.HighlightColor;
			// Darkens SelectedFillColor, so it must follow that assignment.
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuFace;
			MenuSideColor = ColorUtils.MenuSideFace;
			SeparatorColor = ColorUtils.SeparatorShade;
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = ColorUtils.DragShade;
		}


		/// <summary>
		/// Differs from ApplyOffice2000 in defaulting BackColor to LightFace, setting
		/// TitleBackColor, leaving GripColor alone and using MenuLightFace and MenuFaceBlend for
		/// the menu colors.
		/// </summary>
		private void ApplyOfficeXP(UiToolbarManager bar)
		{
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = ColorUtils.LightFace;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = ColorUtils.LightFace;
			}
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			TitleBackColor = BaseColor;
			HoverBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 53);
			GripBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 100);
			ScrollBarColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 213);
			ScrollBarBorderColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 170);
			ContentHighlightColor = ColorUtils.BlendColors(GripBackColor, bar.HighlightColor, 226);
			HighlightLightColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 85);
			ButtonBorderColor = ColorUtils.DarkBorder;
			ButtonBorderPressedColor = ColorUtils.DarkBorderShade;
			ButtonBorderCheckedColor = ColorUtils.DarkerBorder;
			TextColor = bar.ForeColor;
			DisabledTextColor = SystemColors.GrayText;
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			SelectedFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 76);
			CheckedFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 128);
			HotBorderColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 34);
			ActiveColor = bar.HighlightColor;
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuLightFace;
			MenuSideColor = ColorUtils.MenuFaceBlend;
			SeparatorColor = ColorUtils.SeparatorShade;
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = ColorUtils.DragShade;
		}


		/// <summary>
		/// Called only from ApplyOffice2003; BaseColor still decides BackColor and TabBorderColor,
		/// but title, grip, scroll bar, glow, border and fill colors are fixed, and ActiveColor
		/// ignores the manager's HighlightColor.
		/// </summary>
		private void ApplyBlueTheme(UiToolbarManager bar)
		{
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = SystemColors.Control;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = SystemColors.Control;
			}
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			TitleBackColor = Color.FromArgb(236, 233, 216);
			HoverBackColor = Color.FromArgb(195, 218, 249);
			TitleEdgeColor = Color.FromArgb(158, 190, 245);
			TitleHighlightColor = Color.FromArgb(247, 247, 253);
			TitleHighlightEdge = Color.FromArgb(129, 169, 226);
			GripBackColor = Color.FromArgb(203, 221, 246);
			GripColor = Color.FromArgb(121, 161, 220);
			ScrollBarColor = Color.FromArgb(123, 172, 246);
			ScrollBarBorderColor = Color.FromArgb(9, 61, 152);
			ContentHighlightColor = Color.FromArgb(254, 143, 76);
			GlowColor = Color.FromArgb(255, 216, 147);
			HighlightLightColor = Color.FromArgb(255, 252, 217);
			GlowBorderColor = Color.FromArgb(255, 196, 124);
			ButtonBorderColor = Color.FromArgb(106, 140, 203);
			ButtonBorderPressedColor = Color.FromArgb(39, 65, 118);
			ButtonBorderCheckedColor = Color.FromArgb(109, 150, 208);
			// Text still follows the manager's ForeColor, so TextDisabledBlend changes with it
			// despite the fixed palette.
			TextColor = bar.ForeColor;
			DisabledTextColor = Color.FromArgb(141, 141, 141);
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			PressedFillColor = Color.FromArgb(255, 238, 194);
			SelectedFillColor = Color.FromArgb(255, 247, 210);
			HoverFillColor = Color.FromArgb(255, 209, 147);
			CheckedBorderColor = Color.FromArgb(254, 128, 62);
			CheckedFillColor = Color.FromArgb(254, 139, 73);
			CheckedHoverFillColor = Color.FromArgb(255, 208, 140);
			PressedBorderColor = Color.FromArgb(255, 192, 111);
			HotBorderColor = Color.FromArgb(255, 216, 144);
			SelectedBorderColor = Color.FromArgb(255, 175, 88);
			ActiveColor = Color.FromArgb(0, 0, 128);
			// With the fixed fill above, ScaleAlpha gives (192, 185, 158).
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuFace;
			MenuSideColor = ColorUtils.MenuSideFace;
			SeparatorColor = Color.FromArgb(0, 45, 150);
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = Color.FromArgb(42, 102, 201);
			// Besides the three theme palettes, only the non-themed ApplyOffice2003 path sets
			// SeparatorLightColor and AccentColor, and none sets TextHighlightColor.
			TextHighlightColor = Color.FromArgb(59, 97, 156);
			SeparatorLightColor = Color.FromArgb(238, 238, 229);
			AccentColor = Color.FromArgb(61, 149, 255);
		}


		/// <summary>
		/// Same field set and order as ApplyBlueTheme; its glow and state fill and border values
		/// equal the blue palette's.
		/// </summary>
		private void ApplySilverTheme(UiToolbarManager bar)
		{
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = SystemColors.Control;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = SystemColors.Control;
			}
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			TitleBackColor = Color.FromArgb(224, 223, 227);
			HoverBackColor = Color.FromArgb(243, 243, 247);
			TitleEdgeColor = Color.FromArgb(215, 215, 229);
			TitleHighlightColor = Color.FromArgb(247, 247, 253);
			TitleHighlightEdge = Color.FromArgb(160, 158, 186);
			GripBackColor = Color.FromArgb(215, 215, 229);
			GripColor = Color.FromArgb(128, 126, 158);
			ScrollBarColor = Color.FromArgb(183, 182, 203);
			ScrollBarBorderColor = Color.FromArgb(122, 120, 149);
			ContentHighlightColor = Color.FromArgb(254, 143, 76);
			GlowColor = Color.FromArgb(255, 216, 147);
			HighlightLightColor = Color.FromArgb(255, 252, 217);
			GlowBorderColor = Color.FromArgb(255, 196, 124);
			ButtonBorderColor = Color.FromArgb(110, 109, 143);
			ButtonBorderPressedColor = Color.FromArgb(75, 75, 111);
			ButtonBorderCheckedColor = Color.FromArgb(168, 167, 190);
			TextColor = bar.ForeColor;
			DisabledTextColor = Color.FromArgb(141, 141, 141);
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			PressedFillColor = Color.FromArgb(255, 238, 194);
			SelectedFillColor = Color.FromArgb(255, 247, 210);
			HoverFillColor = Color.FromArgb(255, 209, 147);
			CheckedBorderColor = Color.FromArgb(254, 128, 62);
			CheckedFillColor = Color.FromArgb(254, 139, 73);
			CheckedHoverFillColor = Color.FromArgb(255, 208, 140);
			PressedBorderColor = Color.FromArgb(255, 192, 111);
			HotBorderColor = Color.FromArgb(255, 216, 144);
			SelectedBorderColor = Color.FromArgb(255, 175, 88);
			ActiveColor = Color.FromArgb(75, 75, 111);
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuFace;
			MenuSideColor = ColorUtils.MenuSideFace;
			SeparatorColor = Color.FromArgb(124, 124, 148);
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = Color.FromArgb(122, 121, 153);
			TextHighlightColor = Color.FromArgb(59, 97, 156);
			SeparatorLightColor = Color.FromArgb(238, 239, 229);
			AccentColor = Color.FromArgb(200, 200, 200);
		}


		/// <summary>
		/// Same field set as the other theme palettes, sharing their glow and state colors and
		/// Silver's ActiveColor.
		/// </summary>
		private void ApplyOliveTheme(UiToolbarManager bar)
		{
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = SystemColors.Control;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = SystemColors.Control;
			}
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			TitleBackColor = Color.FromArgb(233, 236, 216);
			HoverBackColor = Color.FromArgb(242, 240, 228);
			TitleEdgeColor = Color.FromArgb(217, 217, 167);
			TitleHighlightColor = Color.FromArgb(251, 252, 231);
			TitleHighlightEdge = Color.FromArgb(183, 198, 145);
			GripBackColor = Color.FromArgb(230, 230, 209);
			GripColor = Color.FromArgb(164, 180, 120);
			ScrollBarColor = Color.FromArgb(182, 200, 146);
			ScrollBarBorderColor = Color.FromArgb(101, 123, 107);
			ContentHighlightColor = Color.FromArgb(254, 143, 76);
			GlowColor = Color.FromArgb(255, 216, 147);
			HighlightLightColor = Color.FromArgb(255, 252, 217);
			GlowBorderColor = Color.FromArgb(255, 196, 124);
			ButtonBorderColor = Color.FromArgb(96, 128, 88);
			ButtonBorderPressedColor = Color.FromArgb(81, 94, 51);
			ButtonBorderCheckedColor = Color.FromArgb(159, 174, 122);
			TextColor = bar.ForeColor;
			DisabledTextColor = Color.FromArgb(141, 141, 141);
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			PressedFillColor = Color.FromArgb(255, 238, 194);
			SelectedFillColor = Color.FromArgb(255, 247, 210);
			HoverFillColor = Color.FromArgb(255, 209, 147);
			CheckedBorderColor = Color.FromArgb(254, 128, 62);
			CheckedFillColor = Color.FromArgb(254, 139, 73);
			CheckedHoverFillColor = Color.FromArgb(255, 208, 140);
			PressedBorderColor = Color.FromArgb(255, 192, 111);
			HotBorderColor = Color.FromArgb(255, 216, 144);
			SelectedBorderColor = Color.FromArgb(255, 175, 88);
			ActiveColor = Color.FromArgb(75, 75, 111);
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuFace;
			MenuSideColor = ColorUtils.MenuSideFace;
			SeparatorColor = Color.FromArgb(117, 141, 94);
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = Color.FromArgb(116, 134, 94);
			TextHighlightColor = Color.FromArgb(124, 124, 148);
			SeparatorLightColor = Color.FromArgb(238, 238, 229);
			AccentColor = Color.FromArgb(198, 210, 162);
		}


		private void ApplyOffice2003(UiToolbarManager bar, bool bTheme)
		{
			// Set before any branch, so they also hold after the early theme returns.
			ChromeColor = Color.FromArgb(228, 226, 213);
			BorderSoftColor = Color.FromArgb(127, 157, 185);
			ControlDarkColor = SystemColors.ControlDark;
			LightEdgeColor = Color.FromArgb(254, 253, 253);
			FrameColor = Color.FromArgb(240, 238, 225);
			// With Blue, Olive or Silver enabled, bTheme true (Office 2003 toolbars and tabs)
			// stops after the theme palette; false (Visual Studio 2005 tabs) falls through and
			// overwrites the shared fields, keeping the theme's ActiveColor, glow, selected
			// border, text highlight, separator light and accent colors. Any other theme skips the
			// switch.
			if (VisualTheme.IsThemeEnabled)
			{
				switch (VisualTheme.CurrentTheme)
				{
				case DragSource.Blue:
					ApplyBlueTheme(bar);
					if (bTheme)
					{
						return;
					}
					break;
				case DragSource.Olive:
					ApplyOliveTheme(bar);
					if (bTheme)
					{
						return;
					}
					break;
				case DragSource.Silver:
					ApplySilverTheme(bar);
					if (bTheme)
					{
						return;
					}
					break;
				}
			}
			// On fall-through the theme method has already replaced an empty BaseColor, so only
			// the last two cases can apply.
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = SystemColors.Control;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = SystemColors.Control;
			}
			TitleBackColor = BaseColor;
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			HoverBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 53);
			TitleEdgeColor = BaseColor;
			// These copies need HoverBackColor and TitleEdgeColor assigned above them.
			TitleHighlightColor = HoverBackColor;
			TitleHighlightEdge = TitleEdgeColor;
			GripBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 100);
			GripColor = BaseColor;
			ScrollBarColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 213);
			ScrollBarBorderColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 170);
			ContentHighlightColor = ColorUtils.BlendColors(GripBackColor, bar.HighlightColor, 226);
			HighlightLightColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 85);
			ButtonBorderColor = ColorUtils.DarkBorder;
			ButtonBorderPressedColor = ColorUtils.DarkBorderShade;
			ButtonBorderCheckedColor = ColorUtils.DarkerBorder;
			TextColor = bar.ForeColor;
			DisabledTextColor = SystemColors.GrayText;
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			// Selected and checked fills use the system Highlight color, hover and hot colors the
			// manager's HighlightColor; PressedFillColor, PressedBorderColor and
			// CheckedBorderColor copy values computed just before them.
			SelectedFillColor = ColorUtils.BlendColors(SystemColors.Highlight, SystemColors.Window, 76);
			HoverFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 76);
			PressedFillColor = SelectedFillColor;
			CheckedFillColor = ColorUtils.BlendColors(SystemColors.Highlight, SystemColors.Window, 128);
			CheckedHoverFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 128);
			HotBorderColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 34);
			PressedBorderColor = HotBorderColor;
			CheckedBorderColor = CheckedFillColor;
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuFace;
			MenuSideColor = ColorUtils.MenuSideFace;
			SeparatorColor = ColorUtils.SeparatorShade;
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = ColorUtils.DragShade;
			// With a theme enabled these two keep the theme palette's values, or earlier ones when
			// CurrentTheme matched none of the three.
			if (!VisualTheme.IsThemeEnabled)
			{
				SeparatorLightColor = Color.FromArgb(238, 238, 229);
				AccentColor = Color.FromArgb(61, 149, 255);
			}
		}


		/// <summary>
		/// Same assignments as ApplyOffice2000 except GripColor, which keeps its previous value.
		/// </summary>
		private void ApplyIE(UiToolbarManager bar)
		{
			if (BaseColor == Color.Empty)
			{
				BaseColor = SystemColors.Control;
				BackColor = SystemColors.Control;
			}
			else if (BaseColor != SystemColors.Control)
			{
				BackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 200);
			}
			else
			{
				BackColor = SystemColors.Control;
			}
			TabBorderColor = ColorUtils.TabBlend(BaseColor);
			HoverBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 53);
			GripBackColor = ColorUtils.BlendColors(BaseColor, SystemColors.Window, 100);
			ScrollBarColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 213);
			ScrollBarBorderColor = ColorUtils.BlendColors(BaseColor, SystemColors.ControlDarkDark, 170);
			ContentHighlightColor = ColorUtils.BlendColors(GripBackColor, bar.HighlightColor, 226);
			HighlightLightColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 85);
			ButtonBorderColor = ColorUtils.DarkBorder;
			ButtonBorderPressedColor = ColorUtils.DarkBorderShade;
			ButtonBorderCheckedColor = ColorUtils.DarkerBorder;
			TextColor = bar.ForeColor;
			DisabledTextColor = SystemColors.GrayText;
			TextDisabledBlend = ColorUtils.BlendColors(TextColor, SystemColors.GrayText, 77);
			SelectedFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 76);
			CheckedFillColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 128);
			HotBorderColor = ColorUtils.BlendColors(bar.HighlightColor, SystemColors.Window, 34);
			ActiveColor = bar.HighlightColor;
			ItemSelectedColor = ColorUtils.ScaleAlpha(SelectedFillColor, 192);
			MenuBackColor = ColorUtils.MenuFace;
			MenuSideColor = ColorUtils.MenuSideFace;
			SeparatorColor = ColorUtils.SeparatorShade;
			ShadowColor = ColorUtils.ShadowShade;
			DragHandleColor = ColorUtils.DragShade;
		}


		/// <summary>
		/// Restyles an existing table; WindowsXP and Office2000 share one palette, a value without
		/// a case changes nothing, and unassigned fields keep values from earlier calls such as the
		/// constructor's.
		/// </summary>
		internal void ApplyTabStyle(UiToolbarManager bar, TabStyles style)
		{
			TabStyles styled = style;
			switch (styled)
			{
				case TabStyles.Office2003:
				{
					ApplyOffice2003(bar, true);
					break;
				}
				case TabStyles.VisualStudio2005:
				{
					// false layers the generic Office 2003 colors over an active theme palette.
					ApplyOffice2003(bar, false);
					break;
				}
				case TabStyles.OfficeXP:
				{
					ApplyOfficeXP(bar);
					break;
				}
				case TabStyles.WindowsXP:
				case TabStyles.Office2000:
				{
					ApplyOffice2000(bar);
					break;
				}
			}
		}


		/// <summary>
		/// Reads the manager's ToolbarStyle each call; calling again reuses the BaseColor settled
		/// earlier, and a style without a case leaves every field as it was.
		/// </summary>
		internal void ApplyToolbarStyle(UiToolbarManager bar)
		{
			ToolbarStyles styled = bar.ToolbarStyle;
			switch (styled)
			{
				case ToolbarStyles.IE:
				{
					ApplyIE(bar);
					break;
				}
				case ToolbarStyles.OfficeXP:
				{
					ApplyOfficeXP(bar);
					break;
				}
				case ToolbarStyles.Office2000:
				{
					ApplyOffice2000(bar);
					break;
				}
				case ToolbarStyles.Office2003:
				{
					ApplyOffice2003(bar, true);
					break;
				}
			}
		}
	}
}
