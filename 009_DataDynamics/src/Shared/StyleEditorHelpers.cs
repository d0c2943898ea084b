/*
 * Wraps the settings of a UiStyle as expandable objects for a property grid: background, gradient,
 * border, corner and margin options. Each wrapper holds the style's StyleData and stores no values
 * of its own, and GradientOptions shares BackgroundOptions' instance. Every get reads StyleData
 * and every set calls a Set method on it. The paired ResetX and ShouldSerializeX methods, which
 * designers find through that ComponentModel naming pattern, clear a property or report whether it
 * is assigned. BorderInfo and MarginInfo also carry a Borders mask that picks which sides a
 * property reads and writes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	#region BackgroundOptions
	/// <summary>
	/// Provides access to background drawing options.
	/// </summary>
    [LocalizedDescription("DESC_BACKOPTIONS"),TypeConverter(typeof(BackOptionsTypeConverter))]
	public class BackgroundOptions
	{
		/// <summary>
		/// The constructor reads style.Attributes once, so this wrapper keeps whatever object that
		/// property returned at construction.
		/// </summary>
		private UiStyle _style;
		private StyleData _data;
		private GradientOptions _gradientOptions;

        /// <summary>
        /// The GradientOptions is built on the same StyleData, so edits through either object land
        /// in the same data.
        /// </summary>
        internal BackgroundOptions(UiStyle style)
		{
			_style = style;
			_data = _style.Attributes;
			_gradientOptions = new GradientOptions(_data);
		}

        [LocalizedDescription("DESC_BACKOPTIONS_ALPHALEVEL")]
		public byte AlphaLevel
		{
			get{ return _data.BackAlphaLevel; }
			set{ _data.SetBackAlphaLevel(value); }
		}
        public void ResetAlphaLevel()
		{
			_data.ClearProperty(StyleProperties.BackAlphaLevel);
		}
        public bool ShouldSerializeAlphaLevel()
		{
			return _data.IsAssignedLow(StyleProperties.BackAlphaLevel);
		}

        [LocalizedDescription("DESC_BACKOPTIONS_STYLE")]
		public FillStyle Style
		{
			get{ return _data.BackFillStyle; }
			set{ _data.SetBackFillStyle(value); }
		}
        /// <summary>
        /// Unlike the other resets, this first writes FillStyle.None between BeginUpdate and
        /// EndUpdate on the owning style, and only after that clears the assignment.
        /// </summary>
        public void ResetStyle()
		{
			_style.BeginUpdate();
			_data.SetBackFillStyle(FillStyle.None);
			_style.EndUpdate();
			_data.ClearProperty(StyleProperties.BackFillStyle);
		}
        public bool ShouldSerializeStyle()
		{
			return _data.IsAssignedLow(StyleProperties.BackFillStyle);
		}

        [LocalizedDescription("DESC_BACKOPTIONS_HATCHSTYLE")]
		public HatchStyle HatchStyle
		{
			get{ return _data.BackHatchStyle; }
			set{ _data.SetBackHatchStyle(value); }
		}
        public void ResetHatchStyle()
		{
            _data.ClearProperty(StyleProperties.BackHatchStyle);
		}
        public bool ShouldSerializeHatchStyle()
		{
            return _data.IsAssignedLow(StyleProperties.BackHatchStyle);
		}

        /// <summary>
        /// Browsable(false) hides the custom brush from the property grid, though code can still
        /// read and set it.
        /// </summary>
        [Browsable(false),LocalizedDescription("DESC_BACKOPTIONS_BRUSH")]
        public Brush Brush
		{
			get{ return _data.BackCustomBrush; }
			set{ _data.SetBackCustomBrush(value); }
		}
		/// <summary>
		/// Resets (i.e., clears) the background custom brush.
		/// </summary>
        public void ResetBrush()
		{
			_data.ClearProperty(StyleProperties.BackCustomBrush);
		}
		/// <summary>
		/// Gets the visibility flag for the BackgroundOptions.Brush property.
		/// </summary>
		/// <returns>True if the Brush property should be visible; otherwise, false.</returns>
        public bool ShouldSerializeBrush()
		{
			return _data.IsAssignedLow(StyleProperties.BackCustomBrush);
		}

        [LocalizedDescription("DESC_BACKOPTIONS_COLORBLENDING"),Description("Specifies how is solid background color combined with the area under.")]
        public ColorBlending ColorBlending
		{
            get
            { 
                // The value has no field of its own: it is decoded from FormatFlags at
                // ColorBlendingSection and cast to the enum, while the setter goes through
                // SetBackColorBlending.
                return (ColorBlending)_data.FormatFlags[StyleData.ColorBlendingSection]; 
            }
            set{ _data.SetBackColorBlending(value); }
		}
        public void ResetColorBlending()
		{
			_data.ClearProperty(StyleProperties.BackColorBlending);
		}
        public bool ShouldSerializeColorBlending()
		{
			return _data.IsAssignedLow(StyleProperties.BackColorBlending);
		}

        [LocalizedDescription("DESC_BACKOPTIONS_IMAGE")]
		public Image Image
		{
			get{ return _data.BackImage; }
			set{ _data.SetBackImage(value); }
		}
        public void ResetImage()
		{
			_data.ClearProperty(StyleProperties.BackImage);
		}
        public bool ShouldSerializeImage()
		{
			return _data.IsAssignedLow(StyleProperties.BackImage);
		}

        [LocalizedDescription("DESC_BACKOPTIONS_IMAGEALIGNMENT")]
		public ImageAlignment ImageAlignment
		{
			get{ return _data.BackImageAlignment; }
			set{ _data.SetBackImageAlignment(value); }
		}
        public void ResetImageAlignment()
		{
			_data.ClearProperty(StyleProperties.BackImageAlignment);
		}
        public bool ShouldSerializeImageAlignment()
		{
			return _data.IsAssignedLow(StyleProperties.BackImageAlignment);
		}

        /// <summary>
        /// DesignerSerializationVisibility.Content makes designer serialization write the
        /// gradient's own properties rather than replace the object, and the property has no setter
        /// because the object never changes.
        /// </summary>
        [LocalizedDescription("DESC_BACKOPTIONS_GRADIENTOPTIONS"),DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GradientOptions GradientOptions
		{
			get{ return _gradientOptions; }
		}
        /// <summary>
        /// Resets all four gradient properties. There is no ShouldSerializeGradientOptions, so
        /// serialization of each sub-property is decided by GradientOptions' own ShouldSerialize
        /// methods.
        /// </summary>
        public void ResetGradientOptions()
		{
			_gradientOptions.ResetEndColor();
			_gradientOptions.ResetMiddleColor();
			_gradientOptions.ResetStartColor();
			_gradientOptions.ResetStyle();
		}
	}
	#endregion BackgroundOptions

	#region BackgroundOptionsTypeConverter
	/// <summary>
	/// Shows background options as an expandable object.
	/// </summary>
	public class BackOptionsTypeConverter : ExpandableObjectConverter
	{
	}
	#endregion BackgroundOptionsTypeConverter
    
	#region BorderInfo
    [LocalizedDescription("DESC_BORDERINFO"), TypeConverter(typeof(ExpandableObjectConverter))]
	public class BorderInfo 
	{
		/// <summary>
		/// _border is a Borders mask naming one side or several combined; nothing in the class
		/// changes it after construction.
		/// </summary>
		private StyleData _data;
		private Borders _border;
        internal BorderInfo(UiStyle style, Borders borders)
		{
			_data = style.Attributes;
			_border = borders;
		}

		#region Width
        [LocalizedDescription("DESC_BORDERINFO_WIDTH"), RefreshProperties(RefreshProperties.Repaint)]
        public short Width
		{
			get 
			{
				// A single side reads that side. Any other mask reads the first side it contains
				// in the order Left, Top, Right, Bottom, and a mask with no side falls through to
				// Bottom. Example: Left|Right reads BorderLeftWidth.
				switch (_border)
				{
					case Borders.Left:
						return _data.BorderLeftWidth;
					case Borders.Top:
						return _data.BorderTopWidth;
					case Borders.Right:
						return _data.BorderRightWidth;
					case Borders.Bottom:
						return _data.BorderBottomWidth;
					default:
                                    if (((_border & Borders.Left) == Borders.Left))
                                    {
                                        return _data.BorderLeftWidth;
                                    }
                                    if ((_border & Borders.Top) == Borders.Top)
                                    {
                                        return _data.BorderTopWidth;
                                    }
						if ((_border & Borders.Right) == Borders.Right)
						{
							return _data.BorderRightWidth;
						}
						return _data.BorderBottomWidth;
				}
			}
			set
			{
				// Writes every side in the mask, so one edit on an all-sides mask changes the
				// whole border; an empty mask writes nothing.
				if ((_border & Borders.Left) == Borders.Left)
					_data.SetBorderLeftWidth(value);
				if ((_border & Borders.Top) == Borders.Top)
					_data.SetBorderTopWidth(value);
				if ((_border & Borders.Right) == Borders.Right)
					_data.SetBorderRightWidth(value);
				if ((_border & Borders.Bottom) == Borders.Bottom)
					_data.SetBorderBottomWidth(value);
			}
		}
        public void ResetWidth()
		{
			if ((_border & Borders.Left) == Borders.Left)
				_data.ClearProperty(StyleProperties.BorderLeftWidth);
			if ((_border & Borders.Top) == Borders.Top)
				_data.ClearProperty(StyleProperties.BorderTopWidth);
			if ((_border & Borders.Right) == Borders.Right)
				_data.ClearProperty(StyleProperties.BorderRightWidth);
			if ((_border & Borders.Bottom) == Borders.Bottom)
				_data.ClearProperty(StyleProperties.BorderBottomWidth);
		}
        /// <summary>
        /// Reports only the first side in the mask, in the same Left, Top, Right, Bottom order the
        /// getter uses, and returns false for an empty mask.
        /// </summary>
        public bool ShouldSerializeWidth()
		{
			if ((_border & Borders.Left) == Borders.Left)
				return _data.IsAssignedLow(StyleProperties.BorderLeftWidth);
			if ((_border & Borders.Top) == Borders.Top)
				return _data.IsAssignedLow(StyleProperties.BorderTopWidth);
			if ((_border & Borders.Right) == Borders.Right)
				return _data.IsAssignedLow(StyleProperties.BorderRightWidth);
			return ((_border & Borders.Bottom) == Borders.Bottom) && _data.IsAssignedLow(StyleProperties.BorderBottomWidth);
		}
		#endregion

		#region Color
        [LocalizedDescription("DESC_BORDERINFO_COLOR"), RefreshProperties(RefreshProperties.Repaint)]
		public Color Color
		{
			get 
			{
				// Chooses the side exactly as Width does: the single side, otherwise the first of
				// Left, Top, Right, Bottom found in the mask.
				switch (_border)
				{
					case Borders.Left:
						return _data.BorderLeftColor;
					case Borders.Top:
						return _data.BorderTopColor;
					case Borders.Right:
						return _data.BorderRightColor;
					case Borders.Bottom:
						return _data.BorderBottomColor;
					default:
                                    if (((_border & Borders.Left) == Borders.Left))
                                    {
                                        return _data.BorderLeftColor;
                                    }
                                    if ((_border & Borders.Top) == Borders.Top)
                                    {
                                        return _data.BorderTopColor;
                                    }
						if ((_border & Borders.Right) == Borders.Right)
						{
							return _data.BorderRightColor;
						}
						return _data.BorderBottomColor;
				}
			}
			set
			{
				if ((_border & Borders.Left) == Borders.Left)
					_data.SetBorderLeftColor(value);
				if ((_border & Borders.Top) == Borders.Top)
					_data.SetBorderTopColor(value);
				if ((_border & Borders.Right) == Borders.Right)
					_data.SetBorderRightColor(value);
				if ((_border & Borders.Bottom) == Borders.Bottom)
					_data.SetBorderBottomColor(value);
			}
		}
        public void ResetColor()
		{
			if ((_border & Borders.Left) == Borders.Left)
				_data.ClearProperty(StyleProperties.BorderLeftColor);
			if ((_border & Borders.Top) == Borders.Top)
				_data.ClearProperty(StyleProperties.BorderTopColor);
			if ((_border & Borders.Right) == Borders.Right)
				_data.ClearProperty(StyleProperties.BorderRightColor);
			if ((_border & Borders.Bottom) == Borders.Bottom)
				_data.ClearProperty(StyleProperties.BorderBottomColor);
		}
        public bool ShouldSerializeColor()
		{
			if ((_border & Borders.Left) == Borders.Left)
				return _data.IsAssignedLow(StyleProperties.BorderLeftColor);
			if ((_border & Borders.Top) == Borders.Top)
				return _data.IsAssignedLow(StyleProperties.BorderTopColor);
			if ((_border & Borders.Right) == Borders.Right)
				return _data.IsAssignedLow(StyleProperties.BorderRightColor);
			return ((_border & Borders.Bottom) == Borders.Bottom) && _data.IsAssignedLow(StyleProperties.BorderBottomColor);
		}
		#endregion

		#region Style
        [LocalizedDescription("DESC_BORDERINFO_STYLE"), RefreshProperties(RefreshProperties.Repaint)]
		public BorderStyle Style
		{
			get 
			{
				switch (_border)
				{
					case Borders.Left:
						return _data.BorderLeftStyle;
					case Borders.Top:
						return _data.BorderTopStyle;
					case Borders.Right:
						return _data.BorderRightStyle;
					case Borders.Bottom:
						return _data.BorderBottomStyle;
					default:
                                    if (((_border & Borders.Left) == Borders.Left))
                                    {
                                        return _data.BorderLeftStyle;
                                    }
                                    if ((_border & Borders.Top) == Borders.Top)
                                    {
                                        return _data.BorderTopStyle;
                                    }
						if ((_border & Borders.Right) == Borders.Right)
						{
							return _data.BorderRightStyle;
						}
						return _data.BorderBottomStyle;
				}
			}
			set
			{
				if ((_border & Borders.Left) == Borders.Left)
					_data.SetBorderLeftStyle(value);
				if ((_border & Borders.Top) == Borders.Top)
					_data.SetBorderTopStyle(value);
				if ((_border & Borders.Right) == Borders.Right)
					_data.SetBorderRightStyle(value);
				if ((_border & Borders.Bottom) == Borders.Bottom)
					_data.SetBorderBottomStyle(value);
			}
		}
        public void ResetStyle()
		{
			if ((_border & Borders.Left) == Borders.Left)
				_data.ClearProperty(StyleProperties.BorderLeftStyle);
			if ((_border & Borders.Top) == Borders.Top)
				_data.ClearProperty(StyleProperties.BorderTopStyle);
			if ((_border & Borders.Right) == Borders.Right)
				_data.ClearProperty(StyleProperties.BorderRightStyle);
			if ((_border & Borders.Bottom) == Borders.Bottom)
				_data.ClearProperty(StyleProperties.BorderBottomStyle);
		}
        /// <summary>
        /// Uses the same first-side rule as the other properties, but checks the assignment with
        /// IsAssignedHigh where width and color use IsAssignedLow.
        /// </summary>
        public bool ShouldSerializeStyle()
		{
			if ((_border & Borders.Left) == Borders.Left)
				return _data.IsAssignedHigh(StyleProperties.BorderLeftStyle);
			if ((_border & Borders.Top) == Borders.Top)
				return _data.IsAssignedHigh(StyleProperties.BorderTopStyle);
			if ((_border & Borders.Right) == Borders.Right)
				return _data.IsAssignedHigh(StyleProperties.BorderRightStyle);
			return ((_border & Borders.Bottom) == Borders.Bottom) && _data.IsAssignedHigh(StyleProperties.BorderBottomStyle);
		}
		#endregion

		#region ToString inherited method

        [LocalizedDescription("DESC_BORDERINFO_TOSTRING")]
		public override string ToString()
		{
			string width = "";
			switch(_border)
			{
				case Borders.Left:
					width = this._data.BorderLeftWidth.ToString();
					break;
				case Borders.Top:
					width = this._data.BorderTopWidth.ToString();
					break;
				case Borders.Right:
					width = this._data.BorderRightWidth.ToString();
					break;
				case Borders.Bottom:
					width = this._data.BorderBottomWidth.ToString();
					break;
				default:
                            // With several sides in the mask, a width is shown only when each of
                            // the four widths times four equals their sum, that is, when all four
                            // are equal. All four sides count even if the mask lacks some.
                            // Example: 2,2,2,2 sums to 8 and shows 2px; 1,3,2,2 also sums to 8,
                            // but 1*4 is 4, so the width part is empty.
                            int totalWidth = _data.BorderLeftWidth + _data.BorderTopWidth + _data.BorderRightWidth + _data.BorderBottomWidth;
                            if (_data.BorderLeftWidth * 4 == totalWidth && _data.BorderTopWidth * 4 == totalWidth && _data.BorderRightWidth * 4 == totalWidth && _data.BorderBottomWidth * 4 == totalWidth)
					{
						width = this._data.BorderLeftWidth.ToString();
					}
					break;
			}

			string sWidth = width.Length > 0 ? width + "px" : "";
				// The result is style, width and color joined by semicolons; style and color come
				// from the first side in the mask, and an empty width leaves two adjacent
				// semicolons.
				return 
				this.Style.ToString() 
				+ ';' + sWidth 
				+ ';' + this.Color.ToString();
		}
		#endregion
	}
	#endregion BorderInfo

    #region CornerInfo
    [LocalizedDescription("DESC_CORNERINFO"), TypeConverter(typeof(ExpandableObjectConverter))]
    public class CornerInfo
    {
        private StyleData _data;
        internal CornerInfo(UiStyle style)
        {
            _data = style.Attributes;
        }

        [LocalizedDescription("DESC_CORNERINFO_RADIUSX"), RefreshProperties(RefreshProperties.Repaint)]
        public short RadiusX
        {
            get
            {
                return _data.RadiusX;
            }
            set
            {
                // A radius outside 0 to 10 inclusive throws ArgumentOutOfRangeException before
                // anything is stored: 10 is kept, while 11 or -1 throws.
                if (value < 0 || value > 10)
                    throw new ArgumentOutOfRangeException("RadiusX", "Radius value must be greater than or equal to zero and less than or equal to 10.");
                _data.SetRadiusX(value);
            }
        }
        public void ResetRadiusX()
        {
            _data.ClearProperty(StyleProperties.RadiusX);
        }
        public bool ShouldSerializeRadiusX()
        {
            return _data.IsAssignedHigh(StyleProperties.RadiusX);
        }

        [LocalizedDescription("DESC_CORNERINFO_RADIUSY"), RefreshProperties(RefreshProperties.Repaint)]
        public short RadiusY
        {
            get
            {
                return _data.RadiusY;
            }
            set
            {
                // Same 0 to 10 rule as RadiusX.
                if (value < 0 || value > 10)
                    throw new ArgumentOutOfRangeException("RadiusY", "Radius value must be greater than or equal to zero and less than or equal to 10.");
                _data.SetRadiusY(value);
            }
        }
        public void ResetRadiusY()
        {
            _data.ClearProperty(StyleProperties.RadiusY);
        }
        public bool ShouldSerializeRadiusY()
        {
            return _data.IsAssignedHigh(StyleProperties.RadiusY);
        }

        /// <summary>
        /// UiFlagsTypeEditor edits the corner flags, and RefreshProperties.Repaint makes the grid
        /// redraw so the ToString text shows the change.
        /// </summary>
        [LocalizedDescription("DESC_CORNERINFO_ROUNDEDCORNERS"), 
        Editor(typeof(UiFlagsTypeEditor), typeof(UITypeEditor)), RefreshProperties(RefreshProperties.Repaint)]
        public RoundedCornerFlags RoundedCorners
        {
            get
            {
                return _data.RoundedCorners;
            }
            set
            {
                _data.SetRoundedCorners(value);
            }
        }
        public void ResetRoundedCorners()
        {
            _data.ClearProperty(StyleProperties.RoundedCorners);
        }
        public bool ShouldSerializeRoundedCorners()
        {
            return _data.IsAssignedHigh(StyleProperties.RoundedCorners);
        }

        [LocalizedDescription("DESC_CORNERINFO_TOSTRING")]
        public override string ToString()
        {
            string corners = "";
            // None gives "Corners: No Rounded Corners;". Otherwise each set corner is listed in a
            // fixed order, each with its own semicolon, followed by both radii. Example:
            // TopLeft|BottomRight with radii 3 and 3 gives "Corners: TopLeft;BottomRight;
            // RadiusX:3 RadiusY:3;".
            if (_data.RoundedCorners == RoundedCornerFlags.None)
            {
                corners = "No Rounded Corners";
            }
            else
            {
                if ((_data.RoundedCorners & RoundedCornerFlags.TopLeft) != 0)
                    corners += "TopLeft" + ";";
                if ((_data.RoundedCorners & RoundedCornerFlags.TopRight) != 0)
                    corners += "TopRight" + ";";
                if ((_data.RoundedCorners & RoundedCornerFlags.BottomLeft) != 0)
                    corners += "BottomLeft" + ";";
                if ((_data.RoundedCorners & RoundedCornerFlags.BottomRight) != 0)
                    corners += "BottomRight" + ";";
                corners += " RadiusX:" + _data.RadiusX.ToString() +
                    " RadiusY:" + _data.RadiusY.ToString();
            }
            return "Corners: " + corners + ';';
        }
    }
    #endregion CornerInfo

    #region GradientOptions
    [LocalizedDescription("DESC_GRADIENTOPTIONS"), TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class GradientOptions
    {
        private StyleData _data;
        /// <summary>
        /// Takes StyleData directly instead of a UiStyle; BackgroundOptions passes its own instance
        /// in.
        /// </summary>
        internal GradientOptions(StyleData data)
        {
            _data = data;
        }

        #region GradientOptions.Style
        [LocalizedDescription("DESC_GRADIENTOPTIONS_STYLE")]
        public GradientStyle Style
        {
            get
            {
                // Every getter reads one field of BackGradient: Style maps to Gradient, and
                // StartColor, MiddleColor and EndColor map to FirstColor, SecondColor and
                // ThirdColor. Each setter has its own Set method.
                return _data.BackGradient.Gradient;
            }
            set
            {
                _data.SetBackGradientStyle(value);
            }
        }
        public void ResetStyle()
        {
            _data.ClearProperty(StyleProperties.BackGradientStyle);
        }
        public bool ShouldSerializeStyle()
        {
            return _data.IsAssignedHigh(StyleProperties.BackGradientStyle);
        }
        #endregion GradientOptions.Style

        #region GradientOptions.StartColor
        [LocalizedDescription("DESC_GRADIENTOPTIONS_STARTCOLOR")]
        public Color StartColor
        {
            get
            {
                return _data.BackGradient.FirstColor;
            }
            set
            {
                _data.SetBackGradientStartColor(value);
            }
        }
        public void ResetStartColor()
        {
            _data.ClearProperty(StyleProperties.BackGradientStartColor);
        }
        public bool ShouldSerializeStartColor()
        {
            return _data.IsAssignedHigh(StyleProperties.BackGradientStartColor);
        }
        #endregion GradientOptions.StartColor

        #region GradientOptions.MiddleColor
        [LocalizedDescription("DESC_GRADIENTOPTIONS_MIDDLECOLOR")]
        public Color MiddleColor
        {
            get
            {
                return _data.BackGradient.SecondColor;
            }
            set
            {
                _data.SetBackGradientMiddleColor(value);
            }
        }
        public void ResetMiddleColor()
        {
            _data.ClearProperty(StyleProperties.BackGradientMiddleColor);
        }
        public bool ShouldSerializeMiddleColor()
        {
            return _data.IsAssignedHigh(StyleProperties.BackGradientMiddleColor);
        }
        #endregion GradientOptions.MiddleColor

        #region GradientOptions.EndColor
        [LocalizedDescription("DESC_GRADIENTOPTIONS_ENDCOLOR")]
        public Color EndColor
        {
            get
            {
                return _data.BackGradient.ThirdColor;
            }
            set
            {
                _data.SetBackGradientEndColor(value);
            }
        }
        public void ResetEndColor()
        {
            _data.ClearProperty(StyleProperties.BackGradientEndColor);
        }
        public bool ShouldSerializeEndColor()
        {
            return _data.IsAssignedHigh(StyleProperties.BackGradientEndColor);
        }
        #endregion GradientOptions.EndColor
    }
    #endregion GradientOptions

	#region MarginInfo
    [TypeConverter(typeof(ExpandableObjectConverter)), LocalizedDescription("DESC_MARGININFO")]
	public sealed class MarginInfo 
	{
		private StyleData _data;
		private Borders _border;

        [LocalizedDescription("DESC_MARGININFO_WIDTH"), RefreshProperties(RefreshProperties.Repaint)]
        public short Width
		{
			get 
			{
				// Chooses the side as BorderInfo.Width does: the single side, otherwise the first
				// of Left, Top, Right, Bottom in the mask, with Bottom for an empty mask.
				switch (_border)
				{
					case Borders.Left:
						return _data.MarginLeftWidth;
					case Borders.Top:
						return _data.MarginTopWidth;
					case Borders.Right:
						return _data.MarginRightWidth;
					case Borders.Bottom:
						return _data.MarginBottomWidth;
					default:
                                    if ((_border & Borders.Left) == Borders.Left)
                                    {
                                        return _data.MarginLeftWidth;
                                    }
                                    if ((_border & Borders.Top) == Borders.Top)
                                    {
                                        return _data.MarginTopWidth;
                                    }
						if ((_border & Borders.Right) == Borders.Right)
						{
							return _data.MarginRightWidth;
						}
						return _data.MarginBottomWidth;
				}
			}
			set
			{
				// Negative widths are clamped to zero rather than rejected, so -5 stores 0 on
				// every side in the mask; there is no upper limit.
				if (value < 0)
					value = 0;

				if ((_border & Borders.Left) == Borders.Left)
					_data.SetMarginLeftWidth(value);
				if ((_border & Borders.Top) == Borders.Top)
					_data.SetMarginTopWidth(value);
				if ((_border & Borders.Right) == Borders.Right)
					_data.SetMarginRightWidth(value);
				if ((_border & Borders.Bottom) == Borders.Bottom)
					_data.SetMarginBottomWidth(value);
			}
		}
        public void ResetWidth()
		{
			if ((_border & Borders.Left) == Borders.Left)
				_data.ClearProperty(StyleProperties.MarginLeftWidth);
			if ((_border & Borders.Top) == Borders.Top)
				_data.ClearProperty(StyleProperties.MarginTopWidth);
			if ((_border & Borders.Right) == Borders.Right)
				_data.ClearProperty(StyleProperties.MarginRightWidth);
			if ((_border & Borders.Bottom) == Borders.Bottom)
				_data.ClearProperty(StyleProperties.MarginBottomWidth);
		}
        /// <summary>
        /// Only the first side in the mask decides the result, and an empty mask gives false.
        /// </summary>
        public bool ShouldSerializeWidth()
		{
			if ((_border & Borders.Left) == Borders.Left)
				return _data.IsAssignedLow(StyleProperties.MarginLeftWidth);
			if ((_border & Borders.Top) == Borders.Top)
				return _data.IsAssignedLow(StyleProperties.MarginTopWidth);
			if ((_border & Borders.Right) == Borders.Right)
				return _data.IsAssignedLow(StyleProperties.MarginRightWidth);
			return ((_border & Borders.Bottom) == Borders.Bottom) && _data.IsAssignedLow(StyleProperties.MarginBottomWidth);
		}

		internal MarginInfo(UiStyle style, Borders borders)
		{
			_data = style.Attributes;
			_border = borders;
		}

        [LocalizedDescription("DESC_MARGININFO_TOSTRING")]
		public override string ToString()
		{
			string width = "";
			switch(_border)
			{
				case Borders.Left:
					width = _data.MarginLeftWidth.ToString();
					break;
				case Borders.Top:
					width = _data.MarginTopWidth.ToString();
					break;
				case Borders.Right:
					width = _data.MarginRightWidth.ToString();
					break;
				case Borders.Bottom:
					width = _data.MarginBottomWidth.ToString();
					break;
				default:
                            // Same all-four-equal test as BorderInfo.ToString: with widths 3,3,3,3
                            // the sum is 12, which equals 3*4 for every side, so the width becomes
                            // 3.
                            int totalWidth = _data.MarginLeftWidth + _data.MarginTopWidth + _data.MarginRightWidth + _data.MarginBottomWidth;
                            if (_data.MarginLeftWidth * 4 == totalWidth && _data.MarginTopWidth * 4 == totalWidth && _data.MarginRightWidth * 4 == totalWidth && _data.MarginBottomWidth * 4 == totalWidth)
					{
						width = _data.MarginLeftWidth.ToString();
					}
					break;
			}

            // The label and the fallback come from StringResources under IDS_WIDTH and
            // IDS_VARIOUS. The output is the label, a colon, then the width with px or, when the
            // sides differ, the fallback text.
            StringResources lc = new StringResources();
            string t = lc.GetString("IDS_WIDTH") + ": ";
            if (width.Length > 0)
                return t + width + "px";
            else
                return t + lc.GetString("IDS_VARIOUS");
		}
	}
	#endregion MarginInfo
}
