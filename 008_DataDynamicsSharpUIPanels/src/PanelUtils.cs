/*
 * Static helpers for panel rendering. They copy font settings between System.Drawing fonts and a
 * FontData holder and rebuild a Font from it. They also pick the per-state style from a panel
 * style sheet, resolve border colors through a fallback chain, and paint filled rectangles with
 * bevelled edges. Each bevel painter derives light and dark shades of one color with ControlPaint
 * and hands the fill and edge drawing to DrawBevelLines; nested bevels call it twice, shrinking
 * the rectangle by one pixel between the calls. A second class validates a control's license and,
 * at most once per process, shows an evaluation form when the key is rejected, and also resolves a
 * requested flat style against a style manager and theme support.
 */
using Microsoft.Win32;

namespace DataDynamics.SharpUI.Panels
{
	using System;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
    using DataDynamics.Shared;
    using DataDynamics.InternalClasses;
    using System.ComponentModel;
	
	#region TabPainter
    internal sealed class TabPainter
    {
        #region Fonts

        /// <summary>
        /// Resetting means copying every field of Control.DefaultFont into fd, so FontData ends up
        /// describing the platform's default UI font.
        /// </summary>
        internal static void ResetFont(FontData fd)
        {
            CopyFont(fd, Control.DefaultFont);
        }

        internal static void CopyFont(FontData fd, Font f)
        {
            // A null fd or f throws on the first assignment, before any field is written, so the
            // exception is swallowed and fd is left exactly as it was.
            try
            {
                fd.Name = f.Name;
                fd.SizeInPoints = f.SizeInPoints;
                fd.Bold = f.Bold;
                fd.Italic = f.Italic;
                fd.Underline = f.Underline;
                fd.Strikeout = f.Strikeout;
                fd.GdiCharSet = f.GdiCharSet;
            }
            catch (NullReferenceException)
            {
            }
        }

        /// <summary>
        /// Name, size and character set are written only when they differ between the fonts, so
        /// values set in fd independently survive unrelated changes. Each style flag is also
        /// written whenever newFont has it set; for example, bold in both fonts still writes Bold =
        /// true. Neither font may be null here.
        /// </summary>
        internal static void CopyChangedFont(FontData fd, Font newFont, Font oldFont)
        {
            if (newFont.Name != oldFont.Name)
            {
                fd.Name = newFont.Name;
            }
            if (newFont.SizeInPoints != oldFont.SizeInPoints)
            {
                fd.SizeInPoints = newFont.SizeInPoints;
            }
            if (newFont.Bold != oldFont.Bold || newFont.Bold)
            {
                fd.Bold = newFont.Bold;
            }
            if (newFont.Italic != oldFont.Italic || newFont.Italic)
            {
                fd.Italic = newFont.Italic;
            }
            if (newFont.Underline != oldFont.Underline || newFont.Underline)
            {
                fd.Underline = newFont.Underline;
            }
            if (newFont.Strikeout != oldFont.Strikeout || newFont.Strikeout)
            {
                fd.Strikeout = newFont.Strikeout;
            }
            if (newFont.GdiCharSet != oldFont.GdiCharSet)
            {
                fd.GdiCharSet = newFont.GdiCharSet;
            }
        }

        /// <summary>
        /// Style flags are OR-ed together, so Bold plus Underline gives FontStyle.Bold |
        /// FontStyle.Underline. A size of zero or less, or an empty name, returns null instead of a
        /// Font, so callers must handle null.
        /// </summary>
        internal static Font ToFont(FontData fontData)
        {
            FontStyle style = FontStyle.Regular;
            if (fontData.Bold)
            {
                style |= FontStyle.Bold;
            }
            if (fontData.Italic)
            {
                style |= FontStyle.Italic;
            }
            if (fontData.Underline)
            {
                style |= FontStyle.Underline;
            }
            if (fontData.Strikeout)
            {
                style |= FontStyle.Strikeout;
            }
            if (fontData.SizeInPoints > 0 && fontData.Name != string.Empty)
            {
                return new Font(fontData.Name, fontData.SizeInPoints, style, GraphicsUnit.Point, fontData.GdiCharSet);
            }
            return null;
        }

