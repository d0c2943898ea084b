namespace DataDynamics.Shared
{
	using System;
	using System.IO;
	using System.Drawing;
	using System.Xml;
	using System.Threading;
	using System.Resources;
	using System.Runtime;
	using System.Runtime.CompilerServices;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Windows.Forms;
	using System.Collections;
	using System.Drawing.Design;

	using DataDynamics.InternalClasses;

	/// <summary>
	/// A UI Style describes border, margin, alignment, coloration, font and other
	/// properties associated with a user interface element.
	/// </summary>
	[DefaultEvent("Changed")]
	[LocalizedDescription("DESC_UISTYLE")]
	public class UiStyle : DisposableObject, ICloneable, IXMLable
	{
		#region Events

		private UiStyleChangedEventHandler _changed;
		private UiStyleNameChangeEventHandler _nameChanging;
		private UiStyleNameChangeEventHandler _nameChanged;

		#endregion

		#region Members

		internal StyleData Attributes;

		internal UiStyleManagerBase	OwnerManager;
		private UiStyle	_baseStyle;
		private object _tag;
		private int _beginEndUpdateCnt;
		private string	_name;
		private FontData _fontProp;
		private BorderInfo _borderInfoAllProp;
		private BorderInfo _borderInfoLeftProp;
		private BorderInfo _borderInfoTopProp;
		private BorderInfo _borderInfoRightProp;
		private BorderInfo _borderInfoBottomProp;
		private CornerInfo _cornersProp;
		private MarginInfo _marginInfoAllProp;
		private MarginInfo _marginInfoLeftProp;
		private MarginInfo _marginInfoTopProp;
		private MarginInfo _marginInfoRightProp;
		private MarginInfo _marginInfoBottomProp;
		private BackgroundOptions _backOptionsProp;
		private FormatInfo _textFormatProp;

		#endregion

		#region Contructors

		/// <summary>
		/// Contructor for the UiStyle Class
		/// </summary>
		public UiStyle()
		{
			_beginEndUpdateCnt = 0;
			OwnerManager = null;
			_name = "";
			Reset();
		}

		/// <summary>
		/// Finalizer for the object.
		/// </summary>
		~UiStyle()
		{
			// The finalizer passes false, so managed resources such as the data and the tag are
			// not touched on that path.
			Dispose(false);
		}

		#endregion

		#region Disposable support

		/// <summary>
		/// Override disposable object.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Dispose is guarded so repeated calls do nothing after the first.
			if (!Disposed)
			{
				if (disposing)
				{
					// Get rid of managed resources.
					if (Attributes != null)
					{
						Attributes.Dispose();
						Attributes = null;
					}

					// The tag is disposed only on an explicit Dispose, and only when it implements
					// IDisposable.
					DisposeTag();
				}
					
				// Always call base class.
				base.Dispose (disposing);

				// Release references.
				OwnerManager = null;
				_baseStyle = null;
				_textFormatProp = null;
			}
		}

		#endregion

		#region Properties

		/// <summary>UiStyle name or empty string if not applied</summary>
		/// <remarks>
		/// Every style has a name, and derived (child) UiStyles must have unique names. 
		/// The name is <b>required</b> to find a UiStyle within a highly available, widely overridable UiStyleManager.
		/// </remarks>
		[LocalizedDescription("DESC_STYLE_NAME"), LocalizedCategory("CAT_OTHER")]
		public string Name
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _name;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();

				// This is here so that the name can be passed
				// into the UiStyleManager tables.
				if (!RaiseNameChangingEvent(value))
				{
					// Remember oldname
					string oldName = _name;

					// Set the name
					_name = value;

					// Raise the event AFTER the change.
					RaiseNameChangedEvent(oldName);
				}
				else
				{
					// An event handler cancelled it.
					throw new UiStyleNameExistsException(value);
				}
			}
		}

		/// <summary>The UiStyleManager that this style is associated with.</summary>
		[Browsable(false), LocalizedDescription("DESC_STYLE_STYLEMANAGER")]
		public UiStyleManagerBase StyleManager
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return OwnerManager;
			}
		}

		/// <summary>Freezes any notification of style changes</summary>
		/// <remarks>
		/// <para>For improved performance during updating you may
		/// wish to put the style changed notification off until all apppropriate
		/// style attributes are set. During this process any call to the OnUiStyleChanged 
		/// method will not establish notification. </para>
		/// <para>Any call to the BeginUpdate method will increment the notification counter
		/// and any call to the EndUpdate method will decrement the counter. 
		/// When the counter is set to zero, notification is resumed.</para>
		/// <para>Calls to the BeginUpdate and EndUpdate methods must occur in  balanced pairs. 
		/// Any call to the EndUpdate method without a corresponding call to the BeginUpdate 
		/// method will cause a exception to be thrown.</para>
		/// </remarks>
		[LocalizedDescription("DESC_STYLE_BEGINUPDATE")]
		public void BeginUpdate()
		{
			if (Disposed)
				ThrowDisposedException();
			Interlocked.Increment(ref _beginEndUpdateCnt);
		}

		/// <summary>Resumes the raising of events after BeginUpdate was called</summary>
		/// <remarks>
		/// For improved performance during updating you may
		/// wish to put the style changed notification off until all apppropriate
		/// style attributes are set. During this process any call to the OnUiStyleChanged 
		/// method will not establish notification. 
		/// <para>Any call to the BeginUpdate method will increment the notification counter
		/// and any call to the EndUpdate method will decrement the counter. 
		/// When the counter is set to zero, notification is resumed.</para>
		/// <para>Calls to the BeginUpdate and EndUpdate methods must occur in  balanced pairs. 
		/// Any call to the EndUpdate method without a corresponding call to the BeginUpdate 
		/// method will cause a exception to be thrown.</para>
		/// </remarks>
		[LocalizedDescription("DESC_STYLE_ENDUPDATE")]
		public void EndUpdate()
		{
			if (Disposed)
				ThrowDisposedException();

			// Just some error checking.
			if (_beginEndUpdateCnt <= 0)
				throw new UiStyleEndUpdateException();

			// Decrement first and if we are back to being 0, then
			// do a notification
			Interlocked.Decrement(ref _beginEndUpdateCnt);
			// A notification is sent only when the outermost pending update closes; nested pairs
			// raise nothing until the count is back to zero.
			if (_beginEndUpdateCnt == 0)
				NotifyChanged(StyleProperties.All);
		}

		/// <summary>The style metadata</summary>
		[LocalizedDescription("DESC_STYLE_INFO")]
		[Browsable(false)]
		public UiStyleInfo Info
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				// A new info object is built on every read.
				return new UiStyleInfo(this);
			}
		}

		/// <summary>Returns a bitwise enumeration representing the UiStyle properties that have changed</summary>
		/// <exception cref="System.ObjectDisposedException">Returned when the object has already been disposed.</exception>
		[Browsable(false), LocalizedDescription("DESC_STYLE_CHANGEDPROPERTIES")]
		public StyleProperties ChangedProperties
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();

				// The assigned-property mask spans 64 bits kept as two 32-bit words; the high word
				// is shifted up and added to the low word. The low word is taken unsigned, so a
				// set top bit stays 0x80000000 and does not sign-extend into the high half.
				int lower = Attributes.AssignedLow.Data;
				int upper = Attributes.AssignedHigh.Data;
				long hi = (long)upper << 32;
				long lo = (uint)lower;

				return (StyleProperties)(hi + lo);
			}
		}

		/// <summary>Reset UiStyle has default value.</summary>
		[LocalizedDescription("DESC_STYLE_RESET")]
		public void Reset()
		{
			if (Disposed)
				ThrowDisposedException();

			// Disposes the previous data before replacing it; on the first call from the
			// constructor Attributes is still null.
			if (Attributes != null) Attributes.Dispose();
			Attributes = new StyleData();
			Attributes.StyleOwner = this;
			// Reset also drops the base-style link, not only attribute values.
			_baseStyle = null;
			InitSubObjects();
			// After reset no property counts as assigned, so Apply from this style copies nothing
			// until a value is set.
			Attributes.ClearAllAssigned();

			// Raise the event AFTER the change.
			OnChanged(new UiStyleChangedEventArgs(this, StyleProperties.All));
		}

		/// <summary>Clear change save flag. The changed values are still remembered. </summary>
		/// <remarks>
		/// ResetSaveFlags resets the change flags but the changed value of the changed properties return the same value as
		/// before the ResetSaveFlags calling. That is changed flag of a given propery is cleared but the value of the property is still remebered.
		/// </remarks>
		[LocalizedDescription("DESC_STYLE_RESETSAVEFLAGS")]
		public void ResetSaveFlags()
		{
			if (Disposed)
				ThrowDisposedException();
			// Only the save flags are cleared; the assigned flags and stored values stay, so the
			// style still renders the same but ToXml writes no data.
			Attributes.ClearAllInherited();
		}

		/// <summary>Get bitflags mask of properties, that have been changed </summary>
		[LocalizedDescription("DESC_STYLE_GETSAVEFLAGS")]
		public StyleProperties GetSaveFlags()
		{
			if (Disposed)
				ThrowDisposedException();
			return Attributes.GetInheritedProperties();
		}

		/// <summary>Marks all attributes as changed. To be used during creating of style copy. </summary>
		[LocalizedDescription("DESC_STYLE_MARKALLATTRIBUTESCHANGED")]
		public void MarkAllAttributesChanged()
		{
			if (Disposed)
				ThrowDisposedException();

			// mark all attributes as changed.
			for (int i = 0; i < 32; i++)
			{
				Attributes.AssignedLow[1 << i] = true;
				Attributes.AssignedHigh[1 << i] = true;
			}
			Attributes.SetAllInherited();
		}

		/// <summary>Reset one or more properties to nonabsolute value</summary>
		/// <param name="properties">Properties to be cleared.</param>
		[LocalizedDescription("DESC_STYLE_RESETPROPERTY")]
		public void ResetProperty(StyleProperties properties)
		{
			if (Disposed)
				ThrowDisposedException();
			Attributes.ClearProperty(properties);
		}

		/// <summary>Style can have a associated Tag object</summary>
		[LocalizedDescription("DESC_STYLE_TAG"), Browsable(false)]
		public object Tag
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _tag;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();
				_tag = value;
			}
		}

		/// <summary>Clear attribute value for the Tag object.</summary>
		public void ResetTag()
		{
			if (Disposed)
				ThrowDisposedException();
			_tag = null;
		}

		/// <summary>Tag object serialized when true for design time use.</summary>
		public bool ShouldSerializeTag()
		{
			if (Disposed)
				ThrowDisposedException();
			return (_tag != null);
		}

		/// <summary>Get the resolved style by walking up the BaseStyle attribute if necessary</summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[LocalizedDescription("DESC_STYLE_RESOLVEDSTYLE")]
		[Browsable(false)]
		public UiStyle ResolvedStyle
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();

				UiStyle resolved;

				// OK, if there is no base UiStyle, just return the clone
				if (_baseStyle == null)
				{
					// With no base style the resolved style is just an independent clone of this
					// one.
					resolved = (UiStyle)Clone();
				}
				else
				{
					// Create a list first
					ArrayList alist = new ArrayList(4);
					UiStyle b;
					for(b = this; b != null; b = b.BaseStyle)
					{
						alist.Add(b);
					}

					// Grab the last style in the list which would be the base
					int count = alist.Count;
					// Start with the base clone and make a very shallow copy by copying the
					// the style data.
					resolved = (UiStyle)((UiStyle)alist[count - 1]).Clone();
					// BeginUpdate and EndUpdate wrap the merge so one Changed notification with
					// All is sent at the end instead of one per applied property.
					resolved.BeginUpdate();
					// Now, start with the child and start going backwards, applying
					// each style to base (cheap copy)
					for(int i = count  - 2; i >= 0; i--)
					{
						resolved.Apply((UiStyle)alist[i]);
					}
					resolved.EndUpdate();
				}

				// Return the resolved style
				return resolved;
			}
		}

		/// <summary>Copies all (changed and unchanged) attributes from the given 'rhs' style.</summary>
		[LocalizedDescription("DESC_STYLE_COPYFROM"), Description("Copies all (changed and unchanged) attributes from the given 'rhs' style.")]
		public void CopyFrom(UiStyle rhs)
		{
			if (Disposed)
				ThrowDisposedException();

			// Clear the data - all attributes and it frees the sub-objects inside data...
			this.Reset();

			// Copy the attribute data.
			Attributes.Dispose();
			// The fresh StyleData made by Reset is disposed and swapped for a clone of the source
			// data, so the sub-objects built by Reset now wrap released data until InitSubObjects
			// runs again at the end.
			Attributes = (StyleData)rhs.Attributes.Clone();
		    
			// Copy the style manager reference.
			OwnerManager = rhs.OwnerManager;

			// Copy the derived reference.
			_baseStyle = rhs._baseStyle;

			// The update count is definitely initialized to zero to
			// start with.
			_beginEndUpdateCnt = 0;

			// Make sure the back pointer is correct.
			Attributes.StyleOwner = this;

			// The existing tag is disposed if it is IDisposable; a non-cloneable tag from the
			// source is not copied, leaving the tag null.
			DisposeTag();

			// Copy the tag type.
			if (rhs._tag != null)
			{
				ICloneable cloneable = rhs._tag as ICloneable;
				if (cloneable != null)
					_tag= cloneable.Clone();
			}

			// Must initialize the objects.
			InitSubObjects();
		}
        
		/// <summary>Copies attributes that have been set from this rhs style to this style</summary>
		[LocalizedDescription("DESC_STYLE_APPLY")]
		public void Apply(UiStyle rhs)
		{
			if (Disposed)
				ThrowDisposedException();

			if (rhs != null)
			{
				if (rhs.Disposed)
					ThrowDisposedException();

				StyleData rhsData = rhs.Attributes;

				// Foreground
				if (rhsData.IsAssignedLow(StyleProperties.ForeColor))
					Attributes.SetForeColor(rhsData.ForeColor);
				if (rhsData.IsAssignedLow(StyleProperties.BackColor))
				{
					ColorBlending cb = (ColorBlending)rhsData.FormatFlags[StyleData.ColorBlendingSection];
					Attributes.SetBackColor(BlendColor(cb, Attributes.BackColor, rhsData.BackColor));
				}

				if (rhsData.IsAssignedLow(StyleProperties.BackFillStyle))
					Attributes.SetBackFillStyle(rhsData.BackFillStyle);
				if (rhsData.IsAssignedLow(StyleProperties.BackHatchStyle))
					Attributes.SetBackHatchStyle(rhsData.BackHatchStyle);
				if (rhsData.IsAssignedLow(StyleProperties.BackColorBlending))
					Attributes.SetBackColorBlending((ColorBlending)rhsData.FormatFlags[StyleData.ColorBlendingSection]);
				if (rhsData.IsAssignedLow(StyleProperties.BackAlphaLevel))
					Attributes.SetBackAlphaLevel(rhsData.BackAlphaLevel);
				if (rhsData.IsAssignedLow(StyleProperties.BackCustomBrush))
					Attributes.SetBackCustomBrush(rhsData.BackCustomBrush);
				if (rhsData.IsAssignedLow(StyleProperties.BackImage))
					Attributes.SetBackImage(rhsData.BackImage);
				if (rhsData.IsAssignedLow(StyleProperties.BackImageAlignment))
					Attributes.SetBackImageAlignment(rhsData.BackImageAlignment);

				// Background Gradients
				if (rhsData.IsAssignedHigh(StyleProperties.BackGradientStyle))
					Attributes.SetBackGradientStyle(rhsData.BackGradient.Gradient);
				if (rhsData.IsAssignedHigh(StyleProperties.BackGradientStartColor))
					Attributes.SetBackGradientStartColor(rhsData.BackGradient.FirstColor);
				if (rhsData.IsAssignedHigh(StyleProperties.BackGradientMiddleColor))
					Attributes.SetBackGradientMiddleColor(rhsData.BackGradient.SecondColor);
				if (rhsData.IsAssignedHigh(StyleProperties.BackGradientEndColor))
					Attributes.SetBackGradientEndColor(rhsData.BackGradient.ThirdColor);

				// Margins
				if (rhsData.IsAssignedLow(StyleProperties.MarginLeftWidth))
					Attributes.SetMarginLeftWidth(rhsData.MarginLeftWidth);
				if (rhsData.IsAssignedLow(StyleProperties.MarginTopWidth))
					Attributes.SetMarginTopWidth(rhsData.MarginTopWidth);
				if (rhsData.IsAssignedLow(StyleProperties.MarginRightWidth))
					Attributes.SetMarginRightWidth(rhsData.MarginRightWidth);
				if (rhsData.IsAssignedLow(StyleProperties.MarginBottomWidth))
					Attributes.SetMarginBottomWidth(rhsData.MarginBottomWidth);

				// Borders
				if (rhsData.IsAssignedLow(StyleProperties.BorderLeftWidth))
					Attributes.SetBorderLeftWidth(rhsData.BorderLeftWidth);
				if (rhsData.IsAssignedLow(StyleProperties.BorderTopWidth))
					Attributes.SetBorderTopWidth(rhsData.BorderTopWidth);
				if (rhsData.IsAssignedLow(StyleProperties.BorderRightWidth))
					Attributes.SetBorderRightWidth(rhsData.BorderRightWidth);
				if (rhsData.IsAssignedLow(StyleProperties.BorderBottomWidth))
					Attributes.SetBorderBottomWidth(rhsData.BorderBottomWidth);
				if (rhsData.IsAssignedLow(StyleProperties.BorderLeftColor))
					Attributes.SetBorderLeftColor(rhsData.BorderLeftColor);
				if (rhsData.IsAssignedLow(StyleProperties.BorderTopColor))
					Attributes.SetBorderTopColor(rhsData.BorderTopColor);
				if (rhsData.IsAssignedLow(StyleProperties.BorderRightColor))
					Attributes.SetBorderRightColor(rhsData.BorderRightColor);
				if (rhsData.IsAssignedLow(StyleProperties.BorderBottomColor))
					Attributes.SetBorderBottomColor(rhsData.BorderBottomColor);

				// Border Styles
				if (rhsData.IsAssignedHigh(StyleProperties.BorderLeftStyle))
					Attributes.SetBorderLeftStyle(rhsData.BorderLeftStyle);
				if (rhsData.IsAssignedHigh(StyleProperties.BorderTopStyle))
					Attributes.SetBorderTopStyle(rhsData.BorderTopStyle);
				if (rhsData.IsAssignedHigh(StyleProperties.BorderRightStyle))
					Attributes.SetBorderRightStyle(rhsData.BorderRightStyle);
				if (rhsData.IsAssignedHigh(StyleProperties.BorderBottomStyle))
					Attributes.SetBorderBottomStyle(rhsData.BorderBottomStyle);

				// Font
				if (rhsData.IsAssignedLow(StyleProperties.FontName))
					Attributes.SetFontName(rhsData.FontName);
				if (rhsData.IsAssignedLow(StyleProperties.FontSize))
					Attributes.SetFontSize(rhsData.FontSize);
				if (rhsData.IsAssignedLow(StyleProperties.FontBold))
					Attributes.SetFontBold(rhsData.FontBold);
				if (rhsData.IsAssignedLow(StyleProperties.FontItalic))
					Attributes.SetFontItalic(rhsData.FontItalic);
				if (rhsData.IsAssignedLow(StyleProperties.FontUnderline))
					Attributes.SetFontUnderline(rhsData.FontUnderline);
				if (rhsData.IsAssignedLow(StyleProperties.FontStrikeout))
					Attributes.SetFontStrikeout(rhsData.FontStrikeout);
				// This test repeats the one just above and sets the same value again.
				if (rhsData.IsAssignedLow(StyleProperties.FontStrikeout))
					Attributes.SetFontStrikeout(rhsData.FontStrikeout);
				if (rhsData.IsAssignedLow(StyleProperties.FontGdiCharSet))
					Attributes.SetFontGdiCharSet(rhsData.FontGdiCharSet);

				// Get the rest of the properties
				if (rhsData.IsAssignedHigh(StyleProperties.ForeImage))
					Attributes.SetForeImage(rhsData.ForeImage);
				if (rhsData.IsAssignedHigh(StyleProperties.ForeImageAlignment))
					Attributes.SetForeImageAlignment(rhsData.ForeImageAlignment);

				if (rhsData.IsAssignedLow(StyleProperties.FormatType))
					Attributes.SetFormatType(rhsData.FormatType);
				if (rhsData.IsAssignedLow(StyleProperties.FormatTextAlignment))
					Attributes.SetFormatTextAlignment(rhsData.FormatTextAlignment);
				if (rhsData.IsAssignedLow(StyleProperties.FormatTextTrimming))
					Attributes.SetFormatTextTrimming(rhsData.FormatTextTrimming);
				if (rhsData.IsAssignedLow(StyleProperties.FormatCustom))
					Attributes.SetFormatCustom(rhsData.FormatCustom);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatAlignmentCustom))
					Attributes.SetFormatAlignmentCustom(rhsData.FormatAlignmentCustom);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatDbNull))
					Attributes.SetFormatDbNull(rhsData.FormatDbNull);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatTrimStart))
					Attributes.SetFormatTrimStart((TextTrimming)rhsData.FormatFlags[StyleData.TrimStartSection]);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatTrimEnd))
					Attributes.SetFormatTrimEnd((TextTrimming)rhsData.FormatFlags[StyleData.TrimEndSection]);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatTrueText))
					Attributes.SetFormatTrueText(rhsData.FormatTrueText);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatFalseText))
					Attributes.SetFormatFalseText(rhsData.FormatFalseText);
				if (rhsData.IsAssignedHigh(StyleProperties.FormatWordWrap))
					Attributes.SetFormatWordWrap((WordWrapping)rhsData.FormatFlags[StyleData.WordWrapSection]);

				// Rounded Corners
				if (rhsData.IsAssignedHigh(StyleProperties.RadiusX))
					Attributes.SetRadiusX(rhsData.RadiusX);
				if (rhsData.IsAssignedHigh(StyleProperties.RadiusY))
					Attributes.SetRadiusY(rhsData.RadiusY);
				if (rhsData.IsAssignedHigh(StyleProperties.RoundedCorners))
					Attributes.SetRoundedCorners(rhsData.RoundedCorners);
			}
		}
        
		/// <summary>Established a parent/child hierarchical relationship where a parent UiStyle
		/// specifies style attributes that the child UiStyle inherits</summary>
		#region Implementation

		/// <summary>Gets or sets the BaseStyle of the style.</summary>
		[LocalizedDescription("DESC_STYLE_BASESTYLE"), Editor(typeof(StyleNameUITypeEditor), typeof(UITypeEditor)), LocalizedCategory("CAT_OTHER")]
		public UiStyle BaseStyle
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();

				return _baseStyle;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();

				// We need to get rid of circular references. We
				// need to go up the BaseStyle until it's empty.
				for(UiStyle b = value; b != null; b = b.BaseStyle)
				{
					// Get out if one of the baseStyles is "this" UiStyle
					if (this == b)
					{
						throw new UiStyleBaseLoopException(_name);
					}
				}

				// Good, passed all the tests, set it now
				_baseStyle = value;
			}
		}

		/// <summary>Resets the BaseStyle attribute back to the default value of null</summary>
		public void ResetBaseStyle()
		{
			if (Disposed)
				ThrowDisposedException();
			_baseStyle = null;
		}

		/// <summary>Returns whether the BaseStyle should be serialized</summary>
		public bool ShouldSerializeBaseStyle() 
		{
			if (Disposed)
				ThrowDisposedException();
			// The base style is never written by the designer serializer.
			return false;
		}

		#endregion

		/// <summary>The style's forecolor</summary>
		[LocalizedDescription("DESC_STYLE_FORECOLOR"), LocalizedCategory("CAT_FOREGROUND")]
		public Color ForeColor
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();

				return Attributes.ForeColor;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();
                
				// Store the color value first.
				Attributes.ForeColor = value;

				// Let everyone else know.
				Attributes.SetAssignedLow(StyleProperties.ForeColor);
			}
		}

		/// <summary>Reset style's forecolor.</summary>
		public void ResetForeColor()
		{
			if (Disposed)
				ThrowDisposedException();
			Attributes.ClearProperty(StyleProperties.ForeColor);
		}

		/// <summary>Returns whether the ForeColor should be serialized</summary>
		public bool ShouldSerializeForeColor()
		{
			if (Disposed)
				ThrowDisposedException();
			return Attributes.IsAssignedLow(StyleProperties.ForeColor);
		}

		/// <summary>The style's background or based color. </summary>
		[LocalizedCategory("CAT_BACKGROUND"), LocalizedDescription("DESC_STYLE_BACKCOLOR")]
		public Color BackColor
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();

				return Attributes.BackColor;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();
                
				// Store the color value first.
				Attributes.BackColor = value;

				// Let everyone else know.
				Attributes.SetAssignedLow(StyleProperties.BackColor);
			}
		}

		/// <summary>Reset back color.</summary>
		public void ResetBackColor()
		{
			if (Disposed)
				ThrowDisposedException();
			Attributes.ClearProperty(StyleProperties.BackColor);
		}

		/// <summary>Returns whether the BackColor should be serialized</summary>
		public bool ShouldSerializeBackColor()
		{
			if (Disposed)
				ThrowDisposedException();
			return Attributes.IsAssignedLow(StyleProperties.BackColor);
		}


		/// <summary>Background <b>Options</b> which reference many properties this style and in aggregate returned by the BackgroundOptions structure</summary>
		[LocalizedCategory("CAT_BACKGROUND"), LocalizedDescription("DESC_STYLE_BACKOPTIONS"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BackgroundOptions BackOptions
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _backOptionsProp;
			}
		}

		/// <summary>Reset all properties back color's options stored in the BackOptions structure.</summary>
		public void ResetBackOptions()
		{
			if (Disposed)
				ThrowDisposedException();
			
			_backOptionsProp.ResetAlphaLevel();
			_backOptionsProp.ResetBrush();
			_backOptionsProp.ResetColorBlending();
			_backOptionsProp.ResetImage();
			_backOptionsProp.ResetImageAlignment();
			_backOptionsProp.ResetStyle();
		}

		/// <summary>Determines whether a BackOptions member should be serialized.</summary>
		public bool ShouldSerializeBackOptions()
		{
			if (Disposed)
				ThrowDisposedException();

			return 
				_backOptionsProp.ShouldSerializeAlphaLevel() ||
				_backOptionsProp.ShouldSerializeBrush() ||
				_backOptionsProp.ShouldSerializeColorBlending() ||
				_backOptionsProp.ShouldSerializeImage() ||
				_backOptionsProp.ShouldSerializeImageAlignment() ||
				_backOptionsProp.ShouldSerializeStyle();
		}

		/// <summary>Font aggregation of properties and behaviors</summary>
		[LocalizedDescription("DESC_STYLE_FONTDATA"), LocalizedCategory("CAT_TEXT"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(FontDataEditor), typeof(UITypeEditor))]
		public FontData FontData
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();

				return _fontProp;
			}
		}
        
		/// <summary>Reset the font styles options, name and size</summary>
		public void ResetFontData()
		{
			if (Disposed)
				ThrowDisposedException();
			_fontProp.ResetBold();
			_fontProp.ResetItalic();
			_fontProp.ResetName();
			_fontProp.ResetSizeInPoints();
			_fontProp.ResetStrikeout();
			_fontProp.ResetUnderline();
		}

		/// <summary>Returns whether the FontData should be serialized</summary>
		public bool ShouldSerializeFontData()
		{
			if (Disposed)
				ThrowDisposedException();

			return
				_fontProp.ShouldSerializeBold() ||
				_fontProp.ShouldSerializeItalic() ||
				_fontProp.ShouldSerializeName() ||
				_fontProp.ShouldSerializeSizeInPoints() ||
				_fontProp.ShouldSerializeStrikeout() ||
				_fontProp.ShouldSerializeUnderline();
		}

		/// <summary>The style's border thickness</summary>
		[LocalizedDescription("DESC_STYLE_BORDER"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[RefreshProperties(RefreshProperties.All)]
		public BorderInfo Border
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _borderInfoAllProp;
			}
		}

		/// <summary>Resets the Border structure's properties to default values</summary>
		public void ResetBorder()
		{
			if (Disposed)
				ThrowDisposedException();
			_borderInfoAllProp.ResetWidth();
			_borderInfoAllProp.ResetColor();
			_borderInfoAllProp.ResetStyle();
		}



		/// <summary>The style's left border thickness</summary>
		[LocalizedDescription("DESC_STYLE_BORDERLEFT"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BorderInfo BorderLeft
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _borderInfoLeftProp;
			}
		}

		/// <summary>Resets the BorderLeft structure's properties to default values</summary>
		public void ResetBorderLeft()
		{
			if (Disposed)
				ThrowDisposedException();
			_borderInfoLeftProp.ResetWidth();
			_borderInfoLeftProp.ResetColor();
			_borderInfoLeftProp.ResetStyle();
		}

		/// <summary>Returns whether the BorderLeft should be serialized</summary>
		public bool ShouldSerializeBorderLeft()
		{
			if (Disposed)
				ThrowDisposedException();
			return _borderInfoLeftProp.ShouldSerializeWidth() || _borderInfoLeftProp.ShouldSerializeColor() || _borderInfoLeftProp.ShouldSerializeStyle();
		}

		/// <summary>The style's top border thickness</summary>
		[LocalizedDescription("DESC_STYLE_BORDERTOP"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BorderInfo BorderTop
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _borderInfoTopProp;
			}
		}

		/// <summary>Resets the BorderTop structure's properties to default values</summary>
		public void ResetBorderTop()
		{
			if (Disposed)
				ThrowDisposedException();
			_borderInfoTopProp.ResetWidth();
			_borderInfoTopProp.ResetColor();
			_borderInfoTopProp.ResetStyle();
		}

		/// <summary>Returns whether the BorderTop should be serialized</summary>
		public bool ShouldSerializeBorderTop()
		{
			if (Disposed)
				ThrowDisposedException();
			return _borderInfoTopProp.ShouldSerializeWidth() || _borderInfoTopProp.ShouldSerializeColor() || _borderInfoTopProp.ShouldSerializeStyle();
		}

		/// <summary>The style's right border thickness</summary>
		[LocalizedDescription("DESC_STYLE_BORDERRIGHT"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BorderInfo BorderRight
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _borderInfoRightProp;
			}
		}

		/// <summary>Resets the BorderRight structure's properties to default values</summary>
		public void ResetBorderRight()
		{
			if (Disposed)
				ThrowDisposedException();
			_borderInfoRightProp.ResetWidth();
			_borderInfoRightProp.ResetColor();
			_borderInfoRightProp.ResetStyle();
		}

		/// <summary>Returns whether the BorderRight should be serialized</summary>
		public bool ShouldSerializeBorderRight()
		{
			if (Disposed)
				ThrowDisposedException();
			return _borderInfoRightProp.ShouldSerializeWidth() || _borderInfoRightProp.ShouldSerializeColor() || _borderInfoRightProp.ShouldSerializeStyle();
		}

		/// <summary>The style's bottom border thickness</summary>
		[LocalizedDescription("DESC_STYLE_BORDERBOTTOM"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BorderInfo BorderBottom
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _borderInfoBottomProp;
			}
		}

		/// <summary>Resets the BorderBottom structure's properties to default values</summary>
		public void ResetBorderBottom()
		{
			if (Disposed)
				ThrowDisposedException();
			_borderInfoBottomProp.ResetWidth();
			_borderInfoBottomProp.ResetColor();
			_borderInfoBottomProp.ResetStyle();
		}

		/// <summary>Returns whether the BorderBottom should be serialized</summary>
		public bool ShouldSerializeBorderBottom()
		{
			if (Disposed)
				ThrowDisposedException();
			return _borderInfoBottomProp.ShouldSerializeWidth() || _borderInfoBottomProp.ShouldSerializeColor() || 
				_borderInfoBottomProp.ShouldSerializeStyle();
		}

		/// <summary>Rounded corners describes shaping data to effect a rounded rectangle</summary>
		[LocalizedDescription("DESC_STYLE_ROUNDEDCORNERS"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public CornerInfo Corners
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _cornersProp;
			}
		}

		/// <summary>Resets the Corners structure's properties to default values</summary>
		public void ResetCorners()
		{
			if (Disposed)
				ThrowDisposedException();
			_cornersProp.ResetRadiusX();
			_cornersProp.ResetRadiusY();
			_cornersProp.ResetRoundedCorners();
		}

		/// <summary>Returns whether the Corners should be serialized</summary>
		public bool ShouldSerializeCorners()
		{
			if (Disposed)
				ThrowDisposedException();

			return
				_cornersProp.ShouldSerializeRadiusX() ||
				_cornersProp.ShouldSerializeRadiusY() ||
				_cornersProp.ShouldSerializeRoundedCorners();
		}

		/// <summary>The style margins</summary>
		[LocalizedDescription("DESC_STYLE_MARGIN"), LocalizedCategory("CAT_EDGES")]
		public MarginInfo Margin
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _marginInfoAllProp;
			}
		}

		/// <summary>Resets the Margin structure's properties to default values</summary>
		public void ResetMargin()
		{
			if (Disposed)
				ThrowDisposedException();
			_marginInfoAllProp.ResetWidth();
		}

		/// <summary>The left margin for a UiStyle</summary>
		[LocalizedDescription("DESC_STYLE_MARGINLEFT"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MarginInfo MarginLeft
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _marginInfoLeftProp;
			}
		}

		/// <summary>Resets the MarginLeft structure's properties to default values</summary>
		public void ResetMarginLeft()
		{
			if (Disposed)
				ThrowDisposedException();
			_marginInfoLeftProp.ResetWidth();
		}

		/// <summary>Returns whether the MarginLeft should be serialized</summary>
		public bool ShouldSerializeMarginLeft()
		{
			if (Disposed)
				ThrowDisposedException();
			return _marginInfoLeftProp.ShouldSerializeWidth();
		}

		/// <summary>The top margin for a UiStyle</summary>
		[LocalizedDescription("DESC_STYLE_MARGINTOP"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MarginInfo MarginTop
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _marginInfoTopProp;
			}
		}

		/// <summary>Resets the MarginTop structure's properties to default values</summary>
		public void ResetMarginTop()
		{
			if (Disposed)
				ThrowDisposedException();
			_marginInfoTopProp.ResetWidth();
		}

		/// <summary>Returns whether the MarginTop should be serialized</summary>
		public bool ShouldSerializeMarginTop()
		{
			if (Disposed)
				ThrowDisposedException();
			return _marginInfoTopProp.ShouldSerializeWidth();
		}

		/// <summary>The right margin for a UiStyle</summary>
		[LocalizedDescription("DESC_STYLE_MARGINRIGHT"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MarginInfo MarginRight
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _marginInfoRightProp;
			}
		}

		/// <summary>Resets the MarginRight structure's properties to default values</summary>
		public void ResetMarginRight()
		{
			if (Disposed)
				ThrowDisposedException();
			_marginInfoRightProp.ResetWidth();
		}

		/// <summary>Returns whether the MarginRight should be serialized</summary>
		public bool ShouldSerializeMarginRight()
		{
			if (Disposed)
				ThrowDisposedException();
			return _marginInfoRightProp.ShouldSerializeWidth();
		}

		/// <summary>The bottom margin for a UiStyle</summary>
		[LocalizedDescription("DESC_STYLE_MARGINBOTTOM"), LocalizedCategory("CAT_EDGES"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MarginInfo MarginBottom
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return _marginInfoBottomProp;
			}
		}

		/// <summary>Resets the MarginBottom structure's properties to default values</summary>
		public void ResetMarginBottom()
		{
			if (Disposed)
				ThrowDisposedException();
			_marginInfoBottomProp.ResetWidth();
		}

		/// <summary>Returns whether the MarginBottom should be serialized</summary>
		public bool ShouldSerializeMarginBottom()
		{
			if (Disposed)
				ThrowDisposedException();
			return _marginInfoBottomProp.ShouldSerializeWidth();
		}

		/// <summary>The foreground image, not the background image property</summary>
		[LocalizedDescription("DESC_STYLE_IMAGE"), Editor(typeof(System.Drawing.Design.ImageEditor), typeof(UITypeEditor)), LocalizedCategory("CAT_FOREGROUND")]
		public Image Image
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();
				return Attributes.ForeImage;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();
				// The foreground image and its alignment go through setter methods rather than a
				// field write followed by SetAssignedLow, unlike ForeColor and BackColor.
				Attributes.SetForeImage(value);
			}
		}

		/// <summary>Reset the image associated with the UiStyle</summary>
		public void ResetImage()
		{
			if (Disposed)
				ThrowDisposedException();
			Attributes.ClearProperty(StyleProperties.ForeImage);
		}

		/// <summary>Returns whether the Image should be serialized</summary>
		public bool ShouldSerializeImage()
		{
			if (Disposed)
				ThrowDisposedException();
			// ForeImage and its alignment are tracked in the high word of the assigned mask, while
			// ForeColor and BackColor are in the low word.
			return Attributes.IsAssignedHigh(StyleProperties.ForeImage);
		}

		/// <summary>The foreground image <b>alignment</b>, not the background image property</summary>
		[LocalizedCategory("CAT_FOREGROUND"), LocalizedDescription("DESC_STYLE_IMAGEALIGNMENT")]
		public ImageAlignment ImageAlignment
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();	
				return Attributes.ForeImageAlignment;
			}
			set
			{
				if (Disposed)
					ThrowDisposedException();	
				Attributes.SetForeImageAlignment(value);
			}
		}

		/// <summary>Reset the image alignment associated with the foreground image.</summary>
		public void ResetImageAlignment()
		{
			if (Disposed)
				ThrowDisposedException();	
			Attributes.ClearProperty(StyleProperties.ForeImageAlignment);
		}

		/// <summary>Returns whether the ImageAlignment should be serialized</summary>
		public bool ShouldSerializeImageAlignment()
		{
			if (Disposed)
				ThrowDisposedException();	
			return Attributes.IsAssignedHigh(StyleProperties.ForeImageAlignment);
		}

		/// <summary>Reprensents any information associated with formatting text</summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("CAT_TEXT"), LocalizedDescription("DESC_STYLE_TEXTFORMAT")]
		public FormatInfo TextFormat
		{
			get
			{
				if (Disposed)
					ThrowDisposedException();	
				return _textFormatProp;
			}
		}

		/// <summary>Resets all of the Format structures properties to default values</summary>
		public void ResetTextFormat()
		{
			if (Disposed)
				ThrowDisposedException();	
			_textFormatProp.ResetCustomFormat();
			_textFormatProp.ResetFalseText();
			_textFormatProp.ResetNullText();
			_textFormatProp.ResetTextAlignment();
			_textFormatProp.ResetTextTrimming();
			_textFormatProp.ResetTrimEnd();
			_textFormatProp.ResetTrimStart();
			_textFormatProp.ResetTrueText();
			_textFormatProp.ResetType();
			_textFormatProp.ResetWordWrap();
		}

		/// <summary>Determines whether a TextFormat member should be serialized</summary>
		public bool ShouldSerializeTextFormat()
		{
			if (Disposed)
				ThrowDisposedException();

			return 
				_textFormatProp.ShouldSerializeCustomFormat() ||
				_textFormatProp.ShouldSerializeFalseText() ||
				_textFormatProp.ShouldSerializeNullText() ||
				_textFormatProp.ShouldSerializeTextAlignment() ||
				_textFormatProp.ShouldSerializeTextTrimming() ||
				_textFormatProp.ShouldSerializeTrimEnd() ||
				_textFormatProp.ShouldSerializeTrimStart() ||
				_textFormatProp.ShouldSerializeTrueText() ||
				_textFormatProp.ShouldSerializeType() ||
				_textFormatProp.ShouldSerializeWordWrap();
		}

		#endregion

		#region Methods

		/// <summary>Returns a new UiStyle that is a <b>deep copy</b> of this UiStyle.</summary>
		[LocalizedDescription("DESC_STYLE_CLONE")]
		public object Clone()
		{
			if (Disposed)
				ThrowDisposedException();

			UiStyle clone = new UiStyle();
			// The constructor's Reset made a StyleData that is discarded here without Dispose
			// before the cloned data replaces it; the back pointer is then repointed so the
			// clone's data reports to the clone.
			clone.Attributes = Attributes.Clone() as StyleData;
			clone.Attributes.StyleOwner = clone;
			// The sub-object wrappers are rebuilt so they wrap the clone's own data rather than
			// the source's.
			clone.InitSubObjects();

			// Copy the style manager reference.
			clone.OwnerManager = OwnerManager;

			// The base reference.
			clone._baseStyle = _baseStyle;

			// It's possible for us to clone a style that is doing a update/begin.
			// Most likely, this would be an error or be done on accident, but
			// anyway, it should be reset to 0.
			clone._beginEndUpdateCnt = 0;

			// Checks the tag and tries to ICloneable
			if (_tag != null)
			{
				// It is cloneable if it supports the ICloneable interface
				ICloneable cloneable = _tag as ICloneable;
				if (cloneable != null)
					clone._tag = cloneable.Clone();
			}

			// OK, return the new clone UiStyle after all this hard work!
			return clone;
		}

		#endregion

		#region Event Raisers

		/// <summary>Event fired when any properties of a UiStyle have changed</summary>
		[Browsable(false)]
		[LocalizedDescription("DESC_STYLE_CHANGED")]
		public event UiStyleChangedEventHandler Changed
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				_changed += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				_changed -= value;
			}
		}

		/// <summary>
		/// Raises the Changed event.
		/// </summary>
		protected virtual void OnChanged(UiStyleChangedEventArgs e)
		{
			if (Disposed)
				ThrowDisposedException();
			// Do the event dance first.
			if (_changed != null)
				_changed(this, e);
		}

		/// <summary>
		/// Raise the changed event.
		/// </summary>
		internal void NotifyChanged(StyleProperties changedProperties)
		{
			if (HasEventSubscriptions(UiStyleEvents.StyleChanged))
			{
				UiStyleChangedEventArgs evnt = new UiStyleChangedEventArgs(this, changedProperties);
				OnChanged(evnt);
			}
		}

		/// <summary>Event fired when the Name property is changing</summary>
		/// <remarks>The UiStyleManager keeps track of styles by name in a Hashtable so we need to fire an event to let all of the UiStyleManager objects know
		/// if the name has changed. <b>The EventHandler CAN CANCEL the change.</b></remarks>
		[Browsable(false)]
		[LocalizedDescription("DESC_STYLE_NAMECHANGING")]
		public event UiStyleNameChangeEventHandler NameChanging
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				_nameChanging += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				_nameChanging -= value;
			}
		}

		/// <summary>Raise the UiStyleNameChanging event.</summary>
		protected virtual void OnNameChanging(UiStyleNameEventArgs e)
		{
			if (Disposed)
				ThrowDisposedException();
			// Do the event dance first.
			if (_nameChanging != null)
				_nameChanging(this, e);
		}

		/// <summary>Raise the name changing event.</summary>
		private bool RaiseNameChangingEvent(string newName)
		{
			if (HasEventSubscriptions(UiStyleEvents.StyleNameChanging))
			{
				// Create the event args
				UiStyleNameEventArgs e = new UiStyleNameEventArgs(this);
				
				// Assume pass initially.
				e.CancelNameChange = false;
				e.OldName = _name;
				e.NewName = newName;

				// This causes any event handlers that are attached
				// to the event to get called.
				OnNameChanging(e);

				// Check if it is cancelled by the event handler.
				return e.CancelNameChange;
			}
			// No handler ran, so the change is never treated as cancelled.
			return false;
		}

		/// <summary>Event fired when the name of the UiStyle is changed</summary>
		[LocalizedDescription("DESC_STYLE_NAMECHANGED"), Browsable(false)]
		public event UiStyleNameChangeEventHandler NameChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				_nameChanged += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				_nameChanged -= value;
			}
		}

		/// <summary>Raise the UiStyleNameChanged event.</summary>
		protected virtual void OnNameChanged(UiStyleNameEventArgs e)
		{
			if (Disposed)
				ThrowDisposedException();
			// Do the event dance first.
			if (_nameChanged != null)
				_nameChanged(this, e);
		}

		/// <summary>Raise the name changed event.</summary>
		private void RaiseNameChangedEvent(string oldName)
		{
			if (HasEventSubscriptions(UiStyleEvents.StyleNameChanged))
			{
				// Create the event args
				UiStyleNameEventArgs e = new UiStyleNameEventArgs(this);
				e.CancelNameChange = false;
				e.OldName = oldName;
				e.NewName = _name;

				// This causes any event handlers that are attached
				// to the event to get called.
				OnNameChanged(e);
			}
		}

		/// <summary>Conditional event firing.</summary>
		private bool HasEventSubscriptions(UiStyleEvents eventId)
		{
			// While any BeginUpdate is outstanding, every event is suppressed here, including the
			// name events. With no owning manager, events always fire when the count is zero; with
			// a manager, it must not be frozen and must enable every bit of the requested event.
			if (0 == _beginEndUpdateCnt)
			{
				// EnabledEvents is a flag mask; all the bits of eventId must be set for the event
				// to fire.
				if ((OwnerManager == null) || (!OwnerManager.EventsFreezed && ((OwnerManager.EnabledEvents & eventId) == eventId)))
				{
					return true;    // Fire events.
				}
			}
			return false;
		}

		/// <summary>Returns a string representation of the control.</summary>
		[LocalizedDescription("DESC_STYLE_TOSTRING")]
		public override string ToString()
		{
			if (Disposed)
				ThrowDisposedException();
			return _name;
		}
		#endregion

		#region Implementation

		/// <summary>Colors or blend two given color parameters using a {@link ColorBlending} argument</summary>
		/// <remarks>
		/// <para> Colors of the style can be blended together. <b>ColorBlending</b> does not do anti-aliasing
		/// when blending. </para>
		/// <para> For those not familiar with transparency and alpha blending, blending is the process of taking a color and
		/// adding it to another color. As a simple illustration, you can think of light. Shine a red light and a
		/// green light on a wall, where they overlap you will get yellow. The same thing applies to styles. </para>
		/// </remarks>
		private Color BlendColor(ColorBlending blendingCommand, Color baseColor, Color otherColor)
		{
			Color blended = baseColor;

			// If colorBlending is off or the baseColor argument is NotToBlendColor
			// style colors are not to be blended.
			if ((blendingCommand == ColorBlending.None) || (baseColor == UiStyle.NotToBlendColor))
				blended = otherColor;
			else
			{
				// Strictly speaking blend the guy and the background colors
				byte r = (byte)((baseColor.R + otherColor.R) / 2);
				byte g = (byte)((baseColor.G + otherColor.G) / 2);
				byte b = (byte)((baseColor.B + otherColor.B) / 2);
				blended = Color.FromArgb(r, g, b);
			}
			return blended;
		}
		#endregion

		#region Private Methods
		
		/// <summary>Destroy the the Tag (user-defined object), but <i>only</i> if it's <i>IDisposable</i> object.</summary>
		/// <remarks>
		/// This user-settable control data member can be an object of any type. If it is an instance 
		/// of an <i>IDisposable object</i> then this method will <b>Destroy it</b>.
		/// </remarks>
		private void DisposeTag()
		{
			if (_tag != null)
			{
				// Is this an IDisposable object?
				IDisposable idisposable = _tag as IDisposable;
				if (idisposable != null)
					idisposable.Dispose();
				
				// Clean up anyway.
				_tag = null;
			}
		}

		/// <summary>Initialize the SubObjects</summary>
		private void InitSubObjects()
		{
			// FontData wraps the data object, while the other wrappers take the style itself, so
			// FontData holds the StyleData current at creation and must be rebuilt whenever
			// Attributes is replaced.
			_fontProp = new FontData(Attributes);
			_borderInfoAllProp = new BorderInfo(this, Borders.All);
			_borderInfoLeftProp = new BorderInfo(this, Borders.Left);
			_borderInfoTopProp = new BorderInfo(this, Borders.Top);
			_borderInfoRightProp = new BorderInfo(this, Borders.Right);
			_borderInfoBottomProp = new BorderInfo(this, Borders.Bottom);
			_cornersProp = new CornerInfo(this);
			_marginInfoAllProp = new MarginInfo(this, Borders.All);
			_marginInfoLeftProp = new MarginInfo(this, Borders.Left);
			_marginInfoTopProp = new MarginInfo(this, Borders.Top);
			_marginInfoRightProp = new MarginInfo(this, Borders.Right);
			_marginInfoBottomProp = new MarginInfo(this, Borders.Bottom);
			_backOptionsProp = new BackgroundOptions(this);
			_textFormatProp = new FormatInfo(this);
		}

		#endregion

		#region XML

		/// <summary>Acquires the XML in string representation.</summary>
		/// <remarks>
		/// In general, the string return by this is suitable for loading back into 
		/// the UiStyle object. 
		/// </remarks>
		/// <example>
		/// 
		/// 	// Get XML string
		///		String uiStyleString = uiStyle.ToXml();
		/// 
		/// 	// Load xml string back to validate
		///		uiStyle.FromXml(uiStyleString);
		///	
		/// </example>
		[LocalizedDescription("DESC_STYLE_TOXML")]
		public string ToXml()
		{
			if (Disposed)
				ThrowDisposedException();

			System.Text.StringBuilder sb = new System.Text.StringBuilder(512);
			StringWriter swriter = new StringWriter(sb);
			UiXmlWriter writer = new UiXmlWriter(swriter);
			writer.Formatting = System.Xml.Formatting.None;
			writer.Namespaces = false;

			writer.WriteStartElement("UiStyle");
			// The name is passed through EncodeName so any character not allowed in an XML name is
			// escaped; FromXml decodes it again.
			writer.WriteAttributeString("Name", System.Xml.XmlConvert.EncodeName(_name));

			// Write out the changed attributes only
			if (Attributes.HasInherited())
				writer.WriteRaw(Attributes.ToXml());

			// Finish element
			writer.WriteEndElement();

			// Finish the string.
			writer.Flush();
			
			// Formatting is off and namespaces are disabled, so the output is a single line with
			// no namespace declarations.
			return sb.ToString();
		}

		/// <summary>De-serializes from the an xml string and apply properties.</summary>
		/// <example>
		/// Loading the serialized xml string back into the UiStyle object. The following code
		/// contains an XML string received from the Toxml() api. This api may be useful for a variety
		/// of reasons such as, configuration, loading serialized data, etc.
		/// <code>
		/// 
		///		// Load xml string back to validate
		///		uiStyle.FromXml("&lt;UiStyle Name='Style_FixedNonAbsoluteValues1'&gt;" + 
		///			"&lt;Data ForeColor='255,0,0,0' ForeColor_Absolute='0' BackColor='255,255,255,255' " + 
		///			"BackColor_Absolute='0' BackFillStyle='Solid' BackFillStyle_Absolute='0' " + 
		///			"Image='&amp;x0A;    iVBORw0KGgoAAAANSUhEUgAAACAAAAAgCAYAAABzenr0AAAAAXNSR0IArs4c6QAAARlJREFUWEdj" + 
		///			"ZGBgYAQyTwKxDgNDIRD/B+JiIP7EAA1UQPFvII5D1yLIWgHEJkBcD8SmQCwKxDtAvBqIfzNQAEwANAB" + 
		///			"kQSAwBeJXQHweqg8GQoF4FxAbocYVA/FHdElssAeIPQCwIxHqAW4slBkMgLgDiu0DMgk1MMRBPB+IIIP" +
		///			"4MhMVko0aBRAA==' Image_Absolute='0' ImageAlignment='MiddleCenter' " + 
		///			"ImageAlignment_Absolute='0' TextFormat_Type='General' TextFormat_Custom='' " + 
		///			"TextFormat_AlignmentCustom='Near,Near' TextFormat_TextAlignment='Near' " + 
		///			"TextFormat_TextTrimming='None' TextFormat_TrimStart='0' TextFormat_TrimEnd='0' " + 
		///			"TextFormat_WordWrap='1' TextFormat_DbNull='()' TextFormat_TrueText='true' " +
		///			"TextFormat_FalseText='false' BorderLeftWidth='1' BackGradientStyle='Total' " +
		///			"BackGradientStyle_Absolute='0' BackGradientStartColor='255,0,0,0' " + 
		///			"BackGradientMiddleColor='255,0,0,0' BackGradientEndColor='255,0,0,0' " +
		///			"BorderLeftWidth_Absolute='0' BorderTopWidth='0' BorderTopWidth_Absolute='1' " +
		///			"BorderRightWidth='1' BorderRightWidth_Absolute='0' BorderBottomWidth='0' " + 
		///			"BorderBottomWidth_Absolute='1' BorderLeftColor='255,0,0,0' " +
		///			"BorderLeftColor_Absolute='0' BorderTopColor='255,0,0,0' BorderTopColor_Absolute='0' " + 
		///			"BorderRightColor='255,0,0,0' BorderRightColor_Absolute='0' BorderBottomColor='0' " + 
		///			"BorderBottomColor_Absolute='1' BorderLeftStyle='Solid' " + 
		///			"BorderLeftStyle_Absolute='0' BorderTopStyle='Solid' BorderTopStyle_Absolute='0' " + 
		///			"BorderRightStyle='1' BorderRightStyle_Absolute='0' BorderBottomStyle='0' " + 
		///			"BorderBottomStyle_Absolute='1' FontName='Tahoma' FontName_Absolute='1' " +
		///			"FontSize='10' FontSize_Absolute='0' FontBold='0' FontBold_Absolute='1' " + 
		///			"FontItalic='0' FontItalic_Absolute='1' FontUnderline='0' " + 
		///			"FontUnderline_Absolute='1' FontStrikeout='0' FontStrikeout_Absolute='1' " + 
		///			"FontGdiCharSet='1' FontGdiCharSet_Absolute='1' RadiusX='0' RadiusX_Absolute='0' " + 
		///			"RadiusY='0' RadiusY_Absolute='0' RoundedCorners='0' RoundedCorners_Absolute='0' " + 
		///			"MarginLeftWidth='5' MarginLeftWidth_Absolute='0' MarginRightWidth='5' " + 
		///			"MarginRightWidth_Absolute='0' MarginTopWidth='5' MarginTopWidth_Absolute='0' " + 
		///			"MarginBottomWidth='5' MarginBottomWidth_Absolute='0' FormatType='General' " + 
		///			"FormatType_Absolute='0' TextFormat_TextAlignment_Absolute='1' " + 
		///			"TextFormat_TextTrimming_Absolute='1' TextFormat_Custom_Absolute='1' " + 
		///			"TextFormat_AlignmentCustom_Absolute='0' TextFormat_AlignmentCustom='N;N' " + 
		///			"TextFormat_TrimStart_Absolute='0' TextFormat_TrimEnd_Absolute='0' " +
		///			"TextFormat_WordWrap_Absolute='1' TextFormat_TrueText_Absolute='0' " + 
		///			"TextFormat_DbNull_Absolute='1' TextFormat_FalseText_Absolute='1' />&lt;/UiStyle&gt;");
		///	
		///	</code>
		///	</example>
		[LocalizedDescription("DESC_STYLE_FROMXML")]
		public void FromXml(string xmlString)
		{
			if (Disposed)
				ThrowDisposedException();

			// A null or empty string does nothing and raises no event.
			if (xmlString != null && xmlString.Length > 0)
			{
				StringReader sreader = new StringReader(xmlString);
				UiXmlReader reader = new UiXmlReader(sreader);
				try
				{
					// BeginUpdate and EndUpdate bracket the load so one Changed with All fires at
					// the end, and EndUpdate in finally keeps the counter balanced even when
					// parsing throws.
					BeginUpdate();
					string elementText = "";

					// Read the stream are apply info!
					while(reader.Read())
					{
						// Switch by the first item
						switch(reader.NodeType)
						{
							case System.Xml.XmlNodeType.Element:
								ReadElement(reader);
								break;
							case System.Xml.XmlNodeType.Text:
								ReadText(reader, ref elementText);
								break;
							case System.Xml.XmlNodeType.EndElement:
								ReadEndElement(reader, elementText);
								break;
							
							// Unhandled.
							default:
								break;
						}
					}
				}
				finally
				{
					EndUpdate();
					if (reader != null)
					{
						reader.Close();
					}
				}
			}
		}
		#endregion
		#region Saving / Loading Helper Methods

		/// <summary>Reads the StartElement.</summary>
		private void ReadElement(UiXmlReader reader)
		{
			if (reader.Name == "UiStyle")
			{
				string name = System.Xml.XmlConvert.DecodeName(reader.GetAttribute("Name"));
				// The name is assigned to the field directly, bypassing the Name setter, so no
				// NameChanging or NameChanged event fires and no manager hears of it.
				_name = name;
			}
			if (reader.Name == "Data")
			{
				// Pass to the style data
				Attributes.FromXml(reader.ReadOuterXml());

				// Update the enums (refresh) the formatted enums
				if (_textFormatProp != null)
					_textFormatProp.UpdateAlignmentCustomFromData();
			}
		}

		/// <summary>Reads the EndElement.</summary>
		private void ReadEndElement(UiXmlReader reader, string elementText)
		{
		}

		/// <summary>Reads the Text</summary>
		private void ReadText(UiXmlReader reader, ref string elementText)
		{
			elementText = reader.Value;
		}
		#endregion

		private void ThrowDisposedException()
		{
			throw new ObjectDisposedException(GetType().ToString());
		}

		/// <summary>Compares the style data of two styles.</summary>
		/// <remarks>If <b>anything</b> changes on the style the styles are not equal.</remarks>
		public override bool Equals(object style)
		{
			if (style != null)
			{
				if (style is UiStyle)
				{
					UiStyle lhs = (UiStyle)style;
					// Equality compares attribute data only; name, tag, base style and manager are
					// ignored. GetHashCode stays the base one, so two equal styles may hash
					// differently.
					return Attributes.Equals(lhs.Attributes);
				}
			}
			return false;
		}

		/// <summary>Retrieve the hashcode of the style</summary>
		public override int GetHashCode()
		{
			return base.GetHashCode ();
		}


		/// <summary>
		/// <para>If BackColor is UiStyle.NotToBlendColor, then blending will not occur.</para>
		/// </summary>
		public static Color NotToBlendColor = Color.White;
	}
}
