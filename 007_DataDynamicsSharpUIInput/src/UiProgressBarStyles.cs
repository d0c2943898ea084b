/*
 * Holds the two styles of a progress bar, background and bar, and builds them when an instance is
 * created. Each style gets a callback that fills in the default values for a given draw state and
 * then raises OnStylesCreated. Callers reach the styles by property, by index 0 or 1, or by a name
 * that is not case-sensitive. For serialization, the whole collection is written as one XML string
 * under the key "UiProgressBarStyles", and the deserialization constructor reads it back from that
 * key.
 */
using System;
using System.Runtime.Serialization;
using System.ComponentModel;
using System.Globalization;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// <para>The UiProgressBarStyles is a collection of the UiProgressBar styles.</para>
	/// </summary>
    [Serializable]
    [TypeConverter(typeof(UiStylesTypeConverter))]
    [Description("The UiProgressBarStyles is a collection of the UiProgressBar styles.")]
    public class UiProgressBarStyles : UiControlStylesBase, ISerializable
    {
        private UiControlStyle _backgroundStyle;
        private UiControlStyle _progressStyle;

        /// <summary>
        /// Matches the two indexer cases, 0 and 1.
        /// </summary>
        private const int _count = 2;
		
        internal UiProgressBarStyles()
			: base()
		{
			AddNewStyles();
		}

        /// <summary>
        /// Chains to the internal constructor, then creates fresh styles before FromXml applies the
        /// stored XML to them.
        /// </summary>
        protected UiProgressBarStyles(SerializationInfo info, StreamingContext context) : this()
        {
            try
            {
                string xml = info.GetString("UiProgressBarStyles");

                AddNewStyles();
                FromXml(xml);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The style names given here are the same names ConnectToStyleManager uses, and both
        /// styles have borders on all edges.
        /// </summary>
        private void AddNewStyles()
        {
            _backgroundStyle = new UiControlStyle("ProgressBar.Background", new UiProcessStyleDefaultValues(CreateBackgroundStyle), BorderEdges.All);
            _progressStyle = new UiControlStyle("ProgressBar", new UiProcessStyleDefaultValues(CreateProgressBarStyle), BorderEdges.All);
        }

        /// <summary>
        /// Normal state gets the full set of defaults. Disabled state only sets a black border
        /// colour, and other states get no values here. OnStylesCreated is raised for every state,
        /// including those with no changes.
        /// </summary>
        private void CreateBackgroundStyle(UiStyle style, DrawState drawState)
        {
            switch (drawState)
            {
                case DrawState.Normal:
                    style.Margin.Width = 1;
                    style.BackOptions.Style = FillStyle.Solid;                
                    style.BackColor = System.Drawing.SystemColors.Control;
                    style.Border.Style = BorderStyle.Solid;
                    style.Border.Width = 1;
                    style.Border.Color = System.Drawing.SystemColors.ControlDark;
                    style.BackOptions.ImageAlignment = ImageAlignment.TileFrame;
                    break;
                case DrawState.Disabled:
                    style.Border.Color = System.Drawing.Color.Black;
                    break;
            }

            OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
        }

        /// <summary>
        /// Disabled state starts from the normal defaults and then overrides the back and fore
        /// colours.
        /// </summary>
        private void CreateProgressBarStyle(UiStyle style, DrawState drawState)
        {
            switch (drawState)
            {
                case DrawState.Normal:
                    CreateProgressBarStyle(style);
                    break;
                case DrawState.Disabled:
                    CreateProgressBarStyle(style);
                    style.BackColor = System.Drawing.SystemColors.ControlDark;
                    style.ForeColor = System.Drawing.SystemColors.WindowText;
                    break;
            }
            
            OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
        }

        /// <summary>
        /// Shared defaults: solid highlight fill, centred text and the default button font.
        /// </summary>
        private void CreateProgressBarStyle(UiStyle style)
        {
            style.BackOptions.Style = FillStyle.Solid;
            style.BackColor = System.Drawing.SystemColors.Highlight;
            style.TextFormat.TextAlignment = Alignment.MiddleCenter;
            ButtonPainter.SetDefaultFont(style.FontData);
        }

        protected override string ClassName { get { return "UiProgressBarStyles"; } }

        #region Styles

        [TypeConverter(typeof(ExpandableObjectConverter))]        
        [Description("")]
        public UiControlStyle BackgroundStyle
        {
            get { return _backgroundStyle; }
            set { _backgroundStyle = value; }
        }
        
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [Description("")]
        public UiControlStyle ProgressBarStyle
        {
            get { return _progressStyle; }
            set { _progressStyle = value; }
        }

        #endregion

		#region Override methods

        [Browsable(false)]
		public override int Count { get { return _count; } }
		
		/// <summary>
		/// Any index other than 0 or 1 throws on both get and set.
		/// </summary>
		public override UiControlStyle this[int index]
		{
			get
			{
				switch(index)
				{
					case 0:
						return _backgroundStyle;
					case 1:
						return _progressStyle;
					default:
						throw new Exception(index.ToString(CultureInfo.CurrentCulture) + " is out of range!");
				}				
			}

			set
			{
				switch(index)
				{
					case 0:
						_backgroundStyle = value;
						break;
					case 1:
						_progressStyle = value;
						break;
					default:
						throw new Exception(index.ToString(CultureInfo.CurrentCulture) + " is out of range!");
				}			
			}
		}
		
		/// <summary>
		/// Names are lowercased with the invariant culture. "background" and
		/// "progressbar.background" both map to the background style. An unknown name returns null
		/// on get and is ignored on set, and a null name throws from ToLower.
		/// </summary>
		public override UiControlStyle this[string styleName]
		{
			get
			{
				switch(styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background":
                    case "progressbar.background":
						return _backgroundStyle;
					case "progressbar":
						return _progressStyle;
				}

				return null;
			}
			set
			{
				switch(styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background":
                    case "progressbar.background":
						_backgroundStyle = value;
						break;
					case "progressbar":
						_progressStyle = value;
						break;
				}
			}
		}

		/// <summary>
		/// Each style connects under the same name it was created with in AddNewStyles.
		/// </summary>
		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			ConnectStyleToManager(_backgroundStyle, styleManager, "ProgressBar.Background");
			ConnectStyleToManager(_progressStyle, styleManager, "ProgressBar");
		}

		#endregion

        /// <summary>
        /// Writes the XML under the same key that the deserialization constructor reads.
        /// </summary>
        protected void SerializeStyles(SerializationInfo info, StreamingContext context)
        {
            try
            {
                string xml = ToXml();
                info.AddValue("UiProgressBarStyles", xml);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Routes the interface call to SerializeStyles.
        /// </summary>
        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
        {
            SerializeStyles(info, context);
        }
    }
}