        #endregion Fonts

        #region SelectStyle

        /// <summary>
        /// Any state other than Hot, Disabled or Focused, including Active, falls back to the
        /// resolved normal style.
        /// </summary>
        internal static UiStyle SelectStyle(UiPanelStyle sheet, DrawState drawState)
        {
            switch (drawState)
            {
                case DrawState.Hot:
                    return sheet.ResolvedHot;
                    
                case DrawState.Disabled:
                    return sheet.ResolvedDisabled;

                case DrawState.Focused:
                    return sheet.ResolvedFocused;

                default:
                    return sheet.ResolvedNormal;                    
            }
        }

        #endregion SelectStyle

        #region BorderColor
        /// <summary>
        /// A side-specific border color wins when set; otherwise the general chain in
        /// ResolveBorderColor applies. The three sibling methods follow the same pattern for their
        /// own sides.
        /// </summary>
        internal static Color LeftBorderColor(UiStyle style, Color defaultColor)
        {
            if (style.BorderLeft.Color != Color.Empty)
            {
                return style.BorderLeft.Color;
            }
            return ResolveBorderColor(style, defaultColor);
        }

        internal static Color TopBorderColor(UiStyle style, Color defaultColor)
        {
            if (style.BorderTop.Color != Color.Empty)
            {
                return style.BorderTop.Color;
            }
            return ResolveBorderColor(style, defaultColor);
        }

        internal static Color RightBorderColor(UiStyle style, Color defaultColor)
        {
            if (style.BorderRight.Color != Color.Empty)
            {
                return style.BorderRight.Color;
            }
            return ResolveBorderColor(style, defaultColor);
        }

        internal static Color BottomBorderColor(UiStyle style, Color defaultColor)
        {
            if (style.BorderBottom.Color != Color.Empty)
            {
                return style.BorderBottom.Color;
            }
            return ResolveBorderColor(style, defaultColor);
        }

        /// <summary>
        /// Fallback order is the style's general border color, then its ForeColor, then
        /// defaultColor, with Color.Empty meaning unset at each step.
        /// </summary>
        internal static Color ResolveBorderColor(UiStyle style, Color defaultColor)
        {
            if (style.Border.Color != Color.Empty)
            {
                return style.Border.Color;
            }
            if (style.ForeColor != Color.Empty)
            {
                return style.ForeColor;
            }
            return defaultColor;
        }

        #endregion BorderColor

        #region Drawing

        /// <summary>
        /// Passing DrawState.Active takes DrawBevel's non-focused branch, which gives the raised
        /// look.
        /// </summary>
        internal static void DrawRaised(Graphics g, Rectangle rc, Color backColor)
        {
            DrawBevel(g, rc, backColor, DrawState.Active);
        }

        /// <summary>
        /// Outside the focused case, the outer ring is drawn with the back color top-left and the
        /// darkest shade bottom-right, and the inner ring with the lightest shade top-left and the
        /// light shade bottom-right, which reads as raised. Focused inverts this into the same
        /// sunken pair that DrawSunkenBevel draws.
        /// </summary>
        internal static void DrawBevel(Graphics g, Rectangle rc, Color backColor, DrawState drawState)
        {
            Color controlLightLight = ControlPaint.LightLight(backColor);
            Color controlLight = ControlPaint.Light(ControlPaint.Dark(backColor));
            Color controlDarkDark = ControlPaint.DarkDark(backColor);
            switch (drawState)
            {
                case DrawState.Focused:
                    DrawBevelLines(g, rc, backColor, controlLight, controlLightLight);
                    // Shrinking by one pixel on every side places the second ring just inside the
                    // first. rc is a struct parameter, so the caller's rectangle does not change.
                    rc.Inflate(-1, -1);
                    DrawBevelLines(g, rc, backColor, controlDarkDark, backColor);
                    return;
            }
            DrawBevelLines(g, rc, backColor, backColor, controlDarkDark);
            rc.Inflate(-1, -1);
            DrawBevelLines(g, rc, backColor, controlLightLight, controlLight);
        }

