using System;
using System.Collections;
using System.ComponentModel;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	#region UiControlStyle
	/// <summary>
	/// The styles of one part of a control, one per draw state. The Normal style always exists;
	/// the Hot, Focused and Disabled styles exist when their flag is given (Top, Right and Bottom
	/// of <see cref="BorderEdges"/>, all of them by default) and inherit from the Normal style.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(ExpandableObjectConverter))]
	[Description("The styles of a control part for each draw state.")]
	public class UiControlStyle : IEnumerable, IDisposable
	{
		private const int StateCount = 4;

		private string name;
		private UiProcessStyleDefaultValues processDefaults;
		private BorderEdges states;
		private UiStyle[] styles = new UiStyle[StateCount];

		public UiControlStyle() : this("", null, BorderEdges.AllEdges)
		{
		}

		public UiControlStyle(string name, UiProcessStyleDefaultValues processDefaults) : this(name, processDefaults, BorderEdges.AllEdges)
		{
		}

		internal UiControlStyle(string name, UiProcessStyleDefaultValues processDefaults, BorderEdges states)
		{
			this.name = name;
			this.processDefaults = processDefaults;
			this.states = states;
			CreateStyles();
		}

		/// <summary>
		/// Creates the Normal style and the states the flags ask for, each with its default values.
		/// </summary>
		private void CreateStyles()
		{
			foreach (DrawState drawState in new DrawState[] { DrawState.Normal, DrawState.Hot, DrawState.Focused, DrawState.Disabled })
			{
				if (drawState == DrawState.Normal || (states & StateFlag(drawState)) != 0)
				{
					UiStyle style = new UiStyle();
					styles[(int)drawState] = style;
					SetDefaults(style, drawState);
				}
			}
		}

		private void SetDefaults(UiStyle style, DrawState drawState)
		{
			style.Name = bqr(drawState);
			if (drawState != DrawState.Normal)
				style.BaseStyle = Normal;
			if (processDefaults != null)
				processDefaults(style, drawState);
		}

		private static BorderEdges StateFlag(DrawState drawState)
		{
			switch (drawState)
			{
				case DrawState.Hot:
					return BorderEdges.Top;
				case DrawState.Focused:
					return BorderEdges.Right;
				case DrawState.Disabled:
					return BorderEdges.Bottom;
				default:
					return BorderEdges.Left;
			}
		}

		#region States

		[Description("The style of the normal state.")]
		public UiStyle Normal
		{
			get { return styles[(int)DrawState.Normal]; }
		}

		[Description("The style of the hot state.")]
		public UiStyle Hot
		{
			get { return styles[(int)DrawState.Hot]; }
		}

		[Description("The style of the focused state.")]
		public UiStyle Focused
		{
			get { return styles[(int)DrawState.Focused]; }
		}

		[Description("The style of the disabled state.")]
		public UiStyle Disabled
		{
			get { return styles[(int)DrawState.Disabled]; }
		}

		[Browsable(false)]
		public int Count
		{
			get { return StateCount; }
		}

		/// <summary>
		/// The style of a draw state by its index; null where the state has no style.
		/// </summary>
		[Browsable(false)]
		public UiStyle this[int index]
		{
			get { return styles[index]; }
		}

		/// <summary>
		/// Indicates whether the draw state has a style of its own.
		/// </summary>
		public bool IsAvailable(DrawState drawState)
		{
			UiStyle style = styles[(int)drawState];
			return style != null;
		}

		internal bool bqu(DrawState drawState) { return IsAvailable(drawState); }
		public bool HasStyle(DrawState drawState) { return IsAvailable(drawState); }
		public bool HasState(DrawState drawState) { return IsAvailable(drawState); }
		public bool IsDefined(DrawState drawState) { return IsAvailable(drawState); }
		public bool IsPropertySet(DrawState drawState) { return IsAvailable(drawState); }
		public bool IsStateDefined(DrawState drawState) { return IsAvailable(drawState); }
		public bool IsDrawStateDefined(DrawState drawState) { return IsAvailable(drawState); }
		public bool Has(DrawState drawState) { return IsAvailable(drawState); }
		public bool CheckStyle(DrawState drawState) { return IsAvailable(drawState); }
		public bool TryMeAsUniformStyle(DrawState drawState) { return IsAvailable(drawState); }
		public bool IsSet(DrawState drawState) { return IsAvailable(drawState); }
		public bool IsCustomized(DrawState drawState) { return IsAvailable(drawState); }

		/// <summary>
		/// The style of a draw state; null where the state has none.
		/// </summary>
		public UiStyle GetStyle(DrawState drawState)
		{
			return styles[(int)drawState];
		}

		/// <summary>
		/// A new resolved style of a draw state (the caller disposes it); null where the state has
		/// none.
		/// </summary>
		public UiStyle GetResolvedStyle(DrawState drawState)
		{
			return IsAvailable(drawState) ? styles[(int)drawState].ResolvedStyle : null;
		}

		/// <summary>
		/// The name of the part the styles belong to.
		/// </summary>
		[Browsable(false)]
		public string Name
		{
			get { return name; }
		}

		/// <summary>
		/// The name a state's style has by default: the part's name for Normal, followed by the
		/// state's name for the others.
		/// </summary>
		internal string bqr(DrawState drawState)
		{
			if (drawState == DrawState.Normal)
				return name;
			return name + "." + drawState.ToString();
		}

		internal bool IsStyleNameEmpty(DrawState drawState)
		{
			return GetStyleName(drawState).Length == 0;
		}

		internal string GetStyleName(DrawState drawState)
		{
			UiStyle style = styles[(int)drawState];
			return (style == null) ? "" : style.Name;
		}

		#endregion

		#region Resolved styles

		/// <summary>
		/// A new style with the normal values and those it inherits; the caller disposes it.
		/// </summary>
		[Browsable(false)]
		public UiStyle ResolvedNormal
		{
			get { return Resolve(DrawState.Normal); }
		}

		[Browsable(false)]
		public UiStyle ResolvedHot
		{
			get { return Resolve(DrawState.Hot); }
		}

		[Browsable(false)]
		public UiStyle ResolvedFocused
		{
			get { return Resolve(DrawState.Focused); }
		}

		[Browsable(false)]
		public UiStyle ResolvedDisabled
		{
			get { return Resolve(DrawState.Disabled); }
		}

		/// <summary>
		/// A state without a style of its own draws with the normal style.
		/// </summary>
		private UiStyle Resolve(DrawState drawState)
		{
			UiStyle style = IsAvailable(drawState) ? styles[(int)drawState] : Normal;
			return (style == null) ? null : style.ResolvedStyle;
		}

		#endregion

		#region Links

		/// <summary>
		/// Links the normal style to an outside style (a grid cell's) that it inherits from.
		/// </summary>
		internal void Attach(UiStyle baseStyle)
		{
			if (Normal != null)
				Normal.BaseStyle = baseStyle;
		}

		/// <summary>
		/// Puts a style back on its own chain: the normal style loses its base, a state style
		/// inherits from the normal style again.
		/// </summary>
		internal void Reattach(UiStyle style)
		{
			if (style == null)
				return;
			if (style == Normal)
				style.BaseStyle = null;
			else if (Array.IndexOf(styles, style) >= 0)
				style.BaseStyle = Normal;
		}

		/// <summary>
		/// Suspends the change events of all styles while they are linked to a style manager.
		/// </summary>
		internal void bqj()
		{
			foreach (UiStyle style in styles)
			{
				if (style != null)
					style.BeginUpdate();
			}
		}

		/// <summary>
		/// Drops the links to an earlier style manager: each style is back on its own chain.
		/// </summary>
		internal void bqi()
		{
			foreach (UiStyle style in styles)
				Reattach(style);
		}

		/// <summary>
		/// Resumes the change events that <see cref="bqj"/> suspended.
		/// </summary>
		internal void bqk()
		{
			foreach (UiStyle style in styles)
			{
				if (style != null)
					style.EndUpdate();
			}
		}

		/// <summary>
		/// Makes every state look as the given style: the normal style takes its values and the
		/// other states keep none of their own, inheriting them all from the normal style.
		/// </summary>
		internal void SetResolvedStyle(UiStyle style)
		{
			Normal.CopyFrom(style);
			for (int i = 0; i < StateCount; i++)
			{
				if (styles[i] != null && styles[i] != Normal)
				{
					styles[i].Reset();
					styles[i].BaseStyle = Normal;
				}
			}
		}

		/// <summary>
		/// Takes the name and every state's values of another part's styles.
		/// </summary>
		public void CopyFrom(UiControlStyle source)
		{
			name = source.name;
			for (int i = 0; i < StateCount; i++)
			{
				if (source.styles[i] == null)
					continue;
				if (styles[i] == null)
					styles[i] = new UiStyle();
				styles[i].CopyFrom(source.styles[i]);
				// A state that inherits from the source's normal style inherits from this one's.
				if (source.styles[i].BaseStyle == source.Normal && i != (int)DrawState.Normal)
					styles[i].BaseStyle = Normal;
			}
		}

		#endregion

		/// <summary>
		/// Gives every style its default values again.
		/// </summary>
		public void Clear()
		{
			for (int i = 0; i < StateCount; i++)
			{
				UiStyle style = styles[i];
				if (style != null)
				{
					style.Reset();
					SetDefaults(style, (DrawState)i);
				}
			}
		}

		public void Reset()
		{
			Clear();
		}

		public void Dispose()
		{
			for (int i = 0; i < StateCount; i++)
			{
				if (styles[i] != null)
					styles[i].Dispose();
			}
		}

		public IEnumerator GetEnumerator()
		{
			return styles.GetEnumerator();
		}

		public override string ToString()
		{
			return name;
		}
	}
	#endregion

	#region UiControlStyleEventArgs
	/// <summary>
	/// Provides data for the StylesCreated and StyleChanged events of a style collection.
	/// </summary>
	public class UiControlStyleEventArgs : EventArgs
	{
		private UiStyle style;
		private DrawState drawState;

		public UiControlStyleEventArgs(UiStyle style, DrawState drawState)
		{
			this.style = style;
			this.drawState = drawState;
		}

		/// <summary>
		/// The style created or changed.
		/// </summary>
		public UiStyle Style
		{
			get { return style; }
		}

		/// <summary>
		/// The draw state of the style.
		/// </summary>
		public DrawState DrawState
		{
			get { return drawState; }
		}
	}
	#endregion
}
