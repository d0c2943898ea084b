/*
 * Holds the two styles a UiSlider paints with, one for the background and one for the thumb, and
 * exposes them by property, by name and by index. Init builds both with callbacks that fill in
 * per-draw-state defaults from system colors and raise OnStylesCreated after each one. The same
 * names, "Slider.Background" and "Slider", are used when building the styles, when looking them up
 * by name and when connecting to a style manager. Serialization stores the whole collection as one
 * XML string under a single key. It rebuilds the collection by running Init again before loading
 * that XML.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
    /// <summary>
    /// Represents a collection of <see cref="UiSlider"/> styles configured for different states
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(UiStylesTypeConverter))]
    [Description("The UiSliderStyles is a collection of the UiSlider styles.")]
    public class UiSliderStyles : UiControlStylesBase, ISerializable
    {
        private const int ArrowBoxWidth = 2;

        /// <summary>
        /// Thumb style, exposed as ThumbStyle and under the name "Slider".
        /// </summary>
        private UiControlStyle uiSlider;
        /// <summary>
        /// Background style, exposed as BackgroundStyle and under the names "Slider.Background" and
        /// "Background".
        /// </summary>
        private UiControlStyle uiSliderBackground;

        internal UiSliderStyles()
        {
            Init();
        }

        protected UiSliderStyles(SerializationInfo info, StreamingContext context) : this()
        {
            try
            {
                // The key must match the one SerializeStyles writes.
                string data = info.GetString("UiSliderStyles");
                // Chaining to this() already ran Init; running it again here means FromXml always
                // loads onto freshly built styles.
                Init();
                FromXml(data);
            }
            catch(System.Exception)
            {
                throw;
            }
        }

        private void Init()
        {
            // Each style gets a callback that fills in defaults for a draw state, plus a set of
            // border edges: right and bottom for the background, top and right for the thumb.
            uiSliderBackground = new UiControlStyle("Slider.Background",new UiProcessStyleDefaultValues(ProcessStyleBackground),
                BorderEdges.Right | BorderEdges.Bottom);
            uiSlider = new UiControlStyle("Slider",new UiProcessStyleDefaultValues(ProcessStyleSlider),
                BorderEdges.Top | BorderEdges.Right);
        }

        private void ProcessStyleBackground(UiStyle style,DrawState drawState)
        {
            // Only Normal applies the shared defaults; Focused and Disabled change just a few
            // properties, and other states are left unchanged here.
            switch(drawState)
            {
                case DrawState.Normal:
                    DefaultStyle(style);
                    style.ForeColor = System.Drawing.SystemColors.ControlText;
                    style.BackOptions.ImageAlignment = ImageAlignment.StretchAll;
                    break;

                case DrawState.Focused:
                    style.Border.Style = BorderStyle.Gradient;
                    break;

                case DrawState.Disabled:
                    style.Border.Color = System.Drawing.SystemColors.ControlDark;
                    style.BackColor = System.Drawing.SystemColors.Control;
                    style.ForeColor = System.Drawing.SystemColors.ControlDark;
                    break;
            }

            // Raised for every draw state, including those the switch leaves untouched.
            OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
        }

        private void ProcessStyleSlider(UiStyle style,DrawState drawState)
        {
            // Normal takes the defaults on a control-colored back, Hot and Focused switch to
            // highlight colors, and Disabled is left as it is.
            switch(drawState)
            {
                case DrawState.Normal:
                    DefaultStyle(style);
                    style.BackColor = System.Drawing.SystemColors.Control;
                    break;

                case DrawState.Hot:
                    style.BackColor = ColorHelper.LighterHighlightColor;
                    style.Border.Color = System.Drawing.SystemColors.Highlight;
                    style.ForeColor = System.Drawing.SystemColors.ControlText;
                    break;

                case DrawState.Focused:
                    style.Border.Color = System.Drawing.SystemColors.Highlight;
                    style.BackColor = ColorHelper.LightHighlightColor;
                    style.ForeColor = System.Drawing.Color.Black;
                    break;

                case DrawState.Disabled:
                    break;
            }

            OnStylesCreated(new UiControlStyleEventArgs(style,drawState));
        }

        /// <summary>
        /// The shared Normal-state look for both styles: a 1-pixel Gradient2 border in ControlDark,
        /// a gradient fill and black text.
        /// </summary>
        private void DefaultStyle(UiStyle style)
        {
            style.Border.Width = 1;
            style.Border.Style = BorderStyle.Gradient2;
            style.BackOptions.Style = FillStyle.Gradient;
            style.Border.Color = System.Drawing.SystemColors.ControlDark;
            style.ForeColor = System.Drawing.Color.Black;
        }

        #region Properties

        [Description("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public UiControlStyle ThumbStyle
        {
            get{return uiSlider;}
            set{uiSlider = value;}
        }

        [Description("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public UiControlStyle BackgroundStyle
        {
            get{return uiSliderBackground;}
            set{uiSliderBackground = value;}
        }

        [Browsable(false)]
        public override int Count
        {
            // Fixed at 2, matching the two slots the indexers serve.
            get{return 2;}
        }

        public override UiControlStyle this[string styleName]
        {
            get
            {
                // Names are compared case-insensitively using the invariant culture, and
                // "Background" is an alias for "Slider.Background"; a null name throws from
                // ToLower.
                switch(styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
                {
                    case "slider.background":
                    case "background":
                        return uiSliderBackground;
                    case "slider":
                        return uiSlider;
                }

                // Unknown names return null here, and the setter ignores them.
                return null;
            }
            set
            {
                switch(styleName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
                {
                    case "slider.background":
                    case "background":
                        uiSliderBackground = value;
                        break;

                    case "slider":
                        uiSlider = value;
                        break;
                }
            }
        }

        public override UiControlStyle this[int index]
        {
            get
            {
                // Index 0 is the background and 1 the thumb, in the same order on get and set; any
                // other index throws a plain Exception that names it.
                switch(index)
                {
                    case 0:
                        return uiSliderBackground;

                    case 1:
                        return uiSlider;

                    default:
                        throw new System.Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
                }
            }
            set
            {
                switch(index)
                {
                    case 0:
                        uiSliderBackground = value;
                        break;

                    case 1:
                        uiSlider = value;
                        break;

                    default:
                        throw new System.Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
                }
            }
        }

        protected override string ClassName
        {get{return "UiSliderStyles";}}

        #endregion

        protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
        {
            // Registered under the same names Init gives the styles.
            ConnectStyleToManager(uiSliderBackground,styleManager,"Slider.Background");
            ConnectStyleToManager(uiSlider,styleManager,"Slider");
        }

        #region Serialization
		
        protected void SerializeStyles(SerializationInfo info, StreamingContext context)
        {
            try
            {
                // Both styles go into one XML string stored under "UiSliderStyles", the key the
                // deserialization constructor reads back.
                string data = ToXml();
                info.AddValue("UiSliderStyles",data);
            }
            catch(System.Exception e)
            {
                throw e;
            }
        }

        #region ISerializable Members

        /// <summary>
        /// Explicit implementation, so serializers reach SerializeStyles through the interface.
        /// </summary>
        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
        {
            this.SerializeStyles(info,context);
        }

        #endregion

        #endregion
    }
}