        internal static void DrawFlatBevel(Graphics g, Rectangle rc, Color backColor)
        {
            DrawSimpleBevel(g, rc, backColor, DrawState.Active);
        }

        /// <summary>
        /// Draws a single ring: focused puts the light shade top-left and the lightest
        /// bottom-right; every other state swaps them.
        /// </summary>
        internal static void DrawSimpleBevel(Graphics g, Rectangle rc, Color backColor, DrawState drawState)
        {
            Color controlLightLight = ControlPaint.LightLight(backColor);
            Color controlLight = ControlPaint.Light(ControlPaint.Dark(backColor));
            ControlPaint.DarkDark(backColor);
            switch (drawState)
            {
                case DrawState.Focused:
                    DrawBevelLines(g, rc, backColor, controlLight, controlLightLight);
                    return;
            }
            DrawBevelLines(g, rc, backColor, controlLightLight, controlLight);
            return;
        }

        internal static void DrawLightBevel(Graphics g, Rectangle rc, Color backColor)
        {
            Color controlLightLight = ControlPaint.LightLight(backColor);
            Color controlLight = ControlPaint.Light(ControlPaint.Dark(backColor));
            DrawBevelLines(g, rc, backColor, controlLight, controlLightLight);
        }

        /// <summary>
        /// The fill is skipped when backColor is Color.Empty. Width and height drop by one because
        /// DrawRectangle reaches X+Width and Y+Height; a 10x10 rectangle at the origin is outlined
        /// on pixels 0 to 9.
        /// </summary>
        internal static void FillAndOutline(Graphics g, Rectangle rc, Color backColor, Color borderColor)
        {
            if (backColor != Color.Empty)
            {
                SolidBrush brush = new SolidBrush(backColor);
                g.FillRectangle(brush, rc);
                brush.Dispose();
            }
            rc.Width--;
            rc.Height--;
            Pen pen = new Pen(borderColor);
            g.DrawRectangle(pen, rc);
            pen.Dispose();
        }

        /// <summary>
        /// Fills first, then draws upColor along the left and top edges and bottomColor along the
        /// right and bottom. The shared top-right and bottom-left corners end in bottomColor
        /// because that pass runs second. For a 10x10 rectangle at the origin, the paths are
        /// (0,9)-(0,0)-(9,0) and (9,0)-(9,9)-(0,9).
        /// </summary>
        internal static void DrawBevelLines(Graphics g, Rectangle rc, Color backColor, Color upColor,
                                               Color bottomColor)
        {
            if (backColor != Color.Empty)
            {
                SolidBrush brush = new SolidBrush(backColor);
                g.FillRectangle(brush, rc);
                brush.Dispose();
            }
            rc.Width--;
            rc.Height--;
            Point[] upperArray = { new Point(rc.Left, rc.Bottom), new Point(rc.Left, rc.Top), new Point(rc.Right, rc.Top) };
            Point[] points = { new Point(rc.Right, rc.Top), new Point(rc.Right, rc.Bottom), new Point(rc.Left, rc.Bottom) };
            Pen pen = new Pen(upColor);
            g.DrawLines(pen, upperArray);
            pen = new Pen(bottomColor);
            g.DrawLines(pen, points);
            pen.Dispose();
        }

        /// <summary>
        /// The outer ring uses the light shade top-left and the lightest bottom-right; the inner
        /// ring uses the darkest shade top-left and the back color bottom-right.
        /// </summary>
        internal static void DrawSunkenBevel(Graphics g, Rectangle rc, Color backColor)
        {
            Color controlLightLight = ControlPaint.LightLight(backColor);
            Color controlLight = ControlPaint.Light(ControlPaint.Dark(backColor));
            Color controlDarkDark = ControlPaint.DarkDark(backColor);
            DrawBevelLines(g, rc, backColor, controlLight, controlLightLight);
            rc.Inflate(-1, -1);
            DrawBevelLines(g, rc, backColor, controlDarkDark, backColor);
        }

