/*
 * Implements a check box control whose state lives in one field and changes only through the
 * CheckState setter, which repaints and raises CheckedChanged and CheckStateChanged. A click runs
 * PerformClick, which steps to the next state. Painting looks up a background style and a check
 * style for the current draw state. It then either hands them to an ICheckBoxRenderer chosen by
 * the effective flat style, or draws a slider instead. Change events on the Styles object copy
 * colours, font, alignment and transparency back into the control. The control also works as a
 * grid cell editor, converting between its state and cell values, and a nested painter draws cells
 * without a live control.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Globalization;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Serialization;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using DataDynamics.Shared.SharpGrid;

namespace DataDynamics.SharpUI.Input
{
    /// <summary>
    /// Represents 'UiCheckBox' control.
    /// </summary>
    [LicenseProvider(typeof(Design.DataDynamicsLicenseProvider))]
    [Description("Displays a check box that allows the user to select a true or false condition.")]
    [ToolboxItem(true)]
    [ToolboxBitmap(typeof(UiCheckBox), "ToolboxIcons.CheckBox.ico")]
    [DefaultEvent("CheckedChanged")]
    public class UiCheckBox : UiButtonBase
    {
        #region Fields

        /// <summary>
        /// An unchecked check box 104 by 24, its box on the middle left, drawn in its flat style.
        /// </summary>
        [Description("Initializes a new instance of the UiCheckBox class.")]
        public UiCheckBox() : base()
        {
            ValidateLicense(typeof(UiCheckBox));
            _checkAlign = ContentAlignment.MiddleLeft;
            Size = new Size(104, 24);
            // Runs the Styles setter, which subscribes to the new object's events and hooks the
            // Changed events of its normal styles.
            Styles = new UiCheckBoxStyles();
            // Picks the renderer for the current flat style. OnPaint calls it without a null
            // check, so this has to run before the first paint.
            FlateStyleChanged();
        }

        private EventHandler _checkedChangedEventHandler;
        private EventHandler _checkStateChangedEventHandler;
        private Rectangle _checkBoxRectangle;
        private bool _threeState = false;
        private Image _indeterminateImage = null;
        private ContentAlignment _checkAlign;
        private UiCheckBoxStyles _styles;
        private ICheckBoxRenderer _painter;
        /// <summary>
        /// Written only by the CheckState setter; Checked is derived from it.
        /// </summary>
        private CheckState _checkState = CheckState.Unchecked;

        #endregion

        #region Properties

        #region Check properties

        /// <summary>
        /// Gets or sets the check state.
        /// </summary>
        /// <value>Check state.</value>
        [DefaultValue(CheckState.Unchecked),
         Category("Appearance"),
         Browsable(true),
         Bindable(true),
         RefreshProperties(RefreshProperties.All),
         Description("Indicates the check state of the check box.")]
        public CheckState CheckState
        {
            get { return _checkState; }
            set
            {
                try
                {
                    // Rejects values outside the CheckState enumeration before anything changes.
                    if (!Enum.IsDefined(typeof (CheckState), value))
                        throw new InvalidEnumArgumentException("CheckState", (int) value, typeof (CheckState));

                    // Assigning the current state does nothing and raises no events.
                    if (_checkState == value)
                        return;

                    // Records whether the old state counted as checked, so that CheckedChanged
                    // fires only when the state crosses to or from Unchecked. Unchecked to
                    // Indeterminate raises both events; Checked to Indeterminate raises only
                    // CheckStateChanged.
                    bool checkedChanged = (_checkState != CheckState.Unchecked);
                    _checkState = value;

                    Invalidate();

                    if (checkedChanged != (_checkState != CheckState.Unchecked))
                        OnCheckedChanged(new EventArgs());

                    OnCheckStateChanged(new EventArgs());
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }

        [Category("Behavior"),
        DefaultValue(false),
        Description("Gets or sets a value indicating whether the check box will allow three check states rather than two."),
        Browsable(true)]
        public bool ThreeState
        {
            // Read only by PerformClick and SetData. Changing it leaves the current state as it
            // is, so a box that is Indeterminate stays Indeterminate after ThreeState is turned
            // off, until the next click.
            get { return _threeState; }
            set { _threeState = value; }
        }

        [Description("Determines the location of the check box inside the control."),
        DefaultValue(ContentAlignment.MiddleLeft),
        Category("Appearance"),
        Browsable(true)]
        public ContentAlignment CheckAlign
        {
            get { return _checkAlign; }
            set
            {
                if (!Enum.IsDefined(typeof(ContentAlignment), value))
                    throw new InvalidEnumArgumentException("ContentAlignment", (int)value, typeof(ContentAlignment));
                // Repaints only when the alignment actually changes.
                if (_checkAlign != value)
                {
                    _checkAlign = value;
                    Invalidate();
                }
            }
        }

        [Browsable(true),
         RefreshProperties(RefreshProperties.Repaint),
         Category("Appearance"),
         DefaultValue(false),
         Bindable(true),
         Description("Indicates whether the check box is checked or unchecked."),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Checked
        {
            // Indeterminate counts as checked here.
            get { return CheckState != CheckState.Unchecked; }
            set
            {
                // Setting true always yields Checked, never Indeterminate. Each assignment goes
                // through the CheckState setter and its events.
                if (value) CheckState = CheckState.Checked;
                else CheckState = CheckState.Unchecked;
            }
        }

        private EnumStyle _style = EnumStyle.Normal;

        /// <summary>
        /// How the check is drawn: a box with a tick, or a switch whose knob slides right when
        /// checked.
        /// </summary>
        public enum EnumStyle
        {
            Normal,
            Slider
        }

        [Category("Appearance"), DefaultValue(EnumStyle.Normal)]
        public EnumStyle Style
        {
            get { return _style; }
            set
            {
                // Repaints on every assignment, even when the value is unchanged.
                _style = value;
                Invalidate();
            }
        }

        /// <summary>
        /// The switch: a track twice as wide as it is high at the left of the content, its knob
        /// at the right end when checked, and the text after it.
        /// </summary>
        private void DrawSlider(Graphics g, Rectangle content, string text)
        {
            // The track height is capped at 12 pixels. With a 100 by 24 content area, the track is
            // 24 by 12 and starts 6 pixels below the top, and the knob is a 12 by 12 circle.
            int height = Math.Min(content.Height, 12);
            Rectangle track = new Rectangle(content.Left, content.Top + (content.Height - height) / 2, height * 2, height);
            using (Brush trackBrush = new SolidBrush(Checked ? SystemColors.Highlight : SystemColors.ControlDark))
                g.FillRectangle(trackBrush, track);
            Rectangle knob = new Rectangle(Checked ? track.Right - height : track.Left, track.Top, height, height);
            g.FillEllipse(SystemBrushes.Window, knob);
            g.DrawEllipse(SystemPens.ControlDarkDark, knob);
            // Text starts 4 pixels right of the track and is greyed when the control is disabled.
            Rectangle textBounds = Rectangle.FromLTRB(track.Right + 4, content.Top, content.Right, content.Bottom);
            TextRenderer.DrawText(g, text, Font, textBounds, Enabled ? ForeColor : SystemColors.GrayText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }

        #endregion

        #region Style properties

        [TypeConverter(typeof(ExpandableObjectConverter)),
         Category("Appearance"),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        Description("Gets or sets the style object associated with the check box.")]
        public UiCheckBoxStyles Styles
        {
            get { return _styles; }

            set
            {
                // A null value or the same object is ignored, so Styles cannot be set back to null
                // once assigned.
                if (value == null || _styles == value)
                    return;

                _styles = value;
                // Hooks the normal styles of the new object straight away, before the event
                // subscriptions below are added.
                OnUiStylesCreated(this, new UiControlStyleEventArgs(null, DrawState.Normal));
                _styles.StylesCreated += new UiControlStyleEventHandler(OnUiStylesCreated);
                _styles.StyleChanged += new UiControlStyleEventHandler(OnControlStyleChanged);

                ApplyStyleManager();
            }
        }

        [Category("Appearance"),
        DefaultValue(null),
        Description("The image that will be displayed instead a checkbox when its checked."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Image CheckedImage
        {
            get
            {
                // Returns null when there is no normal check style. The checked image is kept as
                // that style's Image.
                if (!_styles.CheckBoxStyle.CheckStyle(DrawState.Normal))
                    return null;
                return _styles.CheckBoxStyle.Normal.Image;
            }

            set
            {
                // Writes through to the normal check style; with no such style the assignment is
                // dropped.
                UiStyle st = _styles.CheckBoxStyle.Normal;
                if (st == null)
                    return;

                st.Image = value;
            }
        }

        [Category("Appearance"),
        DefaultValue(null),
        Description("The image that will be displayed instead a checkbox when its indeterminate."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Image IndeterminateImage
        {
            get { return _indeterminateImage; }
            set { 
                UiStyle st = _styles.CheckBoxStyle.Normal;
                // Kept in a field and also in the Tag of the normal check style. OnPaint copies it
                // into the Tag of the style for the current draw state.
                _indeterminateImage = value;
                if (st != null)
                    st.Tag = _indeterminateImage;
            }
        }

        [Category("Appearance"),
        DefaultValue(null),
        Description("The image that will be displayed instead a checkbox when its unchecked"),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Image UncheckedImage
        {
            get
            {
                if (!_styles.CheckBoxStyle.CheckStyle(DrawState.Normal))
                    return null;
                // The unchecked image lives in the background options of the normal check style, a
                // separate slot from the checked image.
                return _styles.CheckBoxStyle.Normal.BackOptions.Image;
            }

            set
            {
                UiStyle st = _styles.CheckBoxStyle.Normal;
                if (st == null)
                    return;

                st.BackOptions.Image = value;
            }
        }

        #endregion

        #endregion

        #region Event declarations

        [Category("Property Changed"),
         Description("Occurs when the value of the Checked property changes.")]
        public event EventHandler CheckedChanged
        {
            // Synchronized accessors lock on the instance while handlers are added or removed.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { _checkedChangedEventHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { _checkedChangedEventHandler -= value; }
        }

        [Category("Property Changed"),
         Description("Occurs when the value of the Checked property changes.")]
        public event EventHandler CheckStateChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { _checkStateChangedEventHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { _checkStateChangedEventHandler -= value; }
        }

        #endregion

        #region Events and overrides

        /// <summary>
        /// Represents that the Styles property should be serialized.
        /// </summary>
        /// <returns>True/False value</returns>
        [Description("Indicates whether the Styles property should be persisted.")]
        public bool ShouldSerializeStyles()
        {
            // The designer finds this method by name. Styles is persisted only when the style
            // object reports save flags.
            return _styles.HasSaveFlags();
        }

        /// <summary>
        /// Represents OnCheckedChanged event of the UiCheckBox control.
        /// </summary>
        /// <param name="e">EventArgs object</param>
        protected virtual void OnCheckedChanged(EventArgs e)
        {
            if (_checkedChangedEventHandler != null)
                _checkedChangedEventHandler(this, e);
        }

        /// <summary>
        /// Represents OnCheckStateChanged event of the UiCheckBox control.
        /// </summary>
        /// <param name="e">EventArgs object</param>
        protected virtual void OnCheckStateChanged(EventArgs e)
        {
            if (_checkStateChangedEventHandler != null)
                _checkStateChangedEventHandler(this, e);
        }

        /// <summary>
        /// OnPaint event handler.
        /// </summary>
        /// <param name="e">PaintEventArgs.</param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Nothing is drawn while the control is initializing.
            if (this.Initializing)
                return;

            // Disabled overrides every other state. For style lookup a focused box is treated as
            // hot, but the check renderer still receives the original draw state.
            DrawState drawState = !this.Enabled ? DrawState.Disabled : this.DrawState;
            DrawState checkDrawState = (drawState == DrawState.Focused) ? DrawState.Hot : drawState;
            
            UiStyle backStyle = ButtonPainter.GetControlStyle(_styles.BackgroundStyle, checkDrawState, this, false);
            string text = DrawingHelpers.GetCheckBoxText(this, backStyle);

            _painter.DrawBackground(e.Graphics, ClientRectangle, text, backStyle, checkDrawState);

            Rectangle rcContent = this.ClientRectangle;
            UiStyleInfo box;

            if (backStyle != null)
            {
                box = new UiStyleInfo(backStyle);
                // Narrows the drawing area to what the background style leaves for content.
                // Without a background style the whole client area is used.
                rcContent = box.GetContentRectangle(this.ClientRectangle);
            }

            // Keeps one pixel clear on every side.
            rcContent.Inflate(-1, -1);

            UiStyle checkStyle = ButtonPainter.GetControlStyle(_styles.CheckBoxStyle, checkDrawState, this, true);

            // Applies only when three-state is on, the box is indeterminate, it is not in the
            // normal draw state, and the style has no Tag yet. A clone of the image is stored, not
            // the image itself.
            if (ThreeState && CheckState == CheckState.Indeterminate && drawState != DrawState.Normal
                && IndeterminateImage != null && checkStyle.Tag == null)
                checkStyle.Tag = IndeterminateImage.Clone();

            if (_style == EnumStyle.Slider)
                DrawSlider(e.Graphics, rcContent, text);
            else
                _painter.DrawCheckBox(e.Graphics, rcContent, checkStyle, backStyle != null ? backStyle.BackColor : Color.Empty, _checkState, drawState);

            // Non-system flat styles clip the control to the rounded outline of the check style;
            // the system style uses the plain client rectangle.
            if (GetEffectiveFlatStyle() != UiFlatStyle.System)
                Region = Drawing.CreateRoundedRegion(this.ClientRectangle, checkStyle);
            else
                Region = new Region(ClientRectangle);

            base.OnPaint(e);

            // Both styles were obtained for this paint and are released only after base.OnPaint
            // has run.
            ButtonPainter.DisposeStyle(checkStyle);
            ButtonPainter.DisposeStyle(backStyle);
        }

        /// <summary>
        /// OnClick event handler.
        /// </summary>
        /// <param name="e">EventArgs.</param>
        protected override void OnClick(EventArgs e)
        {
            // The state changes before base.OnClick runs, so Click handlers already see the new
            // state.
            PerformClick();
            base.OnClick(e);
        }

        /// <summary>
        /// OnFlatStyleChanged event handler.
        /// </summary>
        /// <param name="e">EventArgs.</param>
        protected override void OnFlatStyleChanged(EventArgs e)
        {
            base.OnFlatStyleChanged(e);
            // Swaps the renderer so the next paint uses the new flat style.
            FlateStyleChanged();
        }

        /// <summary>
        /// OnGotFocus event handler.
        /// </summary>
        /// <param name="e">EventArgs.</param>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
        }

        protected override UiControlStylesBase ControlUIStyles
        {
            get
            {
                return _styles;
            }
        }

        #endregion

        #region Methods

        private void FlateStyleChanged()
        {
            // System maps to the themed painter, Standard and Office2003 to the flat painter,
            // Popup and Flat to their own renderers, and anything else to the content renderer.
            // Each renderer is given this control.
            switch (GetEffectiveFlatStyle())
            {
                case UiFlatStyle.System:
                    _painter = new XpCheckBoxPainter(this);
                    break;
                case UiFlatStyle.Standard:
                case UiFlatStyle.Office2003:
                    _painter = new FlatCheckBoxPainter(this);
                    break;
                case UiFlatStyle.Popup:
                    _painter = new StatefulCheckBoxRenderer(this);
                    break;
                case UiFlatStyle.Flat:
                    _painter = new FlatCheckBoxRenderer(this);
                    break;
                default:
                    _painter = new ContentCheckBoxRenderer(this);
                    break;
            }
        }

        private void OnStyleChanged(object sender, UiStyleChangedEventArgs e)
        {
            // Without a normal background style there is nothing to copy, so only a repaint is
            // requested.
            if (!_styles.BackgroundStyle.CheckStyle(DrawState.Normal))
            {
                Invalidate();
                return;
            }

            UiStyle backStyle = _styles.BackgroundStyle.Normal;

            // An empty colour means the colour is not set, so the control's own colour is left
            // alone. Equal colours are skipped.
            Color color = backStyle.BackColor;
            if (color != Color.Empty && color != this.BackColor)
                this.BackColor = color;

            color = backStyle.ForeColor;
            if (color != Color.Empty && color != this.ForeColor)
                this.ForeColor = color;

            // Acts only when the alpha level is among the changed properties. Any level other than
            // 255 turns transparency on.
            if ((e.ChangedProperties & StyleProperties.BackAlphaLevel) != 0)
               this.UseTransparency = backStyle.BackOptions.AlphaLevel != 255;

            // A Default text alignment leaves TextAlign untouched.
            if (backStyle.TextFormat.TextAlignment != Alignment.Default)
            {
                if (ButtonPainter.TextAlignToContentAlignment(backStyle.TextFormat.TextAlignment) != this.TextAlign)
                    this.TextAlign = ButtonPainter.TextAlignToContentAlignment(backStyle.TextFormat.TextAlignment);
            }

            const StyleProperties ChangedProps = 
                StyleProperties.FontData | StyleProperties.FontName | StyleProperties.FontSize |
                 StyleProperties.FontStyle | StyleProperties.FontGdiCharSet;

            // Acts only on font-related changes. fontUpdating stops a nested call from rebuilding
            // the font while this one is being applied, and a null result leaves the font
            // unchanged.
            if (!fontUpdating && ((e.ChangedProperties & ChangedProps) != 0))
            {
                fontUpdating = true;
                Font fnt = ButtonPainter.CreateFontFromData(backStyle.FontData, this.Font);
                if(fnt != null)
                    this.Font = fnt;
                fontUpdating = false;
            }

            this.Invalidate();
        }

        private void OnControlStyleChanged(object sender, UiControlStyleEventArgs e)
        {
            Invalidate();
        }

        private void OnUiStylesCreated(object sender, UiControlStyleEventArgs e)
        {
            // Hooks OnStyleChanged to each normal style that exists. Only the background style
            // affects transparency.
            if (_styles.BackgroundStyle.CheckStyle(DrawState.Normal))
            {
                _styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(this.OnStyleChanged);
                UpdateTransparency();
            }
           
            if(_styles.CheckBoxStyle.CheckStyle(DrawState.Normal))
                _styles.CheckBoxStyle.Normal.Changed += new UiStyleChangedEventHandler(this.OnStyleChanged);

            Invalidate();
        }

        private void PerformClick()
        {
            // The three-state order is Unchecked, Checked, Indeterminate, then back to Unchecked.
            // In two-state mode the box toggles, and a box still Indeterminate from earlier
            // three-state use goes to Unchecked.
            if (_threeState)
            {
                if (_checkState == CheckState.Unchecked)              
                    CheckState = CheckState.Checked;                
                else if (_checkState == CheckState.Indeterminate)                
                    CheckState = CheckState.Unchecked;                
                else
                    CheckState = CheckState.Indeterminate;
            }
            else
            {
                if (_checkState == CheckState.Unchecked)
                    CheckState = CheckState.Checked;
                else
                    CheckState = CheckState.Unchecked;
            }
        }

        #endregion

        #region ------------------------- Cell Editor Support ------------------------------

        private ICellEditorHost m_host;

        internal protected override void AttachTo(ICellEditorHost host, object initData)
        {
            this.m_host = host;
            base.AttachTo(host, initData);

            // As a cell editor the box is always two-state and shows no text. The host is notified
            // only after these settings are made.
            this.ThreeState = false;

            this.Name = "UiCheckBoxCellEditor";
            this.TabIndex = 0;
            this.Text = string.Empty;
            m_host.CellEditorEventsSink.OnCellEditorCreated();
        }

        internal protected override Value GetData(ValueVersion version)
        {
            Value value;
            value = new Value(); 
            // Without value items, the cell value is the plain Checked flag. With them, it is the
            // DisplayValue of the first item whose Value equals Checked; if no item matches, the
            // Value is returned as newly created.
            if (this.ValueItems == null)
            {
                value.V = Checked;                
            }
            else
            {
                foreach (ValueItem item in this.ValueItems.Items)
                {
                    if (item.Value.Equals(Checked))
                    {
                        value.V = item.DisplayValue;
                        break;
                    }
                }
            }
            return value;
        }

        internal protected override void SetData(Value data, ValueVersion version)
        {
            if (data.IsNull())
            {
                // A null cell becomes Indeterminate only in three-state mode. After AttachTo,
                // which turns ThreeState off, it becomes Unchecked.
                this.CheckState = ThreeState ? CheckState.Indeterminate : CheckState.Unchecked;
            }
            else
            {
                try
                {
                    // Only a boxed bool unboxes here. Any other type, for example a boxed int 1,
                    // throws InvalidCastException and leaves the box Unchecked.
                    Checked = (bool)data.V;
                }
                catch (InvalidCastException)
                {
                    this.CheckState = CheckState.Unchecked;
                }
            }
        }

        protected override bool WillProcessKey(Keys keyData)
        {
            bool bReturn = true;

            Keys key = keyData;
            // Navigation and edit-ending keys return false and Clear and Delete return true. Every
            // other key is decided by the base class.
            switch (key)
            {
                case Keys.Left:
                case Keys.Right:
                case Keys.Down:
                case Keys.Up:
                case Keys.Enter:
                case Keys.Tab:
                case Keys.Escape:
                case Keys.End:
                case Keys.Home:
                case Keys.PageDown:
                case Keys.PageUp:
                case Keys.BrowserBack:
                case Keys.BrowserForward:
                    bReturn = false; break;
                case Keys.Clear:
                case Keys.Delete:
                    break;
                default:
                    bReturn = base.WillProcessKey(keyData);
                    break;
            }

            return bReturn;
        }

        internal protected override ValueItems ValueItems
        {
            get { return base.ValueItems; }
            set
            {
                base.ValueItems = value;
                if (base.ValueItems == null)
                    return;
                // Items whose Value is true set the true text and the checked image, and items
                // whose Value is false set the false text and the unchecked image. Other items are
                // ignored, and a later item with the same Value overwrites an earlier one.
                foreach (ValueItem item in base.ValueItems.Items)
                {
                    if (item.Value.Equals(true))
                    {
                        Styles.BackgroundStyle.Normal.TextFormat.TrueText = item.DisplayValue.ToString();
                        this.CheckedImage = item.DisplayPicture;
                    }
                    else if (item.Value.Equals(false))
                    {
                        Styles.BackgroundStyle.Normal.TextFormat.FalseText = item.DisplayValue.ToString();
                        this.UncheckedImage = item.DisplayPicture;
                    }
                }
            }
        }

        internal protected override ICellEditorPainter CellPainter
        {
            get 
            {
                // Each read builds a new painter holding the check style and value items as they
                // are at that moment. A painter assigned through the setter goes to the base class
                // and is not returned here.
                return new CellEditorPainter(this);
            }
            set { base.CellPainter = value; }
        }

        class CellEditorPainter : ICellEditorPainter
        {
            private ICheckBoxRenderer m_CurrentPainter;
            /// <summary>
            /// Starts at Default with no painter, so the first Draw always creates one.
            /// </summary>
            private UiFlatStyle m_CurrentStyle = UiFlatStyle.Default;

            private UiStyle m_CheckStyle = null;
            private ValueItems m_ValueItems = null;
            private Drawing m_DrawingHelper = null;

            private void m_setPainter(UiFlatStyle flatStyle)
            {
                // Reuses the renderer while the flat style is unchanged. The mapping matches
                // FlateStyleChanged, but these renderers are built without a control.
                if (m_CurrentStyle == flatStyle && m_CurrentPainter != null)
                    return;
                m_CurrentStyle = flatStyle;

                switch (m_CurrentStyle)
                {
                    case UiFlatStyle.System:
                        m_CurrentPainter = new XpCheckBoxPainter();
                        break;
                    case UiFlatStyle.Standard:
                    case UiFlatStyle.Office2003:
                        m_CurrentPainter = new FlatCheckBoxPainter();
                        break;
                    case UiFlatStyle.Popup:
                        m_CurrentPainter = new StatefulCheckBoxRenderer();
                        break;
                    case UiFlatStyle.Flat:
                        m_CurrentPainter = new FlatCheckBoxRenderer();
                        break;
                    default:
                        m_CurrentPainter = new ContentCheckBoxRenderer();
                        break;
                }
            }

            public CellEditorPainter(UiCheckBox checkBox)
            {
                this.m_CheckStyle = checkBox.Styles.CheckBoxStyle.Normal;
                this.m_ValueItems = checkBox.ValueItems;
                // The text-drawing helper is created only when value items exist, since only then
                // is text drawn.
                if (this.m_ValueItems != null)
                    this.m_DrawingHelper = new Drawing(new GDIObjectCache());
            }

            [Description("Draws the check box on the specified surface, within the specified bounds.")]
            void ICellEditorPainter.Draw(Graphics gr, Value data, object displayValue,
                UiStyle style, UiFlatStyle flatStyle, Rectangle rc)
            {
                CheckState checkState = CheckState.Unchecked;
                DrawState state = DrawState.Normal;

                this.m_setPainter(flatStyle);

                bool valueItemFound = false;
                string displayStr = string.Empty;
                // A value that throws FormatException on conversion leaves the box Unchecked.
                try
                {
                    // 2 is CheckState.Indeterminate and is used for a null cell. Otherwise the
                    // value is converted to an integer and cast, so true gives 1, which is
                    // Checked.
                    int checkStateValue = 2;
                    if (this.m_ValueItems == null)
                    {
                        if (data.IsNull() == false)
                            checkStateValue = Convert.ToInt32(data.V, CultureInfo.CurrentCulture);
                        checkState = (CheckState)checkStateValue;
                    }
                    else
                    {
                        // With value items, the cell is matched by DisplayValue, and the image and
                        // alignment are written into the style passed in.
                        style.ImageAlignment = ImageAlignment.MiddleCenter;
                        ValueItem itemValue = null;
                        foreach (ValueItem item in this.m_ValueItems.Items)
                        {
                            if (item.DisplayValue.Equals(data.V))
                            {
                                itemValue = item;
                                break;
                            }
                        }
                        // When no item matches, a check box is drawn, and it is Unchecked.
                        if (itemValue != null)
                        {
                            valueItemFound = true;
                            displayStr = itemValue.DisplayValue.ToString();
                            style.Image = itemValue.DisplayPicture;
                        }
                    }
                }
                catch (FormatException)
                {
                }

                Region region = gr.Clip;
                // Limits the drawing rectangle to the visible clip bounds, rounded outward to
                // whole pixels.
                Rectangle rect = Rectangle.Ceiling(region.GetBounds(gr));
                rc = Rectangle.Intersect(rc, rect);
                if (valueItemFound)
                {
                    m_DrawingHelper.DrawTextItem(gr, style, rc, displayStr);
                }
                else
                {
                    // Always drawn in the Normal draw state, using the check style captured at
                    // construction.
                    m_CurrentPainter.DrawCheckBox(gr, rc, m_CheckStyle, Color.Empty, checkState, state);
                }
            }

            ICellEditorPaintLayout ICellEditorPainter.PaintLayout
            {
                get { return new CellPaintLayout(); }
            }

            internal class CellPaintLayout : ICellEditorPaintLayout
            {
                /// <summary>
                /// Cells report a fixed 18 by 18 size whatever their value or style, and whatever
                /// width or height is given.
                /// </summary>
                private const int DefWidth = 18;
                public Size GetSize(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle)
                {
                    return new Size(DefWidth, DefWidth);
                }

                public int GetWidth(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int height)
                {
                    return DefWidth;
                }

                public int GetHeight(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int width)
                {
                    return DefWidth;
                }
            }

        }
        #endregion
    }
}
