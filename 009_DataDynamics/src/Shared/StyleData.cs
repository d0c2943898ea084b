/*
 * StyleData holds one style's colours, fills, images, font, margins, borders, corners and
 * text-format settings as public fields. Next to them are four BitVector32 flag sets that split
 * each 64-bit StyleProperties value into a low and a high 32-bit half. Each setter stores its
 * value, marks the property as assigned and as marked for output in the right half, and then
 * notifies the owning UiStyle. ClearProperty and ResetProperty undo this work. ToXml writes only
 * properties that are both marked and assigned, using short tags, and FromXml replays those tags
 * through the same setters, so an owner must be attached first.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using System.Text;
using System.Xml;
using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	/// <summary>
	/// Stores the values in fields and tracks them in AssignedLow/AssignedHigh and
	/// inheritedLow/inheritedHigh. A property's low 32 bits index the Low sets, and its high 32
	/// bits, shifted down, index the High sets. Which half a property uses is fixed by whether its
	/// setter calls SetAssignedLow or SetAssignedHigh. The same half must then be used in the Clear
	/// calls and in the IsInherited checks that ToXml makes.
	/// </summary>
	internal class StyleData : DisposableObject, System.ICloneable, IXMLable
	{
		///<summary>
		///  <para>
		///     Gets or sets the fore color.
		///  </para>
		///</summary>
		public System.Drawing.Color ForeColor;
		///<summary>
		///  <para>
		///     Gets or sets the background color.
		///  </para>
		///</summary>
		public System.Drawing.Color BackColor;
		///<summary>
		///  <para>
		///    Gets or sets the alpha level of the <see cref='P:DataDynamics.Shared.StyleElementBase.BackColor'/>.
		///  </para>
		///</summary>
		public byte BackAlphaLevel;
		///<summary>
		///  <para>
		///    Gets or sets a value indicating how the background is filled.
		///  </para>
		/// </summary>
		public FillStyle BackFillStyle;
		///<summary>
		///  <para>
		///    Gets or sets an predefinited hatch style used for filling the background of an element.
		///  </para>
		///</summary>
		public HatchStyle BackHatchStyle;
		///<summary>
		///  <para>
		///    Gets or sets the user defined <see cref='System.Drawing.Brush'/> used for filling the background of an element.
		///  </para>
		///</summary>
		public System.Drawing.Brush BackCustomBrush;
		///<summary>
		///  <para>
		///    Gets or sets a object to define a gradient fill.
		///  </para>
		///</summary>
		public GradientSettings BackGradient;
		///<summary>
		///  <para>
		///    Gets or sets image which is displayed in background layout. Specify null to reset it to None.
		///  </para>
		///</summary>
		public System.Drawing.Image BackImage;
		///<summary>
		///  <para>
		///    Determines the alignment of an image within the background layout.
		///  </para>
		///</summary>
		public ImageAlignment BackImageAlignment;
		///<summary>
		///  <para>
		///    Gets or sets image which is displayed on the foreground of an element.
		///  </para>
		///</summary>
		public System.Drawing.Image ForeImage;
		///<summary>
		///  <para>
		///    Determines the alignment of an image within the foreground.
		///  </para>
		///</summary>
		public ImageAlignment ForeImageAlignment;
		///<summary>
		///  <para>
		///     Gets or sets the font name.
		///  </para>
		///</summary>
		public string FontName;
		///<summary>
		///  <para>
		///     Gets or sets a value indicating whether the text is bold.
		///  </para>
		///</summary>
		public bool FontBold;
		/// <summary>
		/// ResetProperty sets this back to 1. It is serialised as "FntCS" and flagged in the low
		/// half.
		/// </summary>
		public byte FontGdiCharSet;// font charset
		///<summary>
		///  <para>
		///     Gets or sets a value indicating whether the text is italic.
		///  </para>
		///</summary>
		public bool FontItalic;
		///<summary>
		///  <para>
		///     Gets or sets a value indicating whether the text is striken out.
		///  </para>
		///</summary>
		public bool FontStrikeout;
		///<summary>
		///  <para>
		///     Gets or sets a value indicating whether the text is underlined.
		///  </para>
		///</summary>
		public bool FontUnderline;
		///<summary>
		///  <para>
		///     Gets or sets the font size (in points).
		///  </para>
		///</summary>
		public float FontSize;
		///<summary>
		///  <para>
		///     Gets or sets the left margin.
		///  </para>
		///</summary>
		public short MarginLeftWidth;
		///<summary>
		///  <para>
		///     Gets or sets the top margin.
		///  </para>
		///</summary>
		public short MarginTopWidth;
		///<summary>
		///  <para>
		///     Gets or sets the right margin.
		///  </para>
		///</summary>
		public short MarginRightWidth;
		///<summary>
		///  <para>
		///     Gets or sets the bottom margin.
		///  </para>
		///</summary>
		public short MarginBottomWidth;
		///<summary>
		///  <para>
		///     Gets or sets the left border width.
		///  </para>
		///</summary>
		public short BorderLeftWidth;
		///<summary>
		///  <para>
		///     Gets or sets the top border width.
		///  </para>
		///</summary>
		public short BorderTopWidth;
		///<summary>
		///  <para>
		///     Gets or sets the right border width.
		///  </para>
		///</summary>
		public short BorderRightWidth;
		///<summary>
		///  <para>
		///     Gets or sets the bottom border width.
		///  </para>
		///</summary>
		public short BorderBottomWidth;
		///<summary>
		///  <para>
		///     Gets or sets the left border color.
		///  </para>
		///</summary>
		public System.Drawing.Color BorderLeftColor;
		///<summary>
		///  <para>
		///     Gets or sets the top border color.
		///  </para>
		///</summary>
		public System.Drawing.Color BorderTopColor;
		///<summary>
		///  <para>
		///     Gets or sets the right border color.
		///  </para>
		///</summary>
		public System.Drawing.Color BorderRightColor;
		///<summary>
		///  <para>
		///     Gets or sets the bottom border color.
		///  </para>
		///</summary>
		public System.Drawing.Color BorderBottomColor;
		///<summary>
		///  <para>
		///     Gets or sets the left border style.
		///  </para>
		///</summary>
		public DataDynamics.Shared.BorderStyle BorderLeftStyle;
		///<summary>
		///  <para>
		///     Gets or sets the top border style.
		///  </para>
		///</summary>
		public DataDynamics.Shared.BorderStyle BorderTopStyle;
		///<summary>
		///  <para>
		///     Gets or sets the right border style.
		///  </para>
		///</summary>
		public DataDynamics.Shared.BorderStyle BorderRightStyle;
		///<summary>
		///  <para>
		///     Gets or sets the bottom border style.
		///  </para>
		///</summary>
		public DataDynamics.Shared.BorderStyle BorderBottomStyle;
		///<summary>
		///  <para>
		///    Gets or sets the rounded corner flags.
		///  </para>
		///</summary>
		public RoundedCornerFlags RoundedCorners;
		///<summary>
		///  <para>
		///    Gets or sets the x-radius of rounded corners.
		///  </para>
		///</summary>
		public short RadiusX;
		///<summary>
		///  <para>
		///    Gets or sets the y-radius of rounded corners.
		///  </para>
		///</summary>
		public short RadiusY;
		///<summary>
		///  <para>
		///     Gets or sets the formatter type of the textbox.
		///  </para>
		///</summary>
		public DataDynamics.Shared.FormatType FormatType;
		///<summary>
		///  <para>
		///    Gets or sets the custom format string for the textbox.
		///  </para>
		///</summary>
		public string FormatCustom;
		///<summary>
		///  <para>
		///    Gets or sets the custom format alignment string for the textbox.
		///  </para>
		///</summary>
		public short FormatAlignmentCustom;
		///<summary>
		///  <para>
		///    Gets or sets the trimming of a string that does not fit into the layout. The default for this property is NONE.
		///  </para>
		///</summary>
		public System.Drawing.StringTrimming FormatTextTrimming;
		///<summary>
		///  <para>
		///    Gets or sets the alignment for the text layout.
		///  </para>
		///</summary>
		public DataDynamics.Shared.Alignment FormatTextAlignment;
		///<summary>
		///  <para>
		///     Gets or sets the format string for the null value.
		///  </para>
		///</summary>
		public string FormatDbNull;
		///<summary>
		///  <para>
		///     Gets or sets the text to display for True state.
		///  </para>
		///</summary>
		public string FormatTrueText;
		///<summary>
		///  <para>
		///     Gets or sets the text to display for False state.
		///  </para>
		///</summary>
		public string FormatFalseText;
		/// <summary>
		/// CreateSection(3) reserves two bits, so each of the four sections holds a value from 0 to
		/// 3. Chaining them stacks the sections as bits 0–1, 2–3, 4–5 and 6–7 of FormatFlags.
		/// </summary>
		public static BitVector32.Section ColorBlendingSection = BitVector32.CreateSection(3);
		/// <summary>
		/// Placed directly above ColorBlendingSection. For example, storing 2 here adds 2 &lt;&lt;
		/// 2 = 8 to FormatFlags.Data and leaves the blending bits untouched.
		/// </summary>
		public static BitVector32.Section TrimStartSection = BitVector32.CreateSection(3, ColorBlendingSection);
		public static BitVector32.Section TrimEndSection = BitVector32.CreateSection(3, TrimStartSection);
		public static BitVector32.Section WordWrapSection = BitVector32.CreateSection(3, TrimEndSection);
		/// <summary>
		/// Packs back colour blending, trim start, trim end and word wrap into the four sections
		/// above instead of separate fields. Clone copies it as one value.
		/// </summary>
		public BitVector32 FormatFlags;
		/// <summary>
		/// One bit per property in the low half of StyleProperties. SetAssignedLow sets it;
		/// ClearAssignedLow, ClearProperty and ClearAllAssigned clear it.
		/// </summary>
		internal BitVector32 AssignedLow;
		/// <summary>
		/// High-half counterpart of AssignedLow: bit n here stands for StyleProperties bit n + 32.
		/// </summary>
		internal BitVector32 AssignedHigh;
		/// <summary>
		/// Receives NotifyChanged from every Set call and from ClearProperty when something was
		/// assigned. The constructor and Clone leave it null, so it must be set before any setter
		/// or FromXml runs.
		/// </summary>
		private UiStyle styleOwner;
		/// <summary>
		/// Marks the low-half properties that ToXml writes. IsInheritedLow counts a mark only when
		/// an AssignedLow bit in the same mask is also set.
		/// </summary>
		private BitVector32 inheritedLow;
		/// <summary>
		/// High-half counterpart of inheritedLow, read through IsInheritedHigh.
		/// </summary>
		private BitVector32 inheritedHigh;
		///<summary>
		///  <para>
		///     Specifys the property information for the style properties.
		///  </para>
		///</summary>
		public static NamedBitMask[] PropertyDefinitions = new NamedBitMask[] {
                                             new NamedBitMask("ForeColor", (long) StyleProperties.ForeColor),
                                             new NamedBitMask("BackColor", (long) StyleProperties.BackColor),
                                             new NamedBitMask("BackAlphaLevel", (long) StyleProperties.BackAlphaLevel),
                                             new NamedBitMask("BackFillStyle", (long) StyleProperties.BackFillStyle),
                                             new NamedBitMask("BackHatchStyle", (long) StyleProperties.BackHatchStyle),
                                             new NamedBitMask("BackCustomBrush", (long) StyleProperties.BackCustomBrush),
                                             new NamedBitMask("BackImage", (long) StyleProperties.BackImage),
                                             new NamedBitMask("BackImageAlignment", (long) StyleProperties.BackImageAlignment),
                                             new NamedBitMask("BackGradientStyle", (long)StyleProperties.BackGradientStyle),
                                             new NamedBitMask("BackGradientStartColor", (long)StyleProperties.BackGradientStartColor),
                                             new NamedBitMask("BackGradientMiddleColor", (long)StyleProperties.BackGradientMiddleColor),
                                             new NamedBitMask("BackGradientEndColor", (long)StyleProperties.BackGradientEndColor),
                                             new NamedBitMask("MarginLeftWidth", (long)StyleProperties.MarginLeftWidth),
                                             new NamedBitMask("MarginTopWidth", (long)StyleProperties.MarginTopWidth),
                                             new NamedBitMask("MarginRightWidth", (long)StyleProperties.MarginRightWidth),
                                             new NamedBitMask("MarginBottomWidth", (long)StyleProperties.MarginBottomWidth),
                                             new NamedBitMask("BorderLeftWidth", (long)StyleProperties.BorderLeftWidth),
                                             new NamedBitMask("BorderTopWidth", (long)StyleProperties.BorderTopWidth),
                                             new NamedBitMask("BorderRightWidth", (long)StyleProperties.BorderRightWidth),
                                             new NamedBitMask("BorderBottomWidth", (long)StyleProperties.BorderBottomWidth),
                                             new NamedBitMask("BorderLeftColor", (long)StyleProperties.BorderLeftColor),
                                             new NamedBitMask("BorderTopColor", (long)StyleProperties.BorderTopColor),
                                             new NamedBitMask("BorderRightColor", (long)StyleProperties.BorderRightColor),
                                             new NamedBitMask("BorderBottomColor", (long)StyleProperties.BorderBottomColor),
                                             new NamedBitMask("RoundedCorners", (long)StyleProperties.RoundedCorners),
                                             new NamedBitMask("RadiusX", (long)StyleProperties.RadiusX),
                                             new NamedBitMask("RadiusY", (long)StyleProperties.RadiusY),
                                             new NamedBitMask("FontName", (long)StyleProperties.FontName),
                                             new NamedBitMask("FontSize", (long)StyleProperties.FontSize),
                                             new NamedBitMask("FontBold", (long)StyleProperties.FontBold),
                                             new NamedBitMask("FontItalic", (long)StyleProperties.FontItalic),
                                             new NamedBitMask("FontUnderline", (long)StyleProperties.FontUnderline),
                                             new NamedBitMask("FontStrikeout", (long)StyleProperties.FontStrikeout),
                                             new NamedBitMask("FormatTextAlignment", (long)StyleProperties.FormatTextAlignment),
                                             new NamedBitMask("FormatTextTrimming", (long)StyleProperties.FormatTextTrimming),
                                             new NamedBitMask("FormatCustom", (long)StyleProperties.FormatCustom),
                                             new NamedBitMask("FormatAlignmentCustom", (long)StyleProperties.FormatAlignmentCustom),
                                             new NamedBitMask("BorderLeftStyle", (long)StyleProperties.BorderLeftStyle),
                                             new NamedBitMask("BorderTopStyle", (long)StyleProperties.BorderTopStyle),
                                             new NamedBitMask("BorderRightStyle", (long)StyleProperties.BorderRightStyle),
                                             new NamedBitMask("BorderBottomStyle", (long)StyleProperties.BorderBottomStyle),
                                             new NamedBitMask("ForeImage", (long)StyleProperties.ForeImage),
                                             new NamedBitMask("ForeImageAlignment", (long)StyleProperties.ForeImageAlignment),
                                             new NamedBitMask("FormatDbNull", (long)StyleProperties.FormatDbNull),
                                             new NamedBitMask("FormatTrimStart", (long)StyleProperties.FormatTrimStart),
                                             new NamedBitMask("FormatTrimEnd", (long)StyleProperties.FormatTrimEnd),
                                             new NamedBitMask("FormatTrueText", (long)StyleProperties.FormatTrueText),
                                             new NamedBitMask("FormatFalseText", (long)StyleProperties.FormatFalseText) 
                                         };

		/// <summary>
		/// Owner that is told about each change. SetAssignedLow, SetAssignedHigh and ClearProperty
		/// call it without a null check.
		/// </summary>
		internal UiStyle StyleOwner
		{
			get { return styleOwner; }
			set { styleOwner = value; }
		}

		public StyleData()
		{
			// The owner is attached later through StyleOwner. Nothing in this constructor calls a
			// setter, so no NotifyChanged is attempted on the null owner.
			StyleOwner = null;

			// Each instance needs its own GradientSettings, because the gradient setters and
			// ResetProperty write into BackGradient's members without checking for null.
			BackGradient = new GradientSettings();

			// Only the alpha level is reset, to 255, because the byte field would otherwise start
			// at 0. Other fields keep their CLR defaults, so FontSize starts at 0 rather than the
			// 8 that ResetProperty gives. No flag bit is set.
			ResetProperty(StyleProperties.BackAlphaLevel);
		}

		#region Disposing
		/// <summary>
		/// Releases resources only on the managed path, where disposing is true.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// The brush is always a clone made by SetBackCustomBrush or Clone, so this
				// instance owns it and disposes it.
				if (BackCustomBrush != null)
				{
					BackCustomBrush.Dispose();
					BackCustomBrush = null;
				}
				base.Dispose (true);
				StyleOwner = null;
				// The images are dropped but not disposed, because SetBackImage and SetForeImage
				// store the caller's own object.
				BackImage = null;
				ForeImage = null;
			}
			base.Dispose (disposing);
		}

		// don't define finalizers here
		#endregion

		#region Property access

		public void SetForeColor(System.Drawing.Color color)
		{
			// Each setter works in two steps: store the value, then set both flag bits and notify
			// the owner. Because the notify comes second, the owner already sees the new value
			// when it is told.
			ForeColor = color;
			SetAssignedLow(StyleProperties.ForeColor);
		}

		///<summary>
		///  <para>
		///     Sets the fill style.
		///  </para>
		///</summary>
		public void SetBackFillStyle(FillStyle style)
		{
			BackFillStyle = style;
			SetAssignedLow(StyleProperties.BackFillStyle);
		}

		public void SetBackAlphaLevel(byte level)
		{
			BackAlphaLevel = level;
			SetAssignedLow(StyleProperties.BackAlphaLevel);
		}

		public void SetBackColor(System.Drawing.Color color)
		{
			BackColor = color;
			SetAssignedLow(StyleProperties.BackColor);			
		}

		///<summary>
		///  <para>
		///     Sets the ColorBlending for the background filling of the textbox.
		///  </para>
		///</summary>
		public void SetBackColorBlending(ColorBlending blending)
		{
			// Writes into the lowest two-bit section of FormatFlags rather than into a field.
			// BitVector32 keeps only the two bits that fit in the section.
			this.FormatFlags [ColorBlendingSection] = (int) blending;
			// The value lives in FormatFlags, but its flag sits in the low half. The trim and wrap
			// sections are flagged in the high half instead.
			SetAssignedLow(StyleProperties.BackColorBlending);
		}

		public void SetBackCustomBrush(System.Drawing.Brush brush)
		{
			// Stores a clone, so the caller keeps the brush it passed and this instance disposes
			// only its own copy. Passing null clears the brush but still marks the property
			// assigned.
			this.BackCustomBrush = (brush != null) ? (brush.Clone() as Brush) : null;
			SetAssignedLow(StyleProperties.BackCustomBrush);
		}

		public void SetBackHatchStyle(HatchStyle style)
		{
			this.BackHatchStyle = style;
			SetAssignedLow(StyleProperties.BackHatchStyle);
		}

		public void SetBackGradientStyle(GradientStyle style)
		{
			// Writes into the BackGradient object the constructor creates. All gradient properties
			// are flagged in the high half.
			this.BackGradient.Gradient = style;
			SetAssignedHigh(StyleProperties.BackGradientStyle);
		}

		public void SetBackGradientStartColor(System.Drawing.Color color)
		{
			// FirstColor, SecondColor and ThirdColor hold the start, middle and end colours. They
			// are written under the BGSC, BGMC and BGEC tags.
			this.BackGradient.FirstColor = color;
			SetAssignedHigh(StyleProperties.BackGradientStartColor);
		}

		public void SetBackGradientMiddleColor(System.Drawing.Color color)
		{
			this.BackGradient.SecondColor = color;
			SetAssignedHigh(StyleProperties.BackGradientMiddleColor);
		}

		public void SetBackGradientEndColor(System.Drawing.Color color)
		{
			this.BackGradient.ThirdColor = color;
			SetAssignedHigh(StyleProperties.BackGradientEndColor);
		}

		public void SetBackImage(System.Drawing.Image img)
		{
			// The image is stored by reference, not copied, and Clone shares the same reference.
			this.BackImage = img;
			SetAssignedLow(StyleProperties.BackImage);
		}

		public void SetBackImageAlignment(ImageAlignment alignment)
		{
			this.BackImageAlignment = alignment;
			SetAssignedLow(StyleProperties.BackImageAlignment);
		}

		public void SetForeImage(System.Drawing.Image img)
		{
			this.ForeImage = img;
			// The fore image and its alignment are flagged in the high half, while the back image
			// pair uses the low half.
			SetAssignedHigh(StyleProperties.ForeImage);
		}

		public void SetForeImageAlignment(ImageAlignment alignment)
		{
			this.ForeImageAlignment = alignment;
			SetAssignedHigh(StyleProperties.ForeImageAlignment);
		}

		public void SetBorderLeftWidth(short width)
		{
			this.BorderLeftWidth = width;
			SetAssignedLow(StyleProperties.BorderLeftWidth);
		}

		public void SetBorderTopWidth(short width)
		{
			this.BorderTopWidth = width;
			SetAssignedLow(StyleProperties.BorderTopWidth);
		}

		public void SetBorderRightWidth(short width)
		{
			this.BorderRightWidth = width;
			SetAssignedLow(StyleProperties.BorderRightWidth);
		}

		public void SetBorderBottomWidth(short width)
		{
			this.BorderBottomWidth = width;
			SetAssignedLow(StyleProperties.BorderBottomWidth);
		}

		public void SetBorderLeftColor(System.Drawing.Color color)
		{
			this.BorderLeftColor = color;
			SetAssignedLow(StyleProperties.BorderLeftColor);
		}

		public void SetBorderTopColor(System.Drawing.Color color)
		{
			this.BorderTopColor = color;
			SetAssignedLow(StyleProperties.BorderTopColor);
		}

		public void SetBorderRightColor(System.Drawing.Color color)
		{
			this.BorderRightColor = color;
			SetAssignedLow(StyleProperties.BorderRightColor);
		}

		public void SetBorderBottomColor(System.Drawing.Color color)
		{
			this.BorderBottomColor = color;
			SetAssignedLow(StyleProperties.BorderBottomColor);
		}

		public void SetBorderLeftStyle(DataDynamics.Shared.BorderStyle style)
		{
			BorderLeftStyle = style;
			// The four border styles are flagged in the high half, whereas border widths and
			// colours use the low half.
			SetAssignedHigh(StyleProperties.BorderLeftStyle);
		}

		public void SetBorderTopStyle(DataDynamics.Shared.BorderStyle style)
		{
			BorderTopStyle = style;
			SetAssignedHigh(StyleProperties.BorderTopStyle);
		}

		public void SetBorderRightStyle(DataDynamics.Shared.BorderStyle style)
		{
			BorderRightStyle = style;
			SetAssignedHigh(StyleProperties.BorderRightStyle);
		}

		public void SetBorderBottomStyle(DataDynamics.Shared.BorderStyle style)
		{
			BorderBottomStyle = style;
			SetAssignedHigh(StyleProperties.BorderBottomStyle);
		}

		public void SetRadiusX(short radiusX)
		{
			RadiusX = radiusX;
			// RadiusX, RadiusY and RoundedCorners are all high-half properties.
			SetAssignedHigh(StyleProperties.RadiusX);
		}

		public void SetRadiusY(short radiusY)
		{
			RadiusY = radiusY;
			SetAssignedHigh(StyleProperties.RadiusY);
		}

		public void SetRoundedCorners(RoundedCornerFlags roundedCorners)
		{
			this.RoundedCorners = roundedCorners;
			SetAssignedHigh(StyleProperties.RoundedCorners);			
		}

		public void SetMarginLeftWidth(short width)
		{
			this.MarginLeftWidth = width;
			SetAssignedLow(StyleProperties.MarginLeftWidth);
		}

		public void SetMarginTopWidth(short width)
		{
			this.MarginTopWidth = width;
			SetAssignedLow(StyleProperties.MarginTopWidth);
		}

		public void SetMarginRightWidth(short width)
		{
			this.MarginRightWidth = width;
			SetAssignedLow(StyleProperties.MarginRightWidth);
		}

		public void SetMarginBottomWidth(short width)
		{
			this.MarginBottomWidth = width;
			SetAssignedLow(StyleProperties.MarginBottomWidth);
		}

		public void SetFontName(string value)
		{
			this.FontName = value;
			SetAssignedLow(StyleProperties.FontName);
		}

		public void SetFontSize(float value)
		{
			// A negative size is rejected before anything is stored or flagged, so the old value
			// and flags stay as they were. Zero is accepted.
			if (value < 0)
				throw new ArgumentOutOfRangeException();
			this.FontSize = value;
			SetAssignedLow(StyleProperties.FontSize);
		}

		public void SetFontBold(bool value)
		{
			this.FontBold = value;
			SetAssignedLow(StyleProperties.FontBold);
		}

		public void SetFontItalic(bool value)
		{
			this.FontItalic = value;
			SetAssignedLow(StyleProperties.FontItalic);
		}

		public void SetFontUnderline(bool value)
		{
			this.FontUnderline = value;
			SetAssignedLow(StyleProperties.FontUnderline);
		}

		public void SetFontStrikeout(bool value)
		{
			this.FontStrikeout = value;
			SetAssignedLow(StyleProperties.FontStrikeout);
		}

		public void SetFontGdiCharSet(byte value)
		{
			this.FontGdiCharSet = value;
			SetAssignedLow(StyleProperties.FontGdiCharSet);
		}

		///<summary>
		///  <para>
		///     Gets or sets the formatter type of the textbox.
		///  </para>
		///</summary>
		public void SetFormatType(FormatType type)
		{
			this.FormatType = type;
			// FormatType and FormatCustom are low-half properties. The custom alignment and the
			// DbNull, true and false texts are high-half.
			SetAssignedLow(StyleProperties.FormatType);
		}

		public void SetFormatCustom(string format)
		{
			this.FormatCustom = format;
			SetAssignedLow(StyleProperties.FormatCustom);
		}

		///<summary>
		///  <para>
		///     Sets the custom format alignment string for the textbox.
		///  </para>
		///</summary>
		public void SetFormatAlignmentCustom(short formatAlignment)
		{
			FormatAlignmentCustom = formatAlignment;
			SetAssignedHigh(StyleProperties.FormatAlignmentCustom);
		}

		///<summary>
		///  <para>
		///     Gets or sets the alignment for the layout.
		///  </para>
		///</summary>
		public void SetFormatTextAlignment(Alignment alignment)
		{
			this.FormatTextAlignment = alignment;
			SetAssignedLow(StyleProperties.FormatTextAlignment);
		}

		///<summary>
		///  <para>
		///     Sets the trimming of a string that does not fit into the layout. The default for this property is NONE.
		///  </para>
		///</summary>
		public void SetFormatTextTrimming(StringTrimming trimming)
		{
			this.FormatTextTrimming = trimming;
			SetAssignedLow(StyleProperties.FormatTextTrimming);
		}

		public void SetFormatDbNull(System.String text)
		{
			this.FormatDbNull = text;
			// Null is accepted here. ToXml then skips the FmtDN element even though the property
			// is flagged.
			SetAssignedHigh(StyleProperties.FormatDbNull);
		}

		public void SetFormatTrueText(System.String text)
		{
			this.FormatTrueText = text;
			SetAssignedHigh(StyleProperties.FormatTrueText);
		}

		public void SetFormatFalseText(System.String text)
		{
			this.FormatFalseText = text;
			SetAssignedHigh(StyleProperties.FormatFalseText);
		}

		public void SetFormatTrimStart(TextTrimming trim)
		{
			// Trim start occupies bits 2–3 of FormatFlags. For example, a value of 1 sets Data bit
			// value 4 (1 << 2).
			this.FormatFlags [TrimStartSection] = (int) trim;
			SetAssignedHigh(StyleProperties.FormatTrimStart);
		}

		public void SetFormatTrimEnd(TextTrimming trim)
		{
			this.FormatFlags [TrimEndSection] = (int) trim;
			SetAssignedHigh(StyleProperties.FormatTrimEnd);
		}

		public void SetFormatWordWrap(WordWrapping wrap)
		{
			this.FormatFlags [WordWrapSection] = (int) wrap;
			// Word wrap occupies bits 6–7, so only values 0 to 3 fit.
			SetAssignedHigh(StyleProperties.FormatWordWrap);
		}

		/// <summary>
		/// Restores one field to its default without touching any flag; ClearProperty calls it
		/// after clearing the flags. The switch matches exact single-property values only, so a
		/// combined mask or an unlisted value changes nothing.
		/// </summary>
		public void ResetProperty(StyleProperties property)
		{
			switch (property)
			{
				case StyleProperties.ForeColor:
					ForeColor = Color.Empty;
					break;
				case StyleProperties.BackColor:
					BackColor = Color.Empty;
					break;
				case StyleProperties.BackFillStyle:
					BackFillStyle = FillStyle.None;
					break;
				case StyleProperties.MarginLeftWidth:
					MarginLeftWidth = 0;
					break;
				case StyleProperties.MarginTopWidth:
					MarginTopWidth = 0;
					break;
				case StyleProperties.MarginRightWidth:
					MarginRightWidth = 0;
					break;
				case StyleProperties.MarginBottomWidth:
					MarginBottomWidth = 0;
					break;
				case StyleProperties.BackAlphaLevel:
					// 255 is a fully opaque alpha byte. The constructor relies on this case.
					BackAlphaLevel = 255;
					break;
				case StyleProperties.BorderLeftWidth:
					BorderLeftWidth = 0;
					break;
				case StyleProperties.BorderTopWidth:
					BorderTopWidth = 0;
					break;
				case StyleProperties.BorderRightWidth:
					BorderRightWidth = 0;
					break;
				case StyleProperties.BorderBottomWidth:
					BorderBottomWidth = 0;
					break;
				case StyleProperties.BorderLeftColor:
					BorderLeftColor = Color.Empty;
					break;
				case StyleProperties.BorderTopColor:
					BorderTopColor = Color.Empty;
					break;
				case StyleProperties.BorderRightColor:
					BorderRightColor = Color.Empty;
					break;
				case StyleProperties.BorderBottomColor:
					BorderBottomColor = Color.Empty;
					break;
				case StyleProperties.RoundedCorners:
					this.RoundedCorners = RoundedCornerFlags.None;
					break;
				case StyleProperties.RadiusX:
					RadiusX = 0;
					break;
				case StyleProperties.RadiusY:
					RadiusY = 0;
					break;
				case StyleProperties.BackColorBlending:
					FormatFlags [ColorBlendingSection] = 0;
					break;
				case StyleProperties.FontName:
					FontName = null;
					break;
				case StyleProperties.FontSize:
					// The default here is 8, but a new instance starts at 0 until this case runs.
					FontSize = 8;
					break;
				case StyleProperties.FontBold:
					FontBold = false;
					break;
				case StyleProperties.FontItalic:
					FontItalic = false;
					break;
				case StyleProperties.FontUnderline:
					FontUnderline = false;
					break;
				case StyleProperties.FontStrikeout:
					FontStrikeout = false;
					break;
				case StyleProperties.FontGdiCharSet:
					FontGdiCharSet = 1;
					break;
				case StyleProperties.FormatTextAlignment:
					FormatTextAlignment = Alignment.Default;
					break;
				case StyleProperties.FormatTextTrimming:
					FormatTextTrimming = StringTrimming.None;
					break;
				case StyleProperties.FormatCustom:
					FormatCustom = null;
					break;
				case StyleProperties.FormatAlignmentCustom:
					FormatAlignmentCustom = 0;
					break;
				case StyleProperties.BackCustomBrush:
					// The reference is dropped here without a Dispose call.
					BackCustomBrush = null;
					break;
				case StyleProperties.BackImage:
					BackImage = null;
					break;
				case StyleProperties.BackImageAlignment:
					BackImageAlignment = ImageAlignment.Default;
					break;
				case StyleProperties.BackHatchStyle:
					// Horizontal is HatchStyle's zero value.
					BackHatchStyle = HatchStyle.Horizontal;
					break;
				case StyleProperties.FormatType:
					FormatType = FormatType.Default;
					break;
				case StyleProperties.BorderLeftStyle:
					BorderLeftStyle = DataDynamics.Shared.BorderStyle.None;
					break;
				case StyleProperties.BorderTopStyle:
					BorderTopStyle = DataDynamics.Shared.BorderStyle.None;
					break;
				case StyleProperties.BorderRightStyle:
					BorderRightStyle = DataDynamics.Shared.BorderStyle.None;
					break;
				case StyleProperties.BorderBottomStyle:
					BorderBottomStyle = DataDynamics.Shared.BorderStyle.None;
					break;
				case StyleProperties.BackGradientStyle:
					// Only members of BackGradient are reset. The object itself stays, so the
					// gradient setters can still write into it.
					BackGradient.Gradient = GradientStyle.None;
					break;
				case StyleProperties.BackGradientStartColor:
					BackGradient.FirstColor = Color.Empty;
					break;
				case StyleProperties.BackGradientMiddleColor:
					BackGradient.SecondColor = Color.Empty;
					break;
				case StyleProperties.BackGradientEndColor:
					BackGradient.ThirdColor = Color.Empty;
					break;
				case StyleProperties.ForeImage:
					ForeImage = null;
					break;
				case StyleProperties.ForeImageAlignment:
					ForeImageAlignment = ImageAlignment.Default;
					break;
				case StyleProperties.FormatDbNull:
					FormatDbNull = null;
					break;
				case StyleProperties.FormatTrimStart:
					// Zeroing a section clears only its two bits. The other three sections keep
					// their values.
					FormatFlags [TrimStartSection] = 0;
					break;
				case StyleProperties.FormatTrimEnd:
					FormatFlags [TrimEndSection] = 0;
					break;
				case StyleProperties.FormatTrueText:
					FormatTrueText = null;
					break;
				case StyleProperties.FormatFalseText:
					FormatFalseText = null;
					break;
				case StyleProperties.FormatWordWrap:
					FormatFlags [WordWrapSection] = 0;
					break;
			}
		}

		/// <summary>
		/// The int cast keeps the low 32 bits of the 64-bit value, which is where low-half
		/// properties live. This clears both the assigned and the output bit but, unlike
		/// SetAssignedLow, sends no notification.
		/// </summary>
		public void ClearAssignedLow(StyleProperties property)
		{
			this.AssignedLow[(int)property] = false;
			inheritedLow[(int)property] = false;
		}

		public void ClearAssignedHigh(StyleProperties property)
		{
			// Shifting right by 32 moves a high-half bit into BitVector32 range. For example, a
			// property value of 0x400000000 gives mask 4.
			this.AssignedHigh[(int)( (ulong) property >> 32 )] = false;
			inheritedHigh[(int)( (ulong) property >> 32 )] = false;
		}

		public void SetAssignedLow(StyleProperties property)
		{
			this.AssignedLow[(int)property] = true;
			inheritedLow[(int)property] = true;
			// This dereferences the owner, so StyleOwner must be set before any setter runs,
			// including the setters FromXml calls.
			StyleOwner.NotifyChanged(property);
		}

		public void SetAssignedHigh(StyleProperties property)
		{
			// Same shift as ClearAssignedHigh. Both flag sets get the same mask, so the property
			// becomes assigned and marked for output in one step.
			int highMask = (int)( (ulong)property >> 32 );
			this.AssignedHigh[highMask] = true;
			inheritedHigh[highMask] = true;
			StyleOwner.NotifyChanged(property);
		}

		/// <summary>
		/// Values up to 0x80000000 (bit 31) are looked up in the low half, and anything larger in
		/// the high half. A combined value above 0x80000000 therefore tests only its high bits.
		/// </summary>
		public bool IsAssigned(StyleProperties property)
		{
			ulong value = (ulong) property;
			if (value <= 0x80000000UL)
				return IsAssignedLow(property);
			else
				return IsAssignedHigh(property);
		}

		public bool IsAssignedLow(StyleProperties property)
		{
			int assigned = this.AssignedLow.Data;
			int mask = (int)property;
			// Returns true if any bit of the mask is assigned, so a multi-bit mask reports true
			// when just one of its properties is set. For bit 31 the cast gives int.MinValue,
			// which still tests that single bit.
			return ( ( (assigned & mask) == 0 ) ? false : true );
		}

		public bool IsAssignedHigh(StyleProperties property)
		{
			int assigned = this.AssignedHigh.Data;
			// Masking before the shift discards the low half, so only high-half bits are tested.
			int mask = (int)( ( (ulong)property & 0xffffffff00000000 ) >> 32);
			return ( ( (assigned & mask) == 0 ) ? false : true );
		}

		/// <summary>
		/// For All, every flag and every FormatFlags section is cleared and each single-bit
		/// property is reset. Otherwise the value is split into halves, the flags of each nonzero
		/// half are cleared, and ResetProperty runs. The owner is notified only if something was
		/// assigned before, and it receives the value that was passed in.
		/// </summary>
		public void ClearProperty(StyleProperties property)
		{
			bool changed = false;
			if (property == StyleProperties.All)
			{
				// Computed before clearing, because ClearAllAssigned wipes the data it reads.
				changed = (this.AssignedLow.Data != 0 || this.AssignedHigh.Data != 0);
				ClearAllAssigned();
				ClearAllInherited();
				// This walks bit = 1, 2, 4, ..., 2^63. After 64 shifts, bit overflows to 0 and the
				// loop ends. Every single-bit property gets its own ResetProperty call.
				for (ulong bit = 1; bit != 0; bit <<= 1)
					ResetProperty( (StyleProperties) bit);
			}
			else
			{
				ulong value = 0;
				value = (ulong)property;
				// A value of zero is ignored: no flag changes, no reset and no notification.
				if (value != 0)
				{
					int lowMask = 0;
					int highMask = 0;
					lowMask = (int)( value & 0x00000000ffffffff );
					highMask = (int)( ( value & 0xffffffff00000000 ) >> 32 );
					if (lowMask != 0)
					{
						// BitVector32's bool indexer is true only when all bits of the mask are
						// set. For example, mask 0x3 with only bit 0 assigned gives false here.
						changed = this.AssignedLow[lowMask];
						this.AssignedLow[lowMask] = false;
						inheritedLow[lowMask] = false;
					}
					if (highMask != 0)
					{
						// changed keeps a true from the low half; the high half can only add to
						// it.
						changed = ( changed || this.AssignedHigh [highMask] );
						this.AssignedHigh[highMask] = false;
						inheritedHigh[highMask] = false;
					}
					// Called with the original value, so only a single-property value actually
					// resets a field.
					ResetProperty(property);
				}
			}
			if (changed)
				StyleOwner.NotifyChanged(property);
		}

		/// <summary>
		/// Clears only the output mark. The assigned bit stays, so the property still counts as
		/// assigned but ToXml leaves it out.
		/// </summary>
		public void ClearInheritedLow(StyleProperties property)
		{
			inheritedLow[(int)property] = false;
		}

		public void ClearInheritedHigh(StyleProperties property)
		{
			inheritedHigh[ (int)( (ulong) property >> 32 ) ] = false;
		}

		/// <summary>
		/// Sets only the output mark. IsInheritedLow still returns false until the property is also
		/// assigned.
		/// </summary>
		public void SetInheritedLow(StyleProperties property)
		{
			inheritedLow[(int)property] = true;		
		}

		public void SetInheritedHigh(StyleProperties property)
		{
			inheritedHigh[(int)( (ulong) property >> 32 )] = true;
		}

		public bool IsInherited(StyleProperties prop)
		{
			// Same split as IsAssigned: values up to bit 31 use the low half, larger values the
			// high half.
			ulong value = (ulong) prop;
			if (value <= 0x80000000UL)
				return IsInheritedLow(prop);
			else
				return IsInheritedHigh(prop);
		}

		public bool HasInherited()
		{
			// With the All mask this is true when any property is both marked and assigned. ToXml
			// makes the same test to decide whether to write anything.
			return ( IsInheritedLow(StyleProperties.All) || IsInheritedHigh(StyleProperties.All) );
		}

		public bool IsInheritedLow(StyleProperties property)
		{
			int inherited = this.inheritedLow.Data;
			int mask = (int)property;
			// Both tests are any-bit and are made separately. For example, inheritedLow 0x1 with
			// AssignedLow 0x0 gives false for bit 0.
			return ( ( (inherited & mask) != 0 ) && IsAssignedLow(property) );
		}

		public bool IsInheritedHigh(StyleProperties property)
		{
			int inherited = this.inheritedHigh.Data;
			int mask = (int)( ( (ulong)property & 0xffffffff00000000 ) >> 32);
			return ( ( (inherited & mask) != 0 ) && IsAssignedHigh(property) );
		}

		/// <summary>
		/// Clears all 64 assigned and output bits and zeroes the four FormatFlags sections. The
		/// field values are left alone, which is why ClearProperty(All) follows with ResetProperty
		/// calls.
		/// </summary>
		public void ClearAllAssigned()
		{
			for (int bit = 0; bit < 32; bit++)
			{
				// 1 << bit with bit from 0 to 31 covers all 32. At bit = 31 the mask is int.MinValue,
				// which BitVector32 accepts as the top bit.
				this.AssignedLow [1 << bit] = false;
				this.AssignedHigh [1 << bit] = false;
				inheritedLow [1 << bit] = false;
				inheritedHigh [1 << bit] = false;
			}
			// FormatFlags holds values rather than flags, so it is zeroed here to make a full
			// clear complete.
			this.FormatFlags [ColorBlendingSection] = 0;
			this.FormatFlags [TrimStartSection] = 0;
			this.FormatFlags [TrimEndSection] = 0;
			this.FormatFlags [WordWrapSection] = 0;
		}

		/// <summary>
		/// Drops every output mark but keeps the assignments, so ToXml then returns an empty
		/// string.
		/// </summary>
		public void ClearAllInherited()
		{
			for (int bit = 0; bit < 32; bit++)
			{
				inheritedLow [1 << bit] = false;
				inheritedHigh [1 << bit] = false;
			}
		}

		/// <summary>
		/// Combines both inherited sets into one 64-bit value. Example: low 0x5 with high 0x1 gives
		/// 0x0000_0001_0000_0005. The low set is read unsigned, so a set top bit does not
		/// sign-extend into the high half.
		/// </summary>
		public StyleProperties GetInheritedProperties()
		{
			ulong combined = (uint) inheritedLow.Data;
			ulong high = (ulong) inheritedHigh.Data;
			combined |= (high << 32) & 0xffffffff00000000;
			return (StyleProperties) combined;
		}

		/// <summary>
		/// Marks all 64 positions. IsInherited still reports only properties that are also
		/// assigned, so ToXml then writes exactly the assigned ones.
		/// </summary>
		public void SetAllInherited()
		{
			for (int bit = 0; bit < 32; bit++)
			{
				inheritedLow [1 << bit] = true;
				inheritedHigh [1 << bit] = true;
			}
		}

		/// <summary>
		/// The new instance has no owner, so StyleOwner must be set on it before any setter is
		/// called. The brush and gradient are cloned, so disposing or changing one copy leaves the
		/// other intact. Images and strings are shared references.
		/// </summary>
		public object Clone()
		{
			// Starting from a fresh instance means BackAlphaLevel is first reset to 255 and then
			// overwritten below.
			StyleData clone = new StyleData();
			clone.ForeColor = ForeColor;
			clone.BackColor = BackColor;
			clone.BackAlphaLevel = BackAlphaLevel;
			clone.BackHatchStyle = BackHatchStyle;
			clone.BackFillStyle = BackFillStyle;
			clone.BackCustomBrush = (BackCustomBrush != null) ? BackCustomBrush.Clone() as Brush : null;
			clone.BackGradient = (BackGradient != null) ? BackGradient.Clone() as GradientSettings : null;
			clone.BackImage = BackImage;
			clone.BackImageAlignment = BackImageAlignment;
			clone.ForeImage = ForeImage;
			clone.ForeImageAlignment = ForeImageAlignment;
			clone.FontName = FontName;
			clone.FontBold = FontBold;
			clone.FontGdiCharSet = FontGdiCharSet;
			clone.FontItalic = FontItalic;
			clone.FontStrikeout = FontStrikeout;
			clone.FontUnderline = FontUnderline;
			clone.FontSize = FontSize;
			clone.MarginLeftWidth = MarginLeftWidth;
			clone.MarginTopWidth = MarginTopWidth;
			clone.MarginRightWidth = MarginRightWidth;
			clone.MarginBottomWidth = MarginBottomWidth;
			clone.BorderLeftWidth = BorderLeftWidth;
			clone.BorderTopWidth = BorderTopWidth;
			clone.BorderRightWidth = BorderRightWidth;
			clone.BorderBottomWidth = BorderBottomWidth;
			clone.BorderLeftColor = BorderLeftColor;
			clone.BorderTopColor = BorderTopColor;
			clone.BorderRightColor = BorderRightColor;
			clone.BorderBottomColor = BorderBottomColor;
			clone.BorderLeftStyle = BorderLeftStyle;
			clone.BorderTopStyle = BorderTopStyle;
			clone.BorderRightStyle = BorderRightStyle;
			clone.BorderBottomStyle = BorderBottomStyle;
			clone.RadiusX = RadiusX;
			clone.RadiusY = RadiusY;			
			clone.RoundedCorners = RoundedCorners;
			clone.FormatType = FormatType;
			clone.FormatTextAlignment = FormatTextAlignment;
			clone.FormatTextTrimming = FormatTextTrimming;
			clone.FormatCustom = FormatCustom;
			clone.FormatAlignmentCustom = FormatAlignmentCustom;
			clone.FormatDbNull = FormatDbNull;
			clone.FormatTrueText = FormatTrueText;
			clone.FormatFalseText = FormatFalseText;
			// BitVector32 is a value type, so these assignments copy the flags. Later flag changes
			// on either instance stay separate.
			clone.FormatFlags = FormatFlags;
			clone.AssignedLow = AssignedLow;
			clone.AssignedHigh = AssignedHigh;
			clone.inheritedLow = inheritedLow;
			clone.inheritedHigh = inheritedHigh;
			return clone;
		}

		#endregion

		#region Xml Serialization

		/// <summary>
		/// Returns an empty string when nothing is both marked and assigned. Otherwise it returns
		/// one Data element with a short-tagged child for each such property, with no indentation
		/// or namespaces. The tag names must stay in step with the table in ReadElementEnd that
		/// maps them back to setters.
		/// </summary>
		public string ToXml()
		{
			// The All mask makes these any-bit tests, so one flagged property is enough to produce
			// output.
			if ( IsInheritedLow(StyleProperties.All) || IsInheritedHigh(StyleProperties.All) )
			{
				StringBuilder builder = new StringBuilder(512);
				System.IO.StringWriter stringWriter = new System.IO.StringWriter(builder);
				UiXmlWriter writer = new UiXmlWriter(stringWriter);
				// Formatting.None writes all elements on one line with no whitespace between them.
				writer.Formatting = Formatting.None;
				writer.Namespaces = false;

				writer.WriteStartElement("Data");
				if (IsInheritedLow(StyleProperties.ForeColor))
					writer.WriteElementColor("FC", ForeColor);
				if (IsInheritedLow(StyleProperties.BackColor))
					writer.WriteElementColor("BC", BackColor);

				if (IsInheritedLow(StyleProperties.BackAlphaLevel))
					writer.WriteElementInteger("BAL", BackAlphaLevel);

				if (IsInheritedLow(StyleProperties.BackFillStyle))
					writer.WriteElementInteger("BFS", (int) BackFillStyle);

				if (IsInheritedLow(StyleProperties.BackHatchStyle))
					writer.WriteElementInteger("BHS", (int) BackHatchStyle);

				// The gradient tags read members of BackGradient and test the high half.
				if (IsInheritedHigh(StyleProperties.BackGradientStyle))
					writer.WriteElementInteger("BGS", (int) BackGradient.Gradient);
				if (IsInheritedHigh(StyleProperties.BackGradientStartColor))
					writer.WriteElementColor("BGSC", BackGradient.FirstColor);
				if (IsInheritedHigh(StyleProperties.BackGradientMiddleColor))
					writer.WriteElementColor("BGMC", BackGradient.SecondColor);
				if (IsInheritedHigh(StyleProperties.BackGradientEndColor))
					writer.WriteElementColor("BGEC", BackGradient.ThirdColor);

				// The null check comes first, so a flagged but null image writes no element.
				if (BackImage != null && IsInheritedLow(StyleProperties.BackImage))
					writer.WriteElementImage("BI", BackImage);

				if (IsInheritedLow(StyleProperties.BackImageAlignment))
					writer.WriteElementInteger("BIA", (int) BackImageAlignment);

				if (ForeImage != null && IsInheritedHigh(StyleProperties.ForeImage))
					writer.WriteElementImage("FI", ForeImage);

				if (IsInheritedHigh(StyleProperties.ForeImageAlignment))
					writer.WriteElementInteger("FIA", (int) ForeImageAlignment);

				if (IsInheritedLow(StyleProperties.FontName))
					writer.WriteElementString("FntN", FontName);
				if (IsInheritedLow(StyleProperties.FontSize))
					writer.WriteElementFloat("FntS", FontSize);
				if (IsInheritedLow(StyleProperties.FontBold))
					writer.WriteElementBool("FntB", FontBold);
				if (IsInheritedLow(StyleProperties.FontItalic))
					writer.WriteElementBool("FntI", FontItalic);
				if (IsInheritedLow(StyleProperties.FontStrikeout))
					writer.WriteElementBool("FntSt", FontStrikeout);
				if (IsInheritedLow(StyleProperties.FontUnderline))
					writer.WriteElementBool("FntU", FontUnderline);
				if (IsInheritedLow(StyleProperties.FontGdiCharSet))
					writer.WriteElementInteger("FntCS", FontGdiCharSet);
				if (IsInheritedLow(StyleProperties.MarginLeftWidth))
					writer.WriteElementInteger("MLW", MarginLeftWidth);
				if (IsInheritedLow(StyleProperties.MarginTopWidth))
					writer.WriteElementInteger("MTW", MarginTopWidth);
				if (IsInheritedLow(StyleProperties.MarginRightWidth))
					writer.WriteElementInteger("MRW", MarginRightWidth);
				if (IsInheritedLow(StyleProperties.MarginBottomWidth))
					writer.WriteElementInteger("MBW", MarginBottomWidth);
				if (IsInheritedLow(StyleProperties.BorderLeftWidth))
					writer.WriteElementInteger("BdLW", BorderLeftWidth);
				if (IsInheritedLow(StyleProperties.BorderTopWidth))
					writer.WriteElementInteger("BdTW", BorderTopWidth);
				if (IsInheritedLow(StyleProperties.BorderRightWidth))
					writer.WriteElementInteger("BdRW", BorderRightWidth);
				if (IsInheritedLow(StyleProperties.BorderBottomWidth))
					writer.WriteElementInteger("BdBW", BorderBottomWidth);
				if (IsInheritedLow(StyleProperties.BorderLeftColor))
					writer.WriteElementColor("BdLC", BorderLeftColor);
				if (IsInheritedLow(StyleProperties.BorderTopColor))
					writer.WriteElementColor("BdTC", BorderTopColor);
				if (IsInheritedLow(StyleProperties.BorderRightColor))
					writer.WriteElementColor("BdRC", BorderRightColor);
				if (IsInheritedLow(StyleProperties.BorderBottomColor))
					writer.WriteElementColor("BdBC", BorderBottomColor);
				if (IsInheritedHigh(StyleProperties.BorderLeftStyle))
					writer.WriteElementInteger("BdLS", (int) BorderLeftStyle);
				if (IsInheritedHigh(StyleProperties.BorderTopStyle))
					writer.WriteElementInteger("BdTS", (int) BorderTopStyle);
				if (IsInheritedHigh(StyleProperties.BorderRightStyle))
					writer.WriteElementInteger("BdRS", (int) BorderRightStyle);
				if (IsInheritedHigh(StyleProperties.BorderBottomStyle))
					writer.WriteElementInteger("BdBS", (int) BorderBottomStyle);
				if (IsInheritedHigh(StyleProperties.RoundedCorners))
					writer.WriteElementInteger("RndC", (int) RoundedCorners);
				if (IsInheritedHigh(StyleProperties.RadiusX))
					writer.WriteElementInteger("RadX", RadiusX);
				if (IsInheritedHigh(StyleProperties.RadiusY))
					writer.WriteElementInteger("RadY", RadiusY);
				if (IsInheritedLow(StyleProperties.FormatType))
					writer.WriteElementInteger("FmtT", (int) FormatType);
				// Null strings are skipped even when flagged, so they are not read back as empty
				// text.
				if (FormatCustom != null && IsInheritedLow(StyleProperties.FormatCustom))
					writer.WriteElementString("FmtC", FormatCustom);
				if (IsInheritedHigh(StyleProperties.FormatAlignmentCustom))
					writer.WriteElementShort("FmtAC", FormatAlignmentCustom);
				if (IsInheritedLow(StyleProperties.FormatTextTrimming))
					writer.WriteElementInteger("FmtTT", (int) FormatTextTrimming);
				if (IsInheritedLow(StyleProperties.FormatTextAlignment))
					writer.WriteElementInteger("FmtTA", (int) FormatTextAlignment);
				if (FormatDbNull != null && IsInheritedHigh(StyleProperties.FormatDbNull))
					writer.WriteElementString("FmtDN", FormatDbNull);
				if (FormatTrueText != null && IsInheritedHigh(StyleProperties.FormatTrueText))
					writer.WriteElementString("FmtTrT", FormatTrueText);
				if (FormatFalseText != null && IsInheritedHigh(StyleProperties.FormatFalseText))
					writer.WriteElementString("FmtFaT", FormatFalseText);
				// The four FormatFlags sections are written as their section values from 0 to 3,
				// not as the packed Data.
				if (IsInheritedLow(StyleProperties.BackColorBlending))
					writer.WriteElementInteger("BCBl", this.FormatFlags [StyleData.ColorBlendingSection]);
				if (IsInheritedHigh(StyleProperties.FormatTrimStart))
					writer.WriteElementInteger("FmtTS", this.FormatFlags [StyleData.TrimStartSection]);
				if (IsInheritedHigh(StyleProperties.FormatTrimEnd))
					writer.WriteElementInteger("FmtTE", this.FormatFlags [StyleData.TrimEndSection]);
				if (IsInheritedHigh(StyleProperties.FormatWordWrap))
					writer.WriteElementInteger("FmtWW", this.FormatFlags [StyleData.WordWrapSection]);
				writer.WriteEndElement();

				// Flushing pushes buffered output into the StringBuilder before it is read.
				writer.Flush();
				return builder.ToString();
			}
			else
				return "";
		}

		/// <summary>
		/// Walks the XML one node at a time. Element nodes go to ReadElementStart, Text nodes
		/// update elementText, and EndElement nodes pass that text to the matching setter. Each
		/// value therefore goes through a Set call, which flags the property as assigned and marked
		/// and notifies the owner. The reader is closed in finally even if parsing or a setter
		/// throws.
		/// </summary>
		public void FromXml(string xmlString)
		{
			System.IO.StringReader stringReader = new System.IO.StringReader(xmlString);
			UiXmlReader reader = new UiXmlReader(stringReader);
			try
			{
				// Holds the value of the most recent Text node and is replaced only when another
				// Text node arrives. The root Data end tag has no code, so it ignores this text.
				string elementText = "";
				while ( reader.Read() )
				{
					switch ( reader.NodeType )
					{
						case XmlNodeType.Element:
							ReadElementStart(reader);
							break;
						case XmlNodeType.EndElement:
							ReadElementEnd(reader, elementText);
							break;
						case XmlNodeType.Text:
							ReadElementText(reader, ref elementText);
							break;
					}
				}
			}
			finally
			{
				if (reader != null)
					reader.Close();
			}
		}

		/// <summary>
		/// Handles elements whose value is taken in full at the start tag. The images come from the
		/// inner XML, and BCB clears the custom brush.
		/// </summary>
		void ReadElementStart(UiXmlReader reader)
		{
			switch (reader.Name)
			{
				case "FI":
					// ReadInnerXml consumes the element's content, so the image text never reaches
					// ReadElementText.
					SetForeImage(reader.ExtractImageValue(reader.ReadInnerXml()));
					break;
				case "BI":
					SetBackImage(reader.ExtractImageValue(reader.ReadInnerXml()));
					break;
				case "BCB":
					// SetBackCustomBrush marks the property assigned and notifies the owner.
					// ClearAssignedLow then removes both flags, leaving a null brush that is
					// neither assigned nor written.
					SetBackCustomBrush(null);
					ClearAssignedLow(StyleProperties.BackCustomBrush);
					break;
			}
		}

		/// <summary>
		/// Maps the closing tag's name to a code through a shared table and calls the matching
		/// setter with the collected text. Names not in the table, including Data, are ignored.
		/// </summary>
		void ReadElementEnd(UiXmlReader reader, string elementText)
		{
			// The table is built on first use and kept in the static StyleXmlCodes.ElementCodes,
			// so every instance shares it.
			if (StyleXmlCodes.ElementCodes == null)
			{
				// Sized for the 49 entries added below, with codes 0 to 48.
				StyleXmlCodes.ElementCodes = new Hashtable(100, 0.5f);
				StyleXmlCodes.ElementCodes.Add("FC", 0);
				StyleXmlCodes.ElementCodes.Add("FIA", 1);
				StyleXmlCodes.ElementCodes.Add("BC", 2);
				StyleXmlCodes.ElementCodes.Add("BCBl", 3);
				StyleXmlCodes.ElementCodes.Add("BAL", 4);
				StyleXmlCodes.ElementCodes.Add("BFS", 5);
				StyleXmlCodes.ElementCodes.Add("BHS", 6);
				StyleXmlCodes.ElementCodes.Add("BGS", 7);
				StyleXmlCodes.ElementCodes.Add("BGSC", 8);
				StyleXmlCodes.ElementCodes.Add("BGMC", 9);
				StyleXmlCodes.ElementCodes.Add("BGEC", 10);
				StyleXmlCodes.ElementCodes.Add("BIA", 11);
				StyleXmlCodes.ElementCodes.Add("FntN", 12);
				StyleXmlCodes.ElementCodes.Add("FntS", 13);
				StyleXmlCodes.ElementCodes.Add("FntB", 14);
				StyleXmlCodes.ElementCodes.Add("FntI", 15);
				StyleXmlCodes.ElementCodes.Add("FntU", 16);
				StyleXmlCodes.ElementCodes.Add("FntSt", 17);
				StyleXmlCodes.ElementCodes.Add("FntCS", 18);
				StyleXmlCodes.ElementCodes.Add("MLW", 19);
				StyleXmlCodes.ElementCodes.Add("MTW", 20);
				StyleXmlCodes.ElementCodes.Add("MRW", 21);
				StyleXmlCodes.ElementCodes.Add("MBW", 22);
				StyleXmlCodes.ElementCodes.Add("BdLW", 23);
				StyleXmlCodes.ElementCodes.Add("BdTW", 24);
				StyleXmlCodes.ElementCodes.Add("BdRW", 25);
				StyleXmlCodes.ElementCodes.Add("BdBW", 26);
				StyleXmlCodes.ElementCodes.Add("BdLC", 27);
				StyleXmlCodes.ElementCodes.Add("BdTC", 28);
				StyleXmlCodes.ElementCodes.Add("BdRC", 29);
				StyleXmlCodes.ElementCodes.Add("BdBC", 30);
				StyleXmlCodes.ElementCodes.Add("BdLS", 31);
				StyleXmlCodes.ElementCodes.Add("BdTS", 32);
				StyleXmlCodes.ElementCodes.Add("BdRS", 33);
				StyleXmlCodes.ElementCodes.Add("BdBS", 34);
				StyleXmlCodes.ElementCodes.Add("RndC", 35);
				StyleXmlCodes.ElementCodes.Add("RadX", 36);
				StyleXmlCodes.ElementCodes.Add("RadY", 37);
				StyleXmlCodes.ElementCodes.Add("FmtT", 38);
				StyleXmlCodes.ElementCodes.Add("FmtC", 39);
				StyleXmlCodes.ElementCodes.Add("FmtAC", 40);
				StyleXmlCodes.ElementCodes.Add("FmtTT", 41);
				StyleXmlCodes.ElementCodes.Add("FmtTA", 42);
				StyleXmlCodes.ElementCodes.Add("FmtDN", 43);
				StyleXmlCodes.ElementCodes.Add("FmtTrT", 44);
				StyleXmlCodes.ElementCodes.Add("FmtFaT", 45);
				StyleXmlCodes.ElementCodes.Add("FmtTS", 46);
				StyleXmlCodes.ElementCodes.Add("FmtTE", 47);
				StyleXmlCodes.ElementCodes.Add("FmtWW", 48);
			}
			// A missing key in a Hashtable returns null rather than throwing, which is how unknown
			// tags are skipped.
			object code = (reader.Name != null) ? StyleXmlCodes.ElementCodes[reader.Name] : null;
			if (code == null)
				return;
			// Each case parses elementText with the reader helper for that field's type and casts
			// integers to the target enum. As with any C# enum cast, this accepts any integer.
			switch ((int) code)
			{
				case 0:
					SetForeColor(reader.ExtractColorValue(elementText));
					return;
				case 1:
					SetForeImageAlignment((ImageAlignment) reader.ExtractIntValue(elementText));
					return;
				case 2:
					SetBackColor(reader.ExtractColorValue(elementText));
					return;
				case 3:
					SetBackColorBlending((ColorBlending) reader.ExtractIntValue(elementText));
					return;
				case 4:
					SetBackAlphaLevel(reader.ExtractByteValue(elementText));
					return;
				case 5:
					SetBackFillStyle((FillStyle) reader.ExtractIntValue(elementText));
					return;
				case 6:
					SetBackHatchStyle((HatchStyle) reader.ExtractIntValue(elementText));
					return;
				case 7:
					SetBackGradientStyle((GradientStyle) reader.ExtractIntValue(elementText));
					return;
				case 8:
					SetBackGradientStartColor(reader.ExtractColorValue(elementText));
					return;
				case 9:
					SetBackGradientMiddleColor(reader.ExtractColorValue(elementText));
					return;
				case 10:
					SetBackGradientEndColor(reader.ExtractColorValue(elementText));
					return;
				case 11:
					SetBackImageAlignment((ImageAlignment) reader.ExtractIntValue(elementText));
					return;
				case 12:
					// String properties take the raw text without parsing.
					SetFontName(elementText);
					return;
				case 13:
					// A negative size makes SetFontSize throw, which leaves FromXml through its
					// finally block.
					SetFontSize(reader.ExtractFloatValue(elementText));
					return;
				case 14:
					SetFontBold(reader.ExtractBoolValue(elementText));
					return;
				case 15:
					SetFontItalic(reader.ExtractBoolValue(elementText));
					return;
				case 16:
					SetFontUnderline(reader.ExtractBoolValue(elementText));
					return;
				case 17:
					SetFontStrikeout(reader.ExtractBoolValue(elementText));
					return;
				case 18:
					SetFontGdiCharSet(reader.ExtractByteValue(elementText));
					return;
				case 19:
					SetMarginLeftWidth(reader.ExtractShortValue(elementText));
					return;
				case 20:
					SetMarginTopWidth(reader.ExtractShortValue(elementText));
					return;
				case 21:
					SetMarginRightWidth(reader.ExtractShortValue(elementText));
					return;
				case 22:
					SetMarginBottomWidth(reader.ExtractShortValue(elementText));
					return;
				case 23:
					SetBorderLeftWidth(reader.ExtractShortValue(elementText));
					return;
				case 24:
					SetBorderTopWidth(reader.ExtractShortValue(elementText));
					return;
				case 25:
					SetBorderRightWidth(reader.ExtractShortValue(elementText));
					return;
				case 26:
					SetBorderBottomWidth(reader.ExtractShortValue(elementText));
					return;
				case 27:
					SetBorderLeftColor(reader.ExtractColorValue(elementText));
					return;
				case 28:
					SetBorderTopColor(reader.ExtractColorValue(elementText));
					return;
				case 29:
					SetBorderRightColor(reader.ExtractColorValue(elementText));
					return;
				case 30:
					SetBorderBottomColor(reader.ExtractColorValue(elementText));
					return;
				case 31:
					SetBorderLeftStyle((DataDynamics.Shared.BorderStyle) reader.ExtractIntValue(elementText));
					return;
				case 32:
					SetBorderTopStyle((DataDynamics.Shared.BorderStyle) reader.ExtractIntValue(elementText));
					return;
				case 33:
					SetBorderRightStyle((DataDynamics.Shared.BorderStyle) reader.ExtractIntValue(elementText));
					return;
				case 34:
					SetBorderBottomStyle((DataDynamics.Shared.BorderStyle) reader.ExtractIntValue(elementText));
					return;
				case 35:
					SetRoundedCorners((RoundedCornerFlags) reader.ExtractIntValue(elementText));
					return;
				case 36:
					SetRadiusX(reader.ExtractShortValue(elementText));
					return;
				case 37:
					SetRadiusY(reader.ExtractShortValue(elementText));
					return;
				case 38:
					SetFormatType((FormatType) reader.ExtractIntValue(elementText));
					return;
				case 39:
					SetFormatCustom(elementText);
					return;
				case 40:
					SetFormatAlignmentCustom(reader.ExtractShortValue(elementText));
					return;
				case 41:
					SetFormatTextTrimming((StringTrimming) reader.ExtractIntValue(elementText));
					return;
				case 42:
					SetFormatTextAlignment((Alignment) reader.ExtractIntValue(elementText));
					return;
				case 43:
					SetFormatDbNull(elementText);
					return;
				case 44:
					SetFormatTrueText(elementText);
					return;
				case 45:
					SetFormatFalseText(elementText);
					return;
				case 46:
					SetFormatTrimStart((TextTrimming) reader.ExtractIntValue(elementText));
					return;
				case 47:
					SetFormatTrimEnd((TextTrimming) reader.ExtractIntValue(elementText));
					return;
				case 48:
					SetFormatWordWrap((WordWrapping) reader.ExtractIntValue(elementText));
					return;
			}
		}

		/// <summary>
		/// Keeps this Text node's value for the EndElement that follows it.
		/// </summary>
		void ReadElementText(XmlReader reader, ref string elementText)
		{
			elementText = reader.Value;
		}


		#endregion Xml Serialization

	}
}