        /// <summary>
        /// Same two-ring layout as the sunken bevel, but the shades come from borderColor and the
        /// inner ring ends in borderColor itself, while the fill still uses backColor.
        /// </summary>
        internal static void DrawTwoToneBorder(Graphics g, Rectangle rc, Color backColor, Color borderColor)
        {
            Color controlLightLight = ControlPaint.LightLight(borderColor);
            Color controlLight = ControlPaint.Light(ControlPaint.Dark(borderColor));
            Color controlDarkDark = ControlPaint.DarkDark(borderColor);
            DrawBevelLines(g, rc, backColor, controlLight, controlLightLight);
            rc.Inflate(-1, -1);
            DrawBevelLines(g, rc, backColor, controlDarkDark, borderColor);
        }

        #endregion Drawing
    }

    #endregion TabPainter

    internal class LicenseChecker
    {
        /// <summary>
        /// Static, so it is shared by every control in the process; it is set before the form is
        /// shown, which limits the evaluation form to the first rejected key even when showing is
        /// deferred.
        /// </summary>
        internal static bool EvaluationShown = false;

        internal static void ValidateLicense(Type type, Control instance)
        {
            // LicenseManager.Validate throws a LicenseException when no license can be granted; a
            // null result returns without checking the key.
            License license = LicenseManager.Validate(type, instance);
            if (null == license)
            {
                return;
            }

            if (!DataDynamicsLicenseProvider.IsValidKey(license.LicenseKey))
            {
                // The flag is set even at design time, where no form is shown, so a rejected key
                // seen first at design time suppresses a later runtime form in the same process.
                if (EvaluationShown)
                {
                    return;
                }
                EvaluationShown = true;
                if (LicenseManager.UsageMode == LicenseUsageMode.Runtime)
                {
                    ShowEvaluationForm(instance);
                }
            }
        }

        /// <summary>
        /// Retries showing once the deferred control's parent changes; if there is still no form,
        /// ShowEvaluationForm subscribes again.
        /// </summary>
        private static void instance_ParentChanged(object sender, EventArgs e)
        {
            ShowEvaluationForm(sender as Control);
        }

        /// <summary>
        /// When the control already sits on a form, that form is passed along with the product
        /// type. Otherwise showing waits for a ParentChanged event.
        /// </summary>
        private static void ShowEvaluationForm(Control instance)
        {
            if (null != instance.FindForm())
            {
                ApplicationLicense.ShowEvaluationForm(ProductType.DataDynamics_ActiveReports, instance.FindForm());
            }
            else
            {
                instance.ParentChanged += new EventHandler(instance_ParentChanged);
            }
        }

        /// <summary>
        /// Examples: System with a manager set to WindowsXP and no theme support gives Flat; System
        /// with no manager and theme support gives WindowsXP; an explicit WindowsXP without themes
        /// gives Flat. Every other requested style is returned unchanged.
        /// </summary>
        internal static UiFlatStyle ResolveFlatStyle(UiStyleManager sm, UiFlatStyle fs, bool supportsThemes)
        {
            if (fs == UiFlatStyle.System)
            {
                if (null != sm && sm.FlatStyle != UiFlatStyle.System)
                {
                    if (supportsThemes || sm.FlatStyle != UiFlatStyle.WindowsXP)
                        return sm.FlatStyle;
                    else
                    {
                        return UiFlatStyle.Flat;
                    }
                }
                else
                {
                    if (supportsThemes)
                        return UiFlatStyle.WindowsXP;
                    else
                    {
                        return UiFlatStyle.Flat;
                    }
                }
            }
            else if (fs == UiFlatStyle.WindowsXP)
            {
                if (!supportsThemes)
                {
                    return UiFlatStyle.Flat;
                }
            }
            return fs;
        }
    }
}
