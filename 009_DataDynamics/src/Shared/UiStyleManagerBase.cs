/*
 * Keeps a named collection of UiStyle objects for a component: it owns one UiStyles collection,
 * re-raises that collection's cleared, loaded and disposing events with itself as sender, and
 * marks each stored style with itself as owner. Name lookups fall back to a Parent manager. The
 * first predefinedCount entries, filled by a derived class through InitStylesCollection and
 * AddPredefinedStyles, cannot be removed. The styles round-trip as XML through strings, streams or
 * files. UiStyleInfo reads a style's attributes to compute border and content offsets and shrink
 * rectangles to the content area, and small event-argument and helper types support both.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Text;
using System.Drawing;
using System.ComponentModel;
using System.Collections;

using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	#region Internal helpers
	/// <summary>
	/// Holds one gradient kind and up to three colors; Clone goes through the copy constructor, so
	/// the new instance gets the same four field values.
	/// </summary>
	internal class GradientSettings : ICloneable
	{
		public GradientStyle		Gradient;
		public System.Drawing.Color	FirstColor;
		public System.Drawing.Color	SecondColor;
		public System.Drawing.Color	ThirdColor;

		/// <summary>
		/// A fresh instance means no gradient, with every color set to Color.Empty.
		/// </summary>
		public GradientSettings()
		{
			Gradient	= GradientStyle.None;
			FirstColor	= System.Drawing.Color.Empty;
			SecondColor	= System.Drawing.Color.Empty;
			ThirdColor	= System.Drawing.Color.Empty;
		}
		public GradientSettings(GradientSettings rhs)
		{
			Gradient	= rhs.Gradient;
			FirstColor	= rhs.FirstColor;
			SecondColor	= rhs.SecondColor;
			ThirdColor	= rhs.ThirdColor;
		}

		#region ICloneable Members

		public object Clone ()
		{
			return new GradientSettings (this);
		}

		#endregion
	}

	/// <summary>
	/// A struct pairing a name with a 64-bit mask, so assignments copy both values.
	/// </summary>
	internal struct NamedBitMask
	{
		public string	Name;
		public long		BitMask;

		public NamedBitMask(string name, long bitMask)
		{
			Name	= name;
			BitMask	= bitMask;
		}
	}

	#endregion

	#region UiStyleEventArgs public part
    /// <summary>
    /// The constructor is internal, so only this assembly creates these arguments; the style they
    /// carry is read-only.
    /// </summary>
    public class UiStyleEventArgs : EventArgs
    {
        private UiStyle style;

        internal UiStyleEventArgs(UiStyle style)
        {
            this.style = style;
		}

        public UiStyle Style
        {
            get { return style; }
        }
    }

    public class UiStyleChangedEventArgs : UiStyleEventArgs
	{
		private StyleProperties changedProperties;

		internal UiStyleChangedEventArgs(UiStyle style, StyleProperties changedProperties) : base (style)
        {
			this.changedProperties = changedProperties;
		}

		/// <summary>
		/// Unlike Style, the changed-property set can be replaced by a handler after the arguments
		/// are built.
		/// </summary>
		public StyleProperties	ChangedProperties
		{
			get	{ return changedProperties; }
			set	{ changedProperties = value; }
		}
	}

    /// <summary>
    /// The fields are plain public fields that any handler may change; the constructor sets only
    /// the style, leaving the flag false and both names null until the raising code fills them.
    /// </summary>
    public class UiStyleNameEventArgs : UiStyleEventArgs
    {
        public bool CancelNameChange;
        public string OldName;
        public string NewName;

        internal UiStyleNameEventArgs(UiStyle style) : base(style) { }
    }
    #endregion

    #region UiStyleInfo
    [LocalizedDescription("DESC_UISTYLEINFO")]
    public sealed class UiStyleInfo
	{
        private UiStyle queriedStyle;
        /// <summary>
        /// Cached from the style's Attributes when QueriedStyle is assigned; it stays null while no
        /// style is set.
        /// </summary>
        private StyleData styleData;

		[LocalizedDescription("DESC_UISTYLEINFO_CTR1")]
		public UiStyleInfo ()
		{
            // With no style, styleData is null, so every offset property and both rectangle
            // methods throw NullReferenceException until QueriedStyle is assigned.
            QueriedStyle = null;
		}
		/// <summary>
		/// UiStyleInfo constructor.
		/// </summary>
		/// <param name="style">UiStyle (component) for exploring by UiStyleInfo object. </param>
		[LocalizedDescription("DESC_UISTYLEINFO_CTR2")]
		public UiStyleInfo (UiStyle style)
		{
			QueriedStyle = style;
		}
         /// <summary>
        /// Sets or gets UiStyle which parameters will be explored by UiStyleInfo.
        /// </summary>
        [LocalizedDescription("DESC_UISTYLEINFO_QUERIEDSTYLE")]
		public UiStyle QueriedStyle
        {
            get { return queriedStyle; }
            set
            {
                // The attribute object is fetched once here, so the offsets use whatever
                // Attributes returned at assignment time.
                queriedStyle = value;
                if (queriedStyle != null)
                    styleData = queriedStyle.Attributes;
                else styleData = null;
            }
        }

		/// <summary>
		/// Gets the current left border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETLEFT")]
	    public int BorderOffsetLeft 
			{
				// A side with style None contributes nothing, whatever its width; for example
				// Solid with width 3 gives 3, and None with width 3 gives 0.
				get { return (styleData.BorderLeftStyle == BorderStyle.None) ? 0 : styleData.BorderLeftWidth; }
			}

		/// <summary>
		/// Gets the current extended left border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETLEFTEX")]
		public int BorderOffsetLeftEx 
			{
			    // Double, Dashed and Dotted also count as zero here, so a Dashed border of width 2
			    // gives 2 from BorderOffsetLeft but 0 from this property.
			    get { return (styleData.BorderLeftStyle == BorderStyle.None || styleData.BorderLeftStyle == BorderStyle.Double || styleData.BorderLeftStyle == BorderStyle.Dashed || styleData.BorderLeftStyle == BorderStyle.Dotted) ? 0 : styleData.BorderLeftWidth; }
		    }

		/// <summary>
		/// Gets the current top border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETTOP")]
		public int BorderOffsetTop 
			{
				// Same rule as the left side, applied to the top border.
				get { return (styleData.BorderTopStyle == BorderStyle.None) ? 0 : styleData.BorderTopWidth; }
			}

		/// <summary>
		/// Gets the current extended top border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETTOPEX")]
		public int BorderOffsetTopEx 
			{
				// Same extended rule as the left side, applied to the top border.
				get { return (styleData.BorderTopStyle == BorderStyle.None || styleData.BorderTopStyle == BorderStyle.Double || styleData.BorderTopStyle == BorderStyle.Dashed || styleData.BorderTopStyle == BorderStyle.Dotted) ? 0 : styleData.BorderTopWidth; }
			}

		/// <summary>
		/// Gets the current right border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETRIGHT")]
		public int BorderOffsetRight 
			{
				// Same rule as the left side, applied to the right border.
				get { return (styleData.BorderRightStyle == BorderStyle.None) ? 0 : styleData.BorderRightWidth; }
			}

		/// <summary>
		/// Gets the current extended right border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETRIGHTEX")]
		public int BorderOffsetRightEx 
			{
				// Same extended rule as the left side, applied to the right border.
				get { return (styleData.BorderRightStyle == BorderStyle.None || styleData.BorderRightStyle == BorderStyle.Double || styleData.BorderRightStyle == BorderStyle.Dashed || styleData.BorderRightStyle == BorderStyle.Dotted) ? 0 : styleData.BorderRightWidth; }
			}

		/// <summary>
		/// Gets the current bottom border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETBOTTOM")]
		public int BorderOffsetBottom 
			{
				// Same rule as the left side, applied to the bottom border.
				get { return (styleData.BorderBottomStyle == BorderStyle.None) ? 0 : styleData.BorderBottomWidth; }
			}

		/// <summary>
		/// Gets the current extended bottom border offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_BORDEROFFSETBOTTOMEX")]
		public int BorderOffsetBottomEx 
			{
				// Same extended rule as the left side, applied to the bottom border.
				get { return (styleData.BorderBottomStyle == BorderStyle.None || styleData.BorderBottomStyle == BorderStyle.Double || styleData.BorderBottomStyle == BorderStyle.Dashed || styleData.BorderBottomStyle == BorderStyle.Dotted) ? 0 : styleData.BorderBottomWidth; }
			}

		/// <summary>
		/// Gets the current left content offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_OFFSETLEFT")]
		public int ContentOffsetLeft 
			{
				// Margin plus the plain border offset (not the Ex form); for example, margin 4 and
				// a Solid border of width 2 give 6.
				get { return styleData.MarginLeftWidth + BorderOffsetLeft; }
			}

		/// <summary>
		/// Gets the current top content offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_OFFSETTOP")]
		public int ContentOffsetTop 
			{
				// Top margin plus the plain top border offset.
				get { return styleData.MarginTopWidth + BorderOffsetTop; }
			}

		/// <summary>
		/// Gets the current right content offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_OFFSETRIGHT")]
		public int ContentOffsetRight 
			{
				// Right margin plus the plain right border offset.
				get { return styleData.MarginRightWidth + BorderOffsetRight; }
			}

		/// <summary>
		/// Gets the current bottom content offset.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_OFFSETBOTTOM")]
		public int ContentOffsetBottom 
			{
				// Bottom margin plus the plain bottom border offset.
				get { return styleData.MarginBottomWidth + BorderOffsetBottom; }
			}

		/// <summary>
		/// Returns a Rectangle object that can contain content according to the current content offsets.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_GETCONTENTRECTANGLE")]
		public Rectangle GetContentRectangle (Rectangle rc)
			{
				// Left and top offsets move the origin and shrink the size; right and bottom only
				// shrink it. Offsets 6, 3, 6, 3 turn (10,10,100,50) into (16,13,88,44). Nothing is
				// clamped, so a size can go negative when the offsets exceed it.
				Rectangle rcRet = new Rectangle (rc.X, rc.Y, rc.Width, rc.Height);
				int nOffset = ContentOffsetLeft;
				rcRet.X += nOffset;
				rcRet.Width -= nOffset;
				nOffset = ContentOffsetTop;
				rcRet.Y += nOffset;
				rcRet.Height -= nOffset;
				nOffset = ContentOffsetRight;
				rcRet.Width -= nOffset;
				nOffset = ContentOffsetBottom;
				rcRet.Height -= nOffset;
				return rcRet;
				}

		/// <summary>
		/// Updates the content rectangle fixing the given rectangle according to the content offsets of the current UiStyle object.
		/// </summary>
		[LocalizedDescription("DESC_UISTYLEINFO_UPDATECONTENTRECTANGLE")]
		public void UpdateContentRectangle (ref Rectangle rc)
			{
				// Same arithmetic as GetContentRectangle, applied in place to the caller's
				// rectangle through the ref parameter.
				int nOffset = ContentOffsetLeft;
				rc.X		+= nOffset;
				rc.Width	-= nOffset;
				nOffset = ContentOffsetTop;
				rc.Y		+= nOffset;
				rc.Height	-= nOffset;
				nOffset = ContentOffsetRight;
				rc.Width	-= nOffset;
				nOffset = ContentOffsetBottom;
				rc.Height	-= nOffset;
				}
	}
    #endregion

    /// <summary>
    /// Hidden from the toolbox; the designer is named by a type string, so it is resolved at design
    /// time rather than by a compile-time reference.
    /// </summary>
    [ToolboxItem(false)]
    [LocalizedDescription("DESC_STYLEMANBASE")]
    [Designer("DataDynamics.Shared.UiStyleManagerDesigner")]
    public class UiStyleManagerBase : Component, IEnumerable, IXMLable
	{
        /// <summary>
        /// Backing delegates for the public events, which use explicit add and remove accessors.
        /// </summary>
        private EventHandler				stylesChanged;
        private EventHandler				stylesCleared;
        private EventHandler				stylesLoaded;
        private UiStyleEventHandler			styleDisposing;
        private EventHandler				flatStyleChanged;

        /// <summary>
        /// Consulted only by the string indexer, and through it by Subscribe and Unsubscribe, so a
        /// chain of managers resolves names child first.
        /// </summary>
        private UiStyleManagerBase			parent; 
        private UiFlatStyle					flatStyle;

        private UiStyles					styles;
        /// <summary>
        /// While set, RaiseFlatStyleChanged does nothing; RaiseStylesChanged and the forwarded
        /// collection events ignore it.
        /// </summary>
        private bool						eventsFreezed;
        private StringResources				resources;
        /// <summary>
        /// Count of leading entries in styles treated as predefined; IsPredefined protects indexes
        /// below it from removal.
        /// </summary>
        private int							predefinedCount;
        /// <summary>
        /// Starts as All; the setter only stores the value and raises nothing.
        /// </summary>
        private UiStyleEvents				enabledEvents;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public UiStyleManagerBase ()
		{
            // ResetFlatStyle assigns System only if the field differs. No handler can be attached
            // yet, but a derived override of OnFlatStyleChanged would run before the derived
            // constructor body.
            enabledEvents = UiStyleEvents.All;
            parent = null;
            eventsFreezed = false;
            ResetFlatStyle();
            resources = new StringResources();
            // SetStyles finds no previous collection to release here, so it only hooks the new
            // one; predefinedCount stays 0, so no style is protected until InitStylesCollection
            // runs.
            SetStyles(new UiStyles());
        }

		/// <summary>
		/// Overridden finalize.
		/// </summary>
		~UiStyleManagerBase ()
			{
				// With false, Dispose skips ReleaseStyles, so finalization never touches the
				// styles collection.
				Dispose (false);
			}
		
		#region Dispose

		/// <summary>
		/// Overriden Dispose routine.
		/// Releases the styles collection and removes the event subscriptions to it.
		/// </summary>
		protected override void Dispose (bool disposing)
			{
				// After a disposing call the collection is disposed and the field is null, so
				// members that dereference styles, such as Contains, Add or FromXml, throw
				// afterwards.
				if (disposing)
				{
					// Releases wrapped resources.
					ReleaseStyles ();
				}

				// Default resources.
				base.Dispose (disposing);
			}

		#endregion

		#region Public properties

		/// <summary>
		/// Gets or sets the parent of the current UiStyleManager object.
		/// </summary>
		[Browsable (false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("DESC_STYLEMANBASE_PARENT")]
		public UiStyleManagerBase Parent
			{
				get { return parent; }
				// Assigning the parent raises no event.
				set { parent = value; }
			}

		[LocalizedDescription("DESC_STYLEMANBASE_FLATSTYLE")]
        [LocalizedCategory("CAT_OTHER")]
        public UiFlatStyle FlatStyle 
			{
				get { return flatStyle; }
				set
				{ 
					// Raises FlatStyleChanged only on a real change, and RaiseFlatStyleChanged
					// then drops it if events are frozen.
					if (flatStyle != value)
					{
						flatStyle = value;
						RaiseFlatStyleChanged ();
					}
				}
			}

        /// <summary>
        /// Follows the designer's Reset naming pattern for FlatStyle, restoring System and raising
        /// the change only if the value differed.
        /// </summary>
        public void ResetFlatStyle()
		{
			if (flatStyle != UiFlatStyle.System)
			{
				flatStyle = UiFlatStyle.System;
				RaiseFlatStyleChanged();
			}
		}

        [Browsable(false)]
        [LocalizedCategory("CAT_OTHER")]
        [LocalizedDescription("DESC_STYLEMANBASE_ENABLEDEVENTS")]
        public UiStyleEvents EnabledEvents
        {
            get { return enabledEvents; }
            set { enabledEvents = value; }
        }

        [Browsable(false)]
        [XmlIgnore]
        [TypeConverter(typeof(UiStylesTypeConverter))]
        [LocalizedDescription("DESC_STYLEMANBASE_STYLES")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UiStyles Styles
        {
            get { return styles; }
            set
            {
                // A null assignment is ignored silently and leaves the current collection in
                // place.
                if (value != null)
                {
                    // A derived check that rejects the collection makes the setter throw before
                    // anything changes.
                    if (CheckPredefinedStyles(value))
                    {
                        // Assigning the current collection again skips SetStyles, which would
                        // otherwise dispose that same collection; owners are still reattached and
                        // StylesChanged is still raised.
                        if (!object.ReferenceEquals(value, styles)) SetStyles(value);
                        AttachStyles(styles);
                        RaiseStylesChanged();
                    }
                    else
                        throw new UiStyleManagerNoPredefinedStylesException();
                }
            }
        }

        public bool ShouldSerializeStyles()
        {
            // Always true, so the designer always serializes the Styles content.
            return true;
        }

        #endregion

        #region Public methods

        #region Styles collection related
        [LocalizedDescription("DESC_STYLEMANBASE_CLEAR")]
        public virtual void Clear()
        {
            // Virtual so derived managers can extend clearing; a null collection, as after
            // disposal, is simply skipped.
            if (styles != null)
                styles.Clear();
        }

        [LocalizedDescription("DESC_STYLEMANBASE_CONTAINS")]
        public bool Contains(string styleName)
        {
            // Checks only this manager's collection, with no fallback to Parent, unlike the string
            // indexer.
            return styles.Contains(styleName);
        }

        [LocalizedDescription("DESC_STYLEMANBASE_ADD1")]
        public void Add(UiStyle style, string name)
        {
            // The explicit name may differ from style.Name. The duplicate check covers only this
            // manager, so a parent's style of the same name is shadowed rather than rejected.
            if (style == null) throw new ArgumentNullException();
            if (name == null || name.Length == 0)
                throw new InvalidUiStyleNameException(name);

            if (styles.Contains(name))
                throw new UiStyleNameExistsException(name);

            AddStyleInternal(style, name);
        }

        [LocalizedDescription("DESC_STYLEMANBASE_ADD2")]
        public void Add(UiStyle style)
		{
			if (style == null) throw new ArgumentNullException();

            // Uses the style's own name, so a null or empty Name raises
            // InvalidUiStyleNameException.
            Add(style, style.Name);
        }

        [LocalizedDescription("DESC_STYLEMANBASE_REMOVE")]
        public bool Remove(string styleName)
		{
			// Predefined names are refused up front with false; an unknown name reaches
			// RemoveStyle as null only if the collection indexer returns null for it.
			if (IsPredefined (styleName)) return false;

            UiStyle removedStyle = styles[styleName];
            return RemoveStyle(removedStyle);
        }

        [LocalizedDescription("DESC_STYLEMANBASE_REMOVEAT")]
        public bool RemoveAt(int index)
		{
            // The predefined guard for this path lives in RemoveStyle, which checks the style's
            // name.
            UiStyle removedStyle = GetStyleAt(index);
			return RemoveStyle(removedStyle);
        }

		// Accessors

		/// <summary>
		/// UiStyle with the given name or null if the style isn't found.
		/// </summary>
		[LocalizedDescription("DESC_STYLEMANBASE_INDEXER1")]
		public UiStyle this [string styleName]
			{
				get
				{
					// Searches this collection first, then recurses up the Parent chain. If only
					// the parent has "Header", the parent's instance comes back, and null comes
					// back when no manager in the chain has the name.
					UiStyle Style = null;

					if (styles.Contains(styleName)) Style = styles[styleName];
					if (Style == null && parent != null) Style = parent[styleName];

					return Style;
				}
			}

		/// <summary>
		/// UiStyle by the given index.
		/// </summary>
		[LocalizedDescription("DESC_STYLEMANBASE_INDEXER2")]
		public UiStyle this [int index]
			{
				get
				{
					UiStyle Style = null;

					// No parent fallback here, and null when the collection has been released;
					// index range rules are those of UiStyles.
					if (styles != null) Style = styles[index];

					return Style;
					}
			}
        #endregion

        #region UiStyle related
        [LocalizedDescription("DESC_STYLEMANBASE_SUBSCRIBE")]
        public UiStyle Subscribe(string styleName, UiStyleChangedEventHandler subscriber)
		{
			// Resolves through the string indexer, so the handler may land on a parent's style. It
			// returns the style it attached to, or null when nothing was found and nothing was
			// attached.
			UiStyle Style = this [styleName];
			if (Style != null) Style.Changed += subscriber;
			return Style;
		}

		public void Unsubscribe(string styleName, UiStyleChangedEventHandler subscriber)
		{
			// The name must resolve to the same instance Subscribe attached to; if a same-named
			// style has since been added here, the handler stays on the old one.
			UiStyle Style = this [styleName];
			if (Style != null) Style.Changed -= subscriber;
		}

        [LocalizedDescription("DESC_STYLEMANBASE_INITSTYLESCOLLECTION")]
        public void InitStylesCollection()
        {
            // Replaces and disposes the current collection, then lets the derived class fill the
            // new one. Every style added during AddPredefinedStyles becomes predefined: an
            // override adding three styles leaves indexes 0 to 2 protected.
            SetStyles(new UiStyles());
            predefinedCount = 0;
            // The previous freeze state is restored in finally, so an exception from the override
            // still unfreezes events and still records the count.
            bool oldFreeze = eventsFreezed;
            try
            {
                eventsFreezed = true;
                AddPredefinedStyles();
            }
            finally
            {
                eventsFreezed = oldFreeze;
                predefinedCount = styles.Count;
            }
        }
        #endregion

        #endregion

		#region Public events

        #region UiStyleManager events
        [LocalizedDescription("DESC_STYLEMANBASE_STYLESCHANGED")]
        public event EventHandler StylesChanged
		{
			add { stylesChanged += value; }
			remove { stylesChanged -= value; }
        }

        [LocalizedDescription("DESC_STYLEMANBASE_STYLESCLEARED")]
        public event EventHandler StylesCleared
		{
			add { stylesCleared += value; }
			remove { stylesCleared -= value; }
        }

        [LocalizedDescription("DESC_STYLEMANBASE_STYLESLOADED")]
        public event EventHandler StylesLoaded
		{
			add { stylesLoaded += value; }
			remove { stylesLoaded -= value; }
        }

        [LocalizedDescription("DESC_STYLEMANBASE_STYLEDISPOSING")]
        public event UiStyleEventHandler StyleDisposing
		{
			add { styleDisposing += value; }
			remove { styleDisposing -= value; }
        }

        [LocalizedDescription("DESC_STYLEMANBASE_FLATSTYLECHANGED")]
        public event EventHandler FlatStyleChanged
        {
            add { flatStyleChanged += value; }
            remove { flatStyleChanged -= value; }
        }
        
        #endregion

		#endregion
		
		#region Event handlers

		protected void OnStylesChanged(EventArgs e)
			{
				// Not virtual, unlike OnFlatStyleChanged; derived classes can call it but not
				// intercept it.
				if (stylesChanged != null) stylesChanged (this, e);
			}

		private void RaiseStylesChanged()
			{
				EventArgs e = new EventArgs ();
				OnStylesChanged (e);
			}

		/// <summary>
		/// Each collection event is re-raised with the manager as sender and the original arguments
		/// unchanged.
		/// </summary>
		private void HandleStylesCleared(object sender, EventArgs e)
			{
				if (stylesCleared != null) stylesCleared (this, e);
			}

		private void HandleStylesLoaded(object sender, EventArgs e)
			{
				if (stylesLoaded != null) stylesLoaded (this, e);
			}

		private void HandleStyleDisposing(object sender, UiStyleEventArgs e)
			{
				if (styleDisposing != null) styleDisposing (this, e);
			}

        /// <summary>
        /// Derived classes can override this to react before or instead of the subscribers.
        /// </summary>
        protected virtual void OnFlatStyleChanged(EventArgs e)
        {
            if (flatStyleChanged != null) flatStyleChanged(this, e);
        }

		private void RaiseFlatStyleChanged()
			{
				if (!eventsFreezed)
				{
					EventArgs e = new EventArgs ();
					OnFlatStyleChanged (e);
				}
			}

		#endregion

		#region I/O <> Serialization

		/// <summary>
		/// Saves the UiStyles of the component to the specified stream using unicode-based text format.
		/// </summary>
		/// <param name="stream">A Stream to save the UiStyles to.</param>
		[LocalizedDescription("DESC_STYLEMANBASE_SAVE")]
		public void Save (Stream stream)
			{
				// The writer is flushed but not closed, so the caller's stream stays open and
				// remains the caller's to close.
				if (stream == null) throw new ArgumentNullException ();

				string xml = ToXml ();

				StreamWriter writer	= new StreamWriter (stream, Encoding.Unicode);

				if (writer != null)
				{
					writer.Write (xml);
					writer.Flush ();
				}
			}

		/// <summary>
		/// Loads the UiStyles to the component from the specified stream.
		/// </summary>
		/// <param name="stream">A Stream to load the UiStyles from.</param>
		[LocalizedDescription("DESC_STYLEMANBASE_LAOD")]
		public void Load (Stream stream)
			{
				if (stream == null) throw new ArgumentNullException ();

				// The rest of the stream is read as one UTF-16 string and handed to FromXml; the
				// reader is not closed, so the stream stays open.
				StreamReader reader	= new StreamReader (stream, Encoding.Unicode);

				if (reader != null)
				{
					string xml = reader.ReadToEnd ();
					FromXml (xml);
				}
			}

		/// <summary>
		/// Saves the UiStyles of the component to the specified file using unicode-based text format.
		/// </summary>
		/// <param name="filePath">Path of a file to save the UiStyles to.</param>
		[LocalizedDescription("DESC_STYLEMANBASE_SAVE2")]
		public void Save (string filePath)
			{
				// The file is created or truncated before ToXml runs; false means overwrite, not
				// append.
				StreamWriter writer = new StreamWriter (filePath, false, Encoding.Unicode);

				string xml = ToXml();

				writer.Write (xml);
				writer.Close ();
			}

		/// <summary>
		/// Loads the UiStyles to the component from the given path.
		/// </summary>
		/// <param name="filePath">Path of a file to load the UiStyles from.</param>
		[LocalizedDescription("DESC_STYLEMANBASE_LOAD2")]
		public void Load (string filePath)
			{
				// FileMode.Open requires the file to exist; the stream is closed after Load
				// returns.
				FileStream stream = new FileStream (filePath, FileMode.Open, FileAccess.Read);
				Load (stream);
				stream.Close ();
			}

		[LocalizedDescription("DESC_STYLEMANBASE_TOXML")]
		public string ToXml ()
			{
				// The collection's own XML is written raw inside a single UiStyleManager root,
				// unindented and without namespaces; with no collection the root is empty.
				StringBuilder sb		= new StringBuilder (1024);
				StringWriter sw			= new StringWriter (sb);
				UiXmlWriter writer		= new UiXmlWriter (sw);
				writer.Formatting		= Formatting.None;
				writer.Namespaces		= false;
				writer.WriteStartElement ("UiStyleManager");
				if (styles != null) writer.WriteRaw (styles.ToXml ());
				writer.WriteEndElement ();
				writer.Flush ();
				return sb.ToString ();
				}

		[LocalizedDescription("DESC_STYLEMANBASE_FROMXML")]
		public void FromXml (string xmlString)
			{
				// The collection is cleared before the null check, so a null string simply empties
				// it.
				styles.Clear ();

				if (xmlString != null) 
					{
						StringReader sr		= new StringReader (xmlString);
						UiXmlReader reader	= new UiXmlReader (sr);

						try
						{
							while (reader.Read ())
								{
									XmlNodeType NodeType = reader.NodeType;

									if (NodeType == XmlNodeType.Element)
										{
											// Accepts both the ToXml format, by passing the root's
											// inner XML, and a bare UiStyles document, by passing
											// that element with its tags. ReadInnerXml consumes
											// the whole root, so a UiStyles child inside it is not
											// read a second time.
											if (reader.Name == "UiStyleManager") 
												{
													styles.FromXml (reader.ReadInnerXml ());
												} 
											else if (reader.Name == "UiStyles")
												{
													styles.FromXml (reader.ReadOuterXml ());
												}
										}
								}
						}
						finally
						{
							if (reader != null) reader.Close ();

							// Runs even when parsing throws, so every style that did load gets
							// this manager as its owner; no StylesChanged event is raised here.
							AttachStyles (styles);
						}
					}
			}

		System.Collections.IEnumerator IEnumerable.GetEnumerator ()
		{
			// Hands out the collection's own enumerator, or null when there is no collection.
			IEnumerable e = styles as IEnumerable;
			return (e != null) ? e.GetEnumerator () : null;
		}

		#endregion

		#region Virtual interface

		/// <summary>
		/// Hook for derived managers; InitStylesCollection calls it with events frozen and marks
		/// everything it adds as predefined.
		/// </summary>
		[LocalizedDescription("DESC_STYLEMANBASE_ADDPREDEFINEDSTYLES")]
		protected virtual void AddPredefinedStyles()
		{
			// To be overriden.
		}

        [LocalizedDescription("DESC_STYLEMANBASE_CHECKPREDEFINEDSTYLES")]
		protected virtual bool CheckPredefinedStyles(UiStyles styles)
			{
                return true;
			}
        #endregion

		#region Private declarations

        protected void AddStyleInternal(UiStyle style, string name)
		{
            // Skips the name and duplicate checks of Add; the owner is set only after the
            // collection accepts the style.
            styles.Add(style, name);
            style.OwnerManager = this;
        }

		protected string GetLocalizedText (string id)
			{
				string Value = null;
				// Null when there are no resources; otherwise whatever GetString returns for the
				// id.
				if (resources != null) Value = resources.GetString (id);
				return Value;
			}

		internal bool EventsFreezed
			{
				get	{ return eventsFreezed; }
            }
		internal bool IsPredefined(string styleName)
		{
            // With predefinedCount 3, a name at index 2 is predefined, one at index 3 is not, and
            // a missing name (index below zero) is not.
            int index = styles.IndexOfName(styleName);
            return (index >= 0 && index < predefinedCount);
		}

        private UiStyle GetStyleAt(int index)
		{
            return styles[index];
        }

		private void AttachStyles(UiStyles styles)
			{
				// The parameter shadows the field; every caller passes the current collection.
				for (int N = styles.Count, I = 0; I < N; I += 1) styles[I].OwnerManager = this;
			}

        private bool RemoveStyle(UiStyle styleToRemove)
		{
			if (styleToRemove == null)
				return false;

			string styleName = styleToRemove.Name;

			// Rechecked here because RemoveAt reaches this method without going through the name
			// check in Remove.
			if (IsPredefined(styleName))
				return false;

			bool removed = false;

			// Returns the collection's own result for removing by name.
			removed = styles.Remove (styleToRemove.Name);

			return removed;
		}

		private void ReleaseStyles()
			{
				// Release managed objects.
                if (styles != null)
                {
                    // New delegates built from the same method and target compare equal, so these
                    // lines detach the handlers SetStyles added.
                    styles.StyleDisposing -= new UiStyleEventHandler(HandleStyleDisposing);
                    styles.StylesCleared -= new EventHandler(HandleStylesCleared);
                    styles.StylesLoaded -= new EventHandler(HandleStylesLoaded);

                    // The collection is disposed as well as detached, so a collection released
                    // here must not be reused.
                    styles.Dispose();
                    styles = null;
                }
        }

        private void SetStyles(UiStyles styles)
        {
            // The old collection is disposed first, which is why the Styles setter never passes
            // the current collection back in. No StylesChanged event is raised here.
            ReleaseStyles();
            this.styles = styles;
            if (this.styles != null)
            {
                this.styles.StyleDisposing += new UiStyleEventHandler(HandleStyleDisposing);
                this.styles.StylesCleared += new EventHandler(HandleStylesCleared);
                this.styles.StylesLoaded += new EventHandler(HandleStylesLoaded);
            }
        }

		#endregion
	}
}
