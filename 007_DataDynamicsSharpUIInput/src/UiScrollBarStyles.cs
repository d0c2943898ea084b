/*
 * Holds the scroll bar's four styled parts (first button, second button, thumb and track), each a
 * UiControlStyle whose per-state defaults come from one of two callbacks. Parts can be read or
 * replaced by case-insensitive name or by index, and the index order is track, thumb, first,
 * second. The whole set is stored as one XML string under the key UiScrollBarStyles, written by
 * GetObjectData and read back by the protected constructor. ConnectToStyleManager binds the parts
 * to named styles in a style manager.
 */
namespace DataDynamics.SharpUI.Input
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Globalization;
    using System.Runtime.Serialization;

    using DataDynamics.SharpUI;
    using DataDynamics.Shared;

    /// <summary>
    /// The UiScrollBarStyles is a collection of the UiScrollBar styles.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(UiStylesTypeConverter))]
    [Description("The UiScrollBarStyles is a collection of the UiScrollBar styles.")]
    public class UiScrollBarStyles : UiControlStylesBase, ISerializable
    {
        #region Constant and Readonly Declarations

        /// <summary>
        /// The number of parts. Count reports it, and the integer indexer accepts 0 to 3.
        /// </summary>
        internal const int STYLES_COUNT = 4;

        #endregion // Constant and Readonly Declarations

        #region Fields

        /// <summary>
        /// The four parts. Setters and indexers replace them whole.
        /// </summary>
        private UiControlStyle
            firstBtnStyle,
            secondBtnStyle,

            thumbStyle,
            trackStyle;

        #endregion // Fields

        #region Constructors and the Destructor

        internal UiScrollBarStyles()
        {
            this.initStyles();
        }

        /// <summary>
        /// After the default constructor, the parts are built again and the XML is loaded onto
        /// them, so any part the XML leaves out keeps its defaults.
        /// </summary>
        protected UiScrollBarStyles(SerializationInfo info, StreamingContext context) : this()
        {
            try
            {
                string XmlString = info.GetString("UiScrollBarStyles");
                initStyles();
                FromXml(XmlString);
            }
            catch(Exception)
            {
                throw;
            }
        }
    
        /// <summary>
        /// Both buttons and the thumb take their defaults from arrowButtonStyleDefaults. The track
        /// uses clientAreaStyleDefaults and is created with right and bottom border edges.
        /// </summary>
        private void initStyles()
        {
            firstBtnStyle	=new UiControlStyle("ScrollBar.Button",new UiProcessStyleDefaultValues(arrowButtonStyleDefaults));
            secondBtnStyle	=new UiControlStyle("ScrollBar.Button",new UiProcessStyleDefaultValues(arrowButtonStyleDefaults));
            thumbStyle		=new UiControlStyle("ScrollBar.Thumb",new UiProcessStyleDefaultValues(arrowButtonStyleDefaults));
            trackStyle		=new UiControlStyle("ScrollBar.Track",new UiProcessStyleDefaultValues(clientAreaStyleDefaults),BorderEdges.Right | BorderEdges.Bottom);
		}

        /// <summary>
        /// Normal sets the full button look: a one-pixel outset ControlDark border on a solid
        /// Control fill, with ControlText arrows. Hot and Focused change only the border and back
        /// colours to highlight shades, and Disabled only greys the fore colour. OnStylesCreated
        /// follows once the state's values are set.
        /// </summary>
        private void arrowButtonStyleDefaults(UiStyle style,DrawState drawState)
        {
            switch(drawState)
            {
                case DrawState.Normal:
                {
                    style.Border.Style = BorderStyle.Outset;
                    style.Border.Width = 1;
                    style.Border.Color = SystemColors.ControlDark;

                    style.BackOptions.Style = FillStyle.Solid;
                    style.BackColor = SystemColors.Control;

                    style.ForeColor = SystemColors.ControlText;
                    style.ImageAlignment = ImageAlignment.Default;
                    break;
                }
                case DrawState.Hot:
                {
                    style.Border.Color = SystemColors.Highlight;
                    style.BackColor = ColorHelper.LighterHighlightColor;
                    break;
                }
                case DrawState.Focused:
                {
                    style.Border.Color = SystemColors.Highlight;
                    style.BackColor = ColorHelper.LightHighlightColor;
                    break;
                }
                case DrawState.Disabled:
                {
                    style.ForeColor = SystemColors.ControlDark;
                    break;
                }
            }
            OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
        }

        /// <summary>
        /// Track defaults by state. FlatPainter and DefaultColorPainter draw the track as a checker
        /// of BackColor and ForeColor, so Normal gives a Control and ControlLightLight checker.
        /// </summary>
        private void clientAreaStyleDefaults(UiStyle style,DrawState drawState)
        {
            switch(drawState)
            {
                case DrawState.Normal:
                {
                    style.BackOptions.Style = FillStyle.Solid;
                    style.BackOptions.ImageAlignment = ImageAlignment.TileCenter;
                   
                    style.BackColor = System.Drawing.SystemColors.Control;
                    style.ForeColor = System.Drawing.SystemColors.ControlLightLight;

                    OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
        		
                    break;
                }
                case DrawState.Hot:
                {
                    OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
                    break;
                }
                case DrawState.Focused:
                {
                    // DrawScrollBar paints the page highlight with the track's Focused style, so
                    // this black back colour is the page fill.
                    style.BackColor = System.Drawing.Color.Black;
                    OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
                    break;
                }
                case DrawState.Disabled:
                {
                    OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
                    break;
                }
            }
            OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
        }

        #endregion // Constructors and the Destructor

        #region Public Properties

        /// <summary>
        /// Gets or sets the style of the first (left) arrow button of the scroll bar.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [Description("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiControlStyle FirstButtonStyle
        {
            get { return firstBtnStyle; }
            set { firstBtnStyle = value; }
        }

        /// <summary>
        /// Gets or sets the style of the second (right) arrow button of the scroll bar.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [Description("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiControlStyle SecondButtonStyle
        {
            get { return secondBtnStyle; }
            set { secondBtnStyle = value; }
        }

        /// <summary>
        /// Gets or sets the style of the thumb of the scroll bar.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [Description("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiControlStyle ThumbStyle
        {
            get { return thumbStyle; }
            set { thumbStyle = value; }
        }

        /// <summary>
        /// Gets or sets the style of the track of the scroll bar.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [Description("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiControlStyle TrackStyle
        {
            get { return trackStyle; }
            set { trackStyle = value; }
        }

        [Browsable(false)]
        public override int Count
        {
            get { return STYLES_COUNT; }
        }		

        /// <summary>
        /// Names match case-insensitively, with or without a "style" suffix, and "background" is an
        /// extra alias for the track. Unknown names return null.
        /// </summary>
        public override UiControlStyle this[string styleName]
        {
            get
            {
                // The name-to-index table is built on first use and kept in CacheTables.ValueTable
                // for later lookups.
                if(CacheTables.ValueTable == null)
                {
                    Hashtable ht = new Hashtable(20,0.5f);
                    ht.Add("firstbutton",		0);
                    ht.Add("firstbuttonstyle",	1);
                    ht.Add("secondbutton",	    2);
                    ht.Add("secondbuttonstyle",	3);		

                    ht.Add("thumb", 		    4);
                    ht.Add("thumbstyle", 		5);
				
                    ht.Add("track",		        6);
                    ht.Add("trackstyle",		7);
                    ht.Add("background",		8);	
        			
                    CacheTables.ValueTable = ht;
                }

                object styleIndex = CacheTables.ValueTable[styleName.ToLower(CultureInfo.InvariantCulture)];
                if(styleIndex == null)
                {
                    return null;
                }
    			
                switch((int)styleIndex)
                {
                    case 0:
                    case 1:
                    {
                        return firstBtnStyle;
                    }
                    case 2:
                    case 3:
                    {
                        return secondBtnStyle;
                    }
                    case 4:
                    case 5:
                    {
                        return thumbStyle;
                    }
                    case 6:
                    case 7:
                    case 8:
                    {
                        return trackStyle;
                    }
                    default:
                    {
                        return null;
                    }
                }
            }
		
            set
            {
                // The setter accepts the same names except "background" and ignores any other
                // name.
                switch(styleName.ToLower(CultureInfo.InvariantCulture))
                {
                    case "firstbutton":
                    case "firstbuttonstyle":
                    {
                        firstBtnStyle = value;
                        break;
                    }
                    case "secondbutton":
                    case "secondbuttonstyle":
                    {
                        secondBtnStyle = value;
                        break;
                    }
                    case "thumb":
                    case "thumbstyle":
                    {
                        thumbStyle = value;
                        break;
                    }
                    case "track":
                    case "trackstyle":
                    {
                        trackStyle = value;
                        break;
                    }
                    default:
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// The index order is not the field order: 0 is the track, 1 the thumb, 2 the first button
        /// and 3 the second button. Any other index throws.
        /// </summary>
        public override UiControlStyle this[int index]
        {
            get
            {
                switch(index)
                {
                    case 0:
                    {
                        return trackStyle;
                    }
                    case 1:
                    {
                        return thumbStyle;
                    }
                    case 2:
                    {
                        return firstBtnStyle;
                    }
                    case 3:
                    {
                        return secondBtnStyle;
                    }
                    default:
                    {
                        throw new Exception(index.ToString(CultureInfo.CurrentCulture)+" is out of range!");
                    }
                }
            }
            set
            {
                switch(index)
                {
                    case 0:
                    {
                        trackStyle = value;
                        break;
                    }
                    case 1:
                    {
                        thumbStyle = value;
                        break;
                    }
                    case 2:
                    {
                       firstBtnStyle = value;
                        break;
                    }
                    case 3:
                    {
                        secondBtnStyle = value;
                        break;
                    }
                    default:
                    {
                        throw new Exception(index.ToString(CultureInfo.CurrentCulture)+" is out of range!");
                    }
                }
            }
        }

        #endregion // Public Properties

        #region Protected Properties
        
        protected override string ClassName
        {
            get { return "UiScrollBarStyles"; }
        }

        #endregion // Protected Properties

        #region Protected Methods

        /// <summary>
        /// Both buttons and the thumb bind to the ComboButton style, and the track binds to
        /// ScrollBarTrack.
        /// </summary>
        protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
        {
            UiControlStylesBase.ConnectStyleToManager(firstBtnStyle,styleManager,"ComboButton");
            UiControlStylesBase.ConnectStyleToManager(secondBtnStyle,styleManager,"ComboButton");
            
            UiControlStylesBase.ConnectStyleToManager(thumbStyle,styleManager,"ComboButton");

            UiControlStylesBase.ConnectStyleToManager(trackStyle,styleManager,"ScrollBarTrack");
        }

        /// <summary>
        /// Writes all four parts as one XML string. The key must match the one the protected
        /// constructor reads.
        /// </summary>
        protected void SerializeStyles(SerializationInfo info, StreamingContext context)
        {
            try
            {
                string XmlString = ToXml();
                info.AddValue("UiScrollBarStyles", XmlString);
            }
            catch(Exception e)
            {
                throw e;
            }
        }

        #endregion // Protected Methods

        #region ISerializable Members

        void System.Runtime.Serialization.ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
        {
            SerializeStyles(info,context);
        }

        #endregion // ISerializable Members
    }
}
