/*
 * Defines the style sheets for two panel kinds, an items view and a list bar, along with
 * UiPanelStyle, which holds up to four state styles (normal, hot, disabled, focused) for one
 * visual part. Each group class builds its sheets in InitializeStyleSheets and links them through
 * BaseStyle so that later sheets sit on earlier ones. It exposes the sheets by property, by
 * integer index and by case-insensitive name, and serializes itself as one XML string under a key
 * named after the class. UiPanelStyle creates only the states its ButtonPart flag asks for and
 * points each at Normal. Its Resolved* getters store computed copies, which DisposeResolvedStyles
 * releases. StyleEnumerator walks the state slots in GetStyleAt order.
 */
namespace DataDynamics.SharpUI.Panels
{
	#region using

	using System;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Runtime.Serialization;
	using System.Collections;

	using DataDynamics.Shared;

	using System.Drawing;

	#endregion

	#region Styles

	/// <summary>
	/// Holds four sheets: background, item, selected item and scroll button. Item and scroll button
	/// take the background's Normal as their base, and the selected item takes the item's Normal as
	/// its base.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	public class UiItemsViewStyle : UiPanelStylesBase, ISerializable
	{
		#region Constructors

		/// <summary>
		/// Builds the default sheets at once, so the fields hold sheets before any property or
		/// indexer is read.
		/// </summary>
		internal UiItemsViewStyle()
		{
			InitializeStyleSheets();
		}

		internal UiItemsViewStyle(string className)
		{
			this.InitializeStyleSheets();
		}

		/// <summary>
		/// Runs after this() has already built defaults. It reads the XML stored under
		/// "UiItemsViewStyle", the same key GetObjectData writes. It then takes the class name from
		/// the XML, builds a fresh set of sheets and lets FromXml apply the XML to them.
		/// </summary>
		protected UiItemsViewStyle(SerializationInfo info, StreamingContext context):this()
		{
			try
			{
				string xml = info.GetString("UiItemsViewStyle");
				className = UiStylesTypeConverter.GetClassNameFromXml(xml);
				InitializeStyleSheets();
				FromXml(xml);
			}
            catch(Exception)
            {
                throw;
            }
		}

		#endregion
		#region State

		/// <summary>
		/// Must match the number of cases the integer indexer accepts (0–3); Count reports this
		/// value.
		/// </summary>
		private const int count = 4;
		private UiPanelStyle backgroundStyle;
		private UiPanelStyle itemStyle;
		private UiPanelStyle selectedItemStyle;
		private UiPanelStyle scrollButtonStyle;

		/// <summary>
		/// Overwritten with the class name read from the XML during deserialization.
		/// </summary>
		private string className = "UiItemsViewStyle";

		#endregion

		#region Overrides

		/// <summary>
		/// Order matters: the background must exist before the item and scroll-button sheets read
		/// backgroundStyle.Normal, and the item must exist before the selected item reads
		/// itemStyle.Normal. Each call replaces all four sheet objects.
		/// </summary>
		protected override void InitializeStyleSheets()
		{
			// The ButtonPart.Disabled flag makes UiPanelStyle create a Disabled state here; the
			// lines below that set Disabled border and fore colors depend on it being non-null.
			this.backgroundStyle = new UiPanelStyle("ItemsView.Background", ButtonPart.Disabled);
			this.backgroundStyle.Normal.Border.Style = BorderStyle.Separator;
			this.backgroundStyle.Normal.BackOptions.Style = FillStyle.Solid;
			this.backgroundStyle.Normal.BackOptions.ImageAlignment = ImageAlignment.Tile;
			TabPainter.ResetFont(this.backgroundStyle.Normal.FontData);
			this.backgroundStyle.Disabled.Border.Color = SystemColors.ControlDark;
			this.backgroundStyle.Disabled.ForeColor = SystemColors.ControlDark;

			this.itemStyle = new UiPanelStyle("ItemsView.Item", ButtonPart.All);			
			this.itemStyle.Normal.BackOptions.Style = FillStyle.Solid;
			// Links the item's Normal to the background's Normal, starting the chain background →
			// item → selected item.
			this.itemStyle.Normal.BaseStyle = this.backgroundStyle.Normal;
			this.itemStyle.Normal.ForeColor = SystemColors.ControlText;
			TabPainter.ResetFont(this.itemStyle.Normal.FontData);

			this.selectedItemStyle = new UiPanelStyle("ItemsView.SelectedItem", ButtonPart.All);
			this.selectedItemStyle.Normal.BaseStyle = this.itemStyle.Normal;
			TabPainter.ResetFont(this.selectedItemStyle.Normal.FontData);

		   
			this.scrollButtonStyle = new UiPanelStyle("ItemsView.ScrollButton", ButtonPart.All);
			this.scrollButtonStyle.Normal.Border.Width = 1;
			this.scrollButtonStyle.Normal.Border.Color = SystemColors.ControlText;
			this.scrollButtonStyle.Normal.ForeColor = SystemColors.ControlText;
			this.scrollButtonStyle.Normal.BaseStyle = this.backgroundStyle.Normal;


			// Raised only after all four fields are assigned, so handlers see the complete set.
			OnStylesCreated(EventArgs.Empty);
		}


		#endregion

		#region Properties


		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle BackgroundStyle
		{
			get { return this.backgroundStyle; }
			set { this.backgroundStyle = value;}
		}

		
		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle ItemStyle
		{
			get { return this.itemStyle; }
			set { this.itemStyle = value;}
		}

		
		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle SelectedItemStyle
		{
			get { return this.selectedItemStyle; }
			set { this.selectedItemStyle = value;}
		}

		
		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle ScrollButtonStyle
		{
			get { return this.scrollButtonStyle; }
			set { this.scrollButtonStyle = value;}
		}

		#endregion

		[Browsable(false)]
		public override int Count
		{
			get { return count; }
		}

		/// <summary>
		/// Positions map 0 background, 1 item, 2 selected item, 3 scroll button. Any other index
		/// throws a plain Exception from both the getter and the setter; for example, 4 gives "4 is
		/// out of range!".
		/// </summary>
		public override UiPanelStyle this[int index]
		{
			get
			{				
				switch(index)
				{
					case 0:						
						return this.backgroundStyle;
					case 1:						
						return this.itemStyle;
					case 2:
						return this.selectedItemStyle;
					case 3:
						return this.scrollButtonStyle;					
					default:
						throw new Exception(index.ToString() + " is out of range!");

				}
			}
			set
			{
				switch(index)
				{
					case 0:						
						this.backgroundStyle = value;
						break;
					case 1:						
						this.itemStyle = value;
						break;
					case 2:
						this.selectedItemStyle = value;
						break;
					case 3:
						this.scrollButtonStyle = value;
						break;					
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
		}

		/// <summary>
		/// The name is lowercased first, so "ItemStyle" and "itemstyle" match the same sheet, and
		/// the background answers to both "background" and "backgroundstyle". Unlike the integer
		/// indexer, an unknown name makes the getter return null and the setter do nothing. A null
		/// name throws from ToLower.
		/// </summary>
		public override UiPanelStyle this[string styleName]
		{
			get
			{
				switch(styleName.ToLower())
				{
					case "background":
					case "backgroundstyle":
						return this.backgroundStyle;
					case "itemstyle":						
						return this.itemStyle;
					case "selecteditemstyle":
						return this.selectedItemStyle;
					case "scrollbuttonstyle":
						return this.scrollButtonStyle;					
				}
				return null;
			}
			set
			{
				switch(styleName.ToLower())
				{
					case "background":
					case "backgroundstyle":
						this.backgroundStyle = value;
						break;
					case "itemstyle":						
						this.itemStyle = value;
						break;
					case "selecteditemstyle":
						this.selectedItemStyle = value;
						break;
					case "scrollbuttonstyle":
						this.scrollButtonStyle = value;
						break;					
				}				
			}
		}     
		protected override string ClassName
		{
			get { return "UiItemsViewStyle"; }
		}

		/// <summary>
		/// Connects each of the four sheets to the manager; a new sheet has to be added here as
		/// well as to Count and both indexers.
		/// </summary>
		protected override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			UiPanelStylesBase.ConnectStyleSheetToManager(backgroundStyle,styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager(itemStyle,styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager(selectedItemStyle,styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager(scrollButtonStyle,styleManager);
		}

		#region ISerializable Members

		/// <summary>
		/// Writes the whole group as one XML string under "UiItemsViewStyle"; the deserialization
		/// constructor reads that same key, so the two must stay identical.
		/// </summary>
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			try
			{
				string xml = ToXml();
				info.AddValue("UiItemsViewStyle", xml);
			}
			catch(Exception xcp)
			{
				throw xcp;
			}
		}

		#endregion
	}

	#region UiListBarStyle	

	/// <summary>
	/// Holds three sheets: background, group and selected group. The group's Normal takes the
	/// background's Normal as its base, and the selected group's Normal takes the group's Normal as
	/// its base.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	public class UiListBarStyle : UiPanelStylesBase, ISerializable
	{
		#region Constructors

		internal UiListBarStyle()
		{
			InitializeStyleSheets();
		}

		internal UiListBarStyle(string className)
		{
			this.InitializeStyleSheets();
		}

		/// <summary>
		/// Same sequence as the items-view constructor, using the key "UiListBarStyle", which
		/// GetObjectData also writes.
		/// </summary>
		protected UiListBarStyle(SerializationInfo info, StreamingContext context):this()
		{
			try
			{
				string xml = info.GetString("UiListBarStyle");
				className = UiStylesTypeConverter.GetClassNameFromXml(xml);
				InitializeStyleSheets();
				FromXml(xml);
			}
			catch(Exception)
			{
				throw;
			}
		}

		#endregion
		#region State

		/// <summary>
		/// Must match the three cases (0–2) of the integer indexer.
		/// </summary>
		private const int count = 3;
		private UiPanelStyle baseStyle;
		private UiPanelStyle groupStyle;
		private UiPanelStyle selectedGroupStyle;


		private string className = "UiListBarStyle";

		#endregion

		#region Overrides

		/// <summary>
		/// baseStyle is created first because groupStyle.Normal takes it as a base, and groupStyle
		/// is created before selectedGroupStyle for the same reason.
		/// </summary>
		protected override void InitializeStyleSheets()
		{
			// Created with ButtonPart.Disabled, so the Disabled state set at the end of this block
			// exists.
			this.baseStyle = new UiPanelStyle("ListBar.Background", ButtonPart.Disabled);
			baseStyle.Normal.Border.Style = BorderStyle.Separator;			
			baseStyle.Normal.BackOptions.Style = FillStyle.Solid;			
			baseStyle.Normal.BackOptions.ImageAlignment = ImageAlignment.Tile;
			baseStyle.Normal.ForeColor = SystemColors.ControlText;
			TabPainter.ResetFont(baseStyle.Normal.FontData);
			baseStyle.Disabled.Border.Color = SystemColors.ControlDark;
			baseStyle.Disabled.ForeColor = SystemColors.ControlDark;

			this.groupStyle = new UiPanelStyle("ListBar.Group", ButtonPart.All);
			// After being linked to the background, the group sets its own border, fill, colors
			// and image alignment on its Normal.
			groupStyle.Normal.BaseStyle = this.baseStyle.Normal;
			TabPainter.ResetFont(groupStyle.Normal.FontData);
			groupStyle.Normal.Border.Style = BorderStyle.Separator;
			groupStyle.Normal.BackOptions.Style = FillStyle.Solid;
			groupStyle.Normal.Border.Width = 1;
			groupStyle.Normal.Border.Color = Color.Black;
			groupStyle.Normal.ForeColor = SystemColors.ControlText;
			groupStyle.Normal.BackOptions.ImageAlignment = ImageAlignment.Tile;			
			
			
			this.selectedGroupStyle = new UiPanelStyle("ListBar.SelectedGroup", ButtonPart.All);
			TabPainter.ResetFont(selectedGroupStyle.Normal.FontData);
			selectedGroupStyle.Normal.BaseStyle = groupStyle.Normal;

			OnStylesCreated(EventArgs.Empty);
		}


		#endregion

		#region Properties
		
		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle BackgroundStyle
		{
			get { return this.baseStyle; }
			set { this.baseStyle = value;}
		}
		
		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle GroupStyle
		{
			get { return this.groupStyle; }
			set { this.groupStyle = value;}
		}
		
		[Description("")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiPanelStyle SelectedGroupStyle
		{
			get { return this.selectedGroupStyle; }
			set { this.selectedGroupStyle = value;}
		}
		
		#endregion

		[Browsable(false)]
		public override int Count
		{
			get { return count; }
		}

		/// <summary>
		/// Index 0 is the background, 1 the group and 2 the selected group; 3 or above, or any
		/// negative index, throws.
		/// </summary>
		public override UiPanelStyle this[int index] 
		{
			get
			{				
				switch(index)
				{
					case 0:						
						return this.baseStyle;
					case 1:						
						return this.groupStyle;
					case 2:
						return this.selectedGroupStyle;					
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
			set
			{
				switch(index)
				{
					case 0:						
						this.baseStyle = value;
						break;
					case 1:						
						this.groupStyle = value;
						break;
					case 2:
						this.selectedGroupStyle = value;
						break;						
					default:
						throw new Exception(index.ToString() + " is out of range!");
				}
			}
		}

		/// <summary>
		/// Lookup is case-insensitive; unknown names return null or are ignored on set.
		/// </summary>
		public override UiPanelStyle this[string styleName]
		{
			get
			{
				switch(styleName.ToLower())
				{
					case "background":
					case "backgroundstyle":
						return this.baseStyle;
					case "groupstyle":						
						return this.groupStyle;					
					case "selectedgroupstyle":
						return this.selectedGroupStyle;					
				}
				return null;
			}
			set
			{
				switch(styleName.ToLower())
				{
					case "background":
					case "backgroundstyle":
						this.baseStyle = value;
						break;
					case "groupstyle":						
						this.groupStyle = value;
						break;
					case "selectedgroupstyle":
						this.selectedGroupStyle = value;
						break;						
				}				
			}
		}     
		protected override string ClassName
		{
			get { return "UiListBarStyle"; }
		}

		/// <summary>
		/// Connects all three sheets; it must list the same sheets the indexers expose.
		/// </summary>
		protected override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			UiPanelStylesBase.ConnectStyleSheetToManager(baseStyle,styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager(groupStyle,styleManager);
			UiPanelStylesBase.ConnectStyleSheetToManager(selectedGroupStyle,styleManager);
		}

		#region ISerializable Members

		/// <summary>
		/// The key must match the one read by the deserialization constructor.
		/// </summary>
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			try
			{
				string xml = ToXml();
				info.AddValue("UiListBarStyle", xml);
			}
			catch(Exception xcp)
			{
				throw xcp;
			}
		}

		#endregion
	}


	#endregion

	#endregion


	/// <summary>
	/// A named set of state styles for one visual part. The internal constructor always creates
	/// Normal, while the public one leaves every state null.
	/// </summary>
	public class UiPanelStyle : DisposableObject, IEnumerable
	{
		#region State

		/// <summary>
		/// Returned by QueryStyleCount; the enumerator visits this many slots, including slots
		/// whose state is null.
		/// </summary>
		private const int count = 4;
		private DataDynamics.Shared.UiStyle normal = null;
		private DataDynamics.Shared.UiStyle focused = null;
		private DataDynamics.Shared.UiStyle disabled = null;
		private DataDynamics.Shared.UiStyle hot = null;
		/// <summary>
		/// Each Resolved* getter recomputes its value on every read and stores it here;
		/// DisposeResolvedStyles disposes and clears what is stored.
		/// </summary>
		private DataDynamics.Shared.UiStyle resolvedNormal = null;
		private DataDynamics.Shared.UiStyle resolvedFocused = null;
		private DataDynamics.Shared.UiStyle resolvedDisabled = null;
		private DataDynamics.Shared.UiStyle resolvedHot = null;
		private string name = string.Empty;


		#endregion

		#region Constructors

		/// <summary>
		/// Every state stays null, so Normal, Hot, Disabled and Focused all return null, and so
		/// does ResolvedNormal.
		/// </summary>
		public UiPanelStyle()
		{
			this.normal = null;
			this.hot = null;
			this.disabled = null;
			this.focused = null;
		}

		internal string Name
		{
			get { return name; }
		}

		/// <summary>
		/// Normal is always created and named name + ".Normal". Hot, Focused and Disabled are each
		/// created only when their bit is present in the flag, and each takes Normal as its base.
		/// For example, "ListBar.Background" with ButtonPart.Disabled yields
		/// "ListBar.Background.Normal" and "ListBar.Background.Disabled".
		/// </summary>
		internal UiPanelStyle(string name, ButtonPart flag)
		{
			this.normal = null;
			this.hot = null;
			this.disabled = null;
			this.focused = null;
			this.name = name;

			this.normal = new DataDynamics.Shared.UiStyle();
			this.normal.Name = name + ".Normal";			
			if ((flag & ButtonPart.Hot) != 0)
			{
				this.hot = new DataDynamics.Shared.UiStyle();
				this.hot.Name = name + ".Hot";				
				this.hot.BaseStyle = this.normal;
			}
			if ((flag & ButtonPart.Focused) != 0)
			{
				this.focused = new DataDynamics.Shared.UiStyle();
				this.focused.Name = name + ".Focused";
				this.focused.BaseStyle = this.normal;
			}
			if ((flag & ButtonPart.Disabled) != 0)
			{
				this.disabled = new DataDynamics.Shared.UiStyle();
				this.disabled.Name = name + ".Disabled";
				this.disabled.BaseStyle = this.normal;
			}
		}

		#endregion
		#region IEnumerable Members

		/// <summary>
		/// Yields GetStyleAt(0) to GetStyleAt(QueryStyleCount() - 1), in the order normal, hot,
		/// disabled, focused; states that were never created come out as null.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator()
		{			
			return new StyleEnumerator(this);
		}

		#endregion

		/// <summary>
		/// If the given style is Normal, its base link is cleared. If it is Hot, Focused or
		/// Disabled, its base is pointed back at Normal. A style found in no slot is left
		/// untouched.
		/// </summary>
		internal void DetachStyle(DataDynamics.Shared.UiStyle style)
		{
			if (this.normal == style)
			{
				this.normal.BaseStyle = null;
			}
			if (this.hot == style ||
				this.focused == style ||
				this.disabled == style)
			{
				style.BaseStyle = this.Normal;
			}
		}

		/// <summary>
		/// Disposes the stored resolved copies first, then empties all four slots through
		/// SetStyleAt; the state styles themselves are not disposed.
		/// </summary>
		protected virtual void ResetStyles()
		{
			DisposeResolvedStyles();
			SetStyleAt(0,null);
			SetStyleAt(1,null);
			SetStyleAt(2,null);
			SetStyleAt(3,null);
		}

		/// <summary>
		/// The null check followed by clearing the field makes repeated calls harmless; the other
		/// three DisposeResolved* methods follow the same pattern.
		/// </summary>
		protected virtual void DisposeResolvedNormal()
		{
			if (this.resolvedNormal != null)
			{				
                this.resolvedNormal.Dispose();
                this.resolvedNormal = null;
			}
		}
		protected virtual void DisposeResolvedHot()
		{
			if(resolvedHot != null)
			{				
				resolvedHot.Dispose();
				resolvedHot = null;
			}
		}

        protected virtual void DisposeResolvedDisabled()
		{
			if (this.resolvedDisabled != null)
			{				
				this.resolvedDisabled.Dispose();
				this.resolvedDisabled = null;
			}
		}

        protected virtual void DisposeResolvedFocused()
		{
			if (this.resolvedFocused != null)
			{
				this.resolvedFocused.Dispose();
				this.resolvedFocused = null;
			}
		}

		#region Methods

		/// <summary>
		/// Slot order is 0 normal, 1 hot, 2 disabled, 3 focused, which differs from the order the
		/// fields are declared in. Out-of-range positions return null, and SetStyleAt ignores them.
		/// </summary>
		protected virtual DataDynamics.Shared.UiStyle GetStyleAt(int position)
		{
			switch(position)
			{
				case 0:
					return this.normal;
				case 1:
					return this.hot;
				case 2:
					return this.disabled;
				case 3:
					return this.focused;
				default:
					return null;
			}			
		}

		protected virtual void SetStyleAt(int position, DataDynamics.Shared.UiStyle style)
		{
			switch(position)
			{
				case 0:
					this.normal = style;
					break;
				case 1:
					this.hot = style;
					break;
				case 2:
					this.disabled = style;
					break;
				case 3:
					this.focused = style;
					break;
			}
		}

        /// <summary>
        /// Starts from a clone of ResolvedNormal, then applies the state's own resolved style onto
        /// that clone. With no normal, the state's resolved style is returned as is. With no state,
        /// the result is just the normal clone, so ResolvedHot on a sheet without Hot still returns
        /// a copy of normal. With neither, it returns null. An ObjectDisposedException makes it
        /// return the unresolved state style instead.
        /// </summary>
        protected DataDynamics.Shared.UiStyle ResolveStyle(DataDynamics.Shared.UiStyle style)
		{
            DataDynamics.Shared.UiStyle resolvedStyle = null;

			try
			{
				DataDynamics.Shared.UiStyle rn = this.ResolvedNormal;
				if (rn != null)
				{
                    resolvedStyle = rn.Clone() as DataDynamics.Shared.UiStyle;
				}
				if (style != null)
				{
					if (resolvedStyle != null)
					{
						resolvedStyle.Apply(style.ResolvedStyle);						
					}
					else
					{
						resolvedStyle = style.ResolvedStyle;
					}
				}
			}
			catch(ObjectDisposedException)
			{
				return style;
			}		
			return resolvedStyle;
		}

        /// <summary>
        /// Virtual so that a subclass with a different number of slots changes how far the
        /// enumerator walks.
        /// </summary>
        protected virtual int QueryStyleCount()
		{
			return UiPanelStyle.count;
		}

		#endregion

		#region IDispose Members

        /// <summary>
        /// Only the stored resolved copies are disposed here; the state styles are left to their
        /// owners.
        /// </summary>
        protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.DisposeResolvedStyles();
			}
			base.Dispose(disposing);
		}
		#endregion


		#region Properties

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public DataDynamics.Shared.UiStyle Normal
		{
			get { return this.normal; }
		}

		[TypeConverter(typeof(ExpandableObjectConverter))]
		public DataDynamics.Shared.UiStyle Hot
		{
			get { return this.hot; }
		}
		
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public DataDynamics.Shared.UiStyle Disabled
		{
			get { return this.disabled; }
		}
		
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public DataDynamics.Shared.UiStyle Focused
		{
			get { return this.focused; }
		}
		
		/// <summary>
		/// Unlike the other states, this returns normal.ResolvedStyle itself rather than a clone,
		/// and stores it in resolvedNormal. If that throws ObjectDisposedException, it falls back
		/// to the raw normal.
		/// </summary>
		[Browsable(false)]
		public DataDynamics.Shared.UiStyle ResolvedNormal
		{
			get	
            {
                try
                {
                    this.resolvedNormal = normal == null ? null : normal.ResolvedStyle;                    
                }
                catch (ObjectDisposedException)
                {
                    return this.normal;
                }
                return this.resolvedNormal;
            }
		}

		/// <summary>
		/// Recomputed through ResolveStyle on every read, replacing the stored value.
		/// </summary>
		[Browsable(false)]
		public DataDynamics.Shared.UiStyle ResolvedHot
		{
			get 
			{	
				this.resolvedHot = this.ResolveStyle(this.hot);
				return this.resolvedHot;
			}
		}

		[Browsable(false)]
		public DataDynamics.Shared.UiStyle ResolvedDisabled
		{
			get 
			{	
				this.resolvedDisabled = this.ResolveStyle(this.disabled);
				return this.resolvedDisabled;
			}
		}

		[Browsable(false)]
		public DataDynamics.Shared.UiStyle ResolvedFocused
		{
			get 
			{
				this.resolvedFocused = this.ResolveStyle(this.focused);				
				return this.resolvedFocused;
			}
		}
		#endregion

		#region PublicMethods

		/// <summary>
		/// Releases the stored copies in the order normal, hot, disabled, focused; Dispose and
		/// ResetStyles both call it.
		/// </summary>
		public void DisposeResolvedStyles()
		{
			this.DisposeResolvedNormal();
			this.DisposeResolvedHot();
			this.DisposeResolvedDisabled();
			this.DisposeResolvedFocused();
		}
		#endregion

		#region Helpers

		/// <summary>
		/// position starts at -1, so Current before the first MoveNext asks GetStyleAt(-1) and gets
		/// null. With a count of 4, MoveNext yields positions 0 through 3 and then returns false.
		/// The count is re-read on every call.
		/// </summary>
		private class StyleEnumerator : IEnumerator
		{
			#region Constructors

			public StyleEnumerator(UiPanelStyle styleSheet)
			{
				this.styleSheet = styleSheet;
				this.position = -1;
			}
			#endregion
			#region State

			private UiPanelStyle styleSheet;
			private int position = -1;
			#endregion

			#region IEnumerator Members

			public bool MoveNext()
			{
				if(this.position < this.styleSheet.QueryStyleCount() - 1)
				{
					this.position ++;
					return true;
				}
				return false;
			}
			
			public void Reset()
			{
				this.position = -1;
			}
			
			public object Current
			{
				get { return this.styleSheet.GetStyleAt(position); }
			}
			#endregion
		}
		#endregion
	}	
}
