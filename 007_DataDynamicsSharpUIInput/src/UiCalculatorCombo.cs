/*
 * Provides a numeric entry combo that hosts a borderless numeric text box as a child and a
 * calculator dropdown. Whenever the control lacks focus and the dropdown is closed, the child sits
 * at a separate position and OnPaint draws the formatted Value itself. Gaining focus or opening
 * the dropdown moves the child to the editor position so the user types into it. Each opening
 * builds a new CalculatorDropDown seeded with the current value or with a pending operator; its
 * Change event writes the display text back into the edit box, and its Deactivate event closes it.
 * The same control serves as a grid cell editor, exchanging its contents as text with the host.
 */
namespace DataDynamics.SharpUI.Input
{
    #region Using directives

    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Design;
    using System.Windows.Forms;
    using DataDynamics.InternalClasses;
    using DataDynamics.Shared;
    using DataDynamics.SharpUI.Input.Design;
    using DataDynamics.Shared.SharpGrid;

    #endregion

    #region UiCalculatorCombo class

    /// <summary>
    /// Control for numeric data entry with a dedicated editbox and dropdown menu with Windows calculator.
    /// </summary>
    [
    ToolboxBitmap(typeof(UiCalculatorCombo), "ToolboxIcons.Calculator.ico"),
    DefaultProperty("Value"),
    LicenseProvider(typeof(DataDynamicsLicenseProvider)),
    DefaultEvent("ValueChanged"),
    ToolboxItem(true)
    ]
    public class UiCalculatorCombo : UiComboBase
    {
        #region Fields

        /// <summary>
        /// Cached font currently applied to the edit box; OnPaint releases it before fetching a new
        /// one, and Dispose releases it, so at most one reference is held at a time.
        /// </summary>
        private FontRef mFontRef;
        private UiNumericTextBoxBase mEditBox = null;
        private CalculatorDropDown mCalculatorDropDown = null;
        /// <summary>
        /// Edit box location used while focused or while the dropdown is open; PlaceEditor
        /// recomputes it on every resize.
        /// </summary>
        private Point _mEditorPosition = Point.Empty;
        /// <summary>
        /// Edit box location used while unfocused with the dropdown closed, when the combo paints
        /// the value itself.
        /// </summary>
        private Point _mEditPosition = Point.Empty;
        /// <summary>
        /// Lets the first focused paint move the edit box to the editor position once, after which
        /// focus and dropdown handlers manage its location.
        /// </summary>
        private bool mInitEditorPosition = true;
        /// <summary>
        /// Grid host passed to AttachTo; only set when the control is used as a cell editor.
        /// </summary>
        private ICellEditorHost mHost = null;

        #endregion

        #region ValueChanged event

        /// <summary>
        /// Backing delegate for ValueChanged, raised from OnValueChanged when the edit box reports
        /// a value change.
        /// </summary>
        private EventHandler mValueChanged;

        /// <summary>
        /// Occurs when the Value property has been changed in some way.
        /// </summary>
        [
        Category("Behavior"),
        Description("Occurs when the Value property has been changed in some way.")
        ]
        public event EventHandler ValueChanged
        {
            add { mValueChanged += value; }
            remove { mValueChanged -= value; }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="UiCalculatorCombo"/> class.
        /// </summary>
        [Description("Initializes a new instance of the UiCalculatorCombo class.")]
        public UiCalculatorCombo()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Checks the license, then builds the child edit box and hooks its key, value, mouse and
        /// wheel events before placing it. The combo itself is made non-selectable so keyboard
        /// focus rests on the child. OnResize runs before the box is added so both positions are
        /// computed and a location is set. Save flags are reset at the end so the constructor
        /// defaults are not persisted by the designer.
        /// </summary>
        private void InitializeComponent()
        {
            ValidateLicense(typeof(UiCalculatorCombo));

            this.SuspendLayout();

            // Set default styles
            SetStyle(ControlStyles.Selectable, false);
            ResizeRedraw = true;
            this.Styles.DropDownStyles = new UiSimpleControlStyles("UiButtonStyles");

            try
            {
                // 
                // mEditBox
                // 
                this.mEditBox = new UiNumericTextBoxBase();
                this.mEditBox.AutoSize = false;
                this.mEditBox.Name = "SGCalcEditBox";
                this.mEditBox.TabIndex = 0;
                this.mEditBox.Text = this.Text;
                this.mEditBox.TextAlign = HorizontalAlignment.Left;
                this.mEditBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.mEditBox.ForeColor = this.ForeColor;
                //
                this.mEditBox.KeyDown += this.mEditBox_KeyDown;
                this.mEditBox.ValueChanged += this.mEditBox_ValueChanged;
                this.mEditBox.MouseEnter += this.mEditBox_MouseEnterLeave;
                this.mEditBox.MouseLeave += this.mEditBox_MouseEnterLeave;
                this.mEditBox.MouseWheel += this.mEditBox_MouseWheel;

                //
                this.OnResize(EventArgs.Empty);
                //
                this.mEditBox.Visible = true;

                this.mEditBox.ContextMenu = this.ContextMenu;
                this.mEditBox.Parent = this;
                this.Controls.Add(this.mEditBox);

                this.Styles.ResetAllSaveFlags();
                this.ResumeLayout(false);

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        #endregion

        #region Props

        #region Properties.Format

        /// <summary>
        /// Specifies the format for displaying numbers.
        /// </summary>
        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Category("Appearance"),
        Description("Specifies the format for displaying numbers."),
        Editor(typeof(UiStringFormatDesigner), typeof(UITypeEditor))
        ]
        public string Format
        {
            get
            {
                // The format lives in the Normal state of the background style; when that state
                // has no style, an empty string is reported instead of reading it.
                if (Styles.BackgroundStyle.HasStyle(DrawState.Normal))
                {
                    return Styles.BackgroundStyle.Normal.TextFormat.CustomFormat;
                }
                return string.Empty;
            }
            set
            {
                // Null is stored as an empty string so the paint code always sees a non-null
                // custom format here.
                if (value == null)
                {
                    value = string.Empty;
                }

                Styles.BackgroundStyle.Normal.TextFormat.CustomFormat = value;

                // Repaint so the unfocused display, which is drawn with this format, picks up the
                // change.
                Invalidate();
            }
        }

        #endregion

        #region SelectAll method

        /// <summary>
        /// Selects all text in the editable portion of the control.
        /// </summary>
        [Description("Selects all text in the editable portion of the control.")]
        public void SelectAll()
        {
            // Text selection and editing members forward to the child edit box, since it holds the
            // actual text.
            mEditBox.SelectAll();
        }
        #endregion

        #region Properties.SelectionStart

        /// <summary>
        /// Gets or sets the starting point of text selected in the control.
        /// </summary>
        [
        Description("Gets or sets the starting point of text selected in the control."),
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public int SelectionStart
        {
            get { return mEditBox.SelectionStart; }
            set { mEditBox.SelectionStart = value; }
        }

        #endregion

        #region Properties.SelectionLength

        /// <summary>
        /// Gets or sets the number of characters selected in the editable portion of the control.
        /// </summary>
        [
        Description("Gets or sets the number of characters selected in the editable portion of the control."),
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public int SelectionLength
        {
            get { return mEditBox.SelectionLength; }
            set { mEditBox.SelectionLength = value; }
        }

        #endregion

        #region Properties.SelectedText

        /// <summary>
        /// Gets or sets a value indicating the currently selected text in the control.
        /// </summary>
        [
        Description("Gets or sets a value indicating the currently selected text in the control."),
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public string SelectedText
        {
            get { return mEditBox.SelectedText; }
            set
            {
                try
                {
                    mEditBox.SelectedText = value;
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }

        #endregion

        #region Properties.Styles

        /// <summary>
        /// Gets or sets the UiComboBoxStyles object associated with the calculator control.
        /// </summary>
        [
        Category("Appearance"),
        Description("Gets or sets the UiComboBoxStyles object associated with the calculator control."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        TypeConverter(typeof(ExpandableObjectConverter))
        ]
        public UiComboBoxStyles Styles
        {
            // Styles is a typed view of the base class's BaseStyles; the setter also subscribes a
            // repaint to StyleChanged on the new object.
            get { return BaseStyles; }
            set
            {
                this.BaseStyles = value;
                Styles.StyleChanged +=
                    delegate(object sender, UiControlStyleEventArgs e)
                        {
                            Invalidate();
                        };
                Invalidate();
            }
        }

        #endregion
    
        #region ShouldSerializeStyles method

        /// <summary>
        /// Indicates whether the Styles property should be persisted.
        /// </summary>
        [Description("Indicates whether the Styles property should be persisted.")]
        public bool ShouldSerializeStyles()
        {
            // The designer persists Styles only when some style carries save flags, so untouched
            // defaults are left out.
            return Styles.HasSaveFlags();
        }
        #endregion

        #region Properties.Value

        /// <summary>
        /// The current numeric value of the control.
        /// </summary>
        [
        Category("Appearance"),
        Description("The current numeric value of the control."),
        DefaultValue(0.0),
        Bindable(true)
        ]
        public double Value
        {
            get { return mEditBox.Value; }
            set
            {
                // Assigning the same value does nothing: no repaint and no TextChanged.
                if (mEditBox.Value == value) return;
                mEditBox.Value = value;
                // While the edit box has focus it shows the value itself; otherwise the combo
                // draws the value and must repaint. Design mode always repaints because the
                // designer shows the painted display.
                if (!Focused || DesignMode)
                {
                    Invalidate();
                }
                // ValueChanged is not raised here directly; it comes only through the edit box's
                // ValueChanged handler.
                OnTextChanged(EventArgs.Empty);
            }
        }

        #endregion

        #region Properties.Text

        [
        Bindable(false),
        EditorBrowsable(EditorBrowsableState.Never),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public override string Text
        {
            get
            {
                // Guards calls made before InitializeComponent has created the edit box, returning
                // an empty string.
                if (mEditBox == null) return string.Empty;
                return mEditBox.Text;
            }
            set
            {
                mEditBox.Text = value;
            }
        }

        /// <summary>
        /// Focus is reported from the child edit box, because OnGotFocus hands focus to it; before
        /// the box exists the base answer is used. Value, OnPaint, OnResize and WillProcessKey rely
        /// on this.
        /// </summary>
        public override bool Focused
        {
            get
            {
                if (mEditBox == null) return base.Focused;
                return mEditBox.Focused;
            }
        }

        #endregion

        #region Property: RightToLeft

        public override RightToLeft RightToLeft
        {
            get { return base.RightToLeft; }
            set
            {
                // Setting the current direction is a no-op; otherwise the edit box is kept in the
                // same direction as the combo.
                if (base.RightToLeft == value) return;
                if (mEditBox != null)
                    mEditBox.RightToLeft = value;
                base.RightToLeft = value;
            }
        }

        #endregion

        #region Property: TextAlign

        /// <summary>
        /// Gets or sets how text is aligned in a TextBox control.
        /// </summary>
        [
            Description("Gets or sets how text is aligned in a TextBox control."),
            Category("Appearance"),
            DefaultValue(HorizontalAlignment.Left),
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public new HorizontalAlignment TextAlign
        {
            get
            {
                // The alignment is read from the Normal style when present, converting text
                // alignment to StringAlignment and then to HorizontalAlignment; otherwise the edit
                // box's own alignment is returned.
                if (Styles.BackgroundStyle.HasStyle(DrawState.Normal))
                {
                    UiStyle normal = Styles.BackgroundStyle.Normal;
                    StringAlignment sf = ButtonPainter.TextAlignToStringAlignment(normal.TextFormat.TextAlignment);
                    return ButtonPainter.StringAlignToHorizontalAlignment(sf);
                }
                return mEditBox.TextAlign;
            }
            set
            {
                // Values outside HorizontalAlignment are rejected with
                // InvalidEnumArgumentException before anything is changed.
                if (!Enum.IsDefined(typeof(HorizontalAlignment), value))
                {
                    throw new InvalidEnumArgumentException("TextAlign", (int)value, typeof(HorizontalAlignment));
                }
                if (mEditBox.TextAlign != value)
                {
                    mEditBox.TextAlign = value;
                    // The style alignment is computed with the effective right-to-left setting, so
                    // the painted display and the edit box use the same side.
                    RightToLeft rtd = ButtonPainter.GetEffectiveRightToLeft(this);
                    Styles.BackgroundStyle.Normal.TextFormat.TextAlignment = ButtonPainter.HorizontalToTextAlignment(value, rtd);
                }
            }
        }
        #endregion

        #endregion

        #region Events

        #region ValueChanged

        /// <summary>
        /// Raises ValueChanged with this control as sender; it is a no-op when no handler is
        /// attached.
        /// </summary>
        protected virtual void OnValueChanged(EventArgs e)
        {
            if (mValueChanged != null)
                mValueChanged(this, e);
        }

        #endregion

        #region OnPaint

        /// <summary>
        /// This member overrides <see cref="System.Windows.Forms.Control.OnPaint"/>.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Painting is skipped entirely while the control is initializing.
            if (Initializing) return;

            base.OnPaint(e);

            DrawState st = this.BackgroundDrawState;
            UiStyle style = ButtonPainter.GetControlStyle(Styles.BackgroundStyle, st, this, false);

            // Non-system flat styles clip the control to a rounded region built from the style;
            // the system style uses the plain client rectangle.
            if (GetEffectiveFlatStyle() != UiFlatStyle.System)
            {
                Region = DataDynamics.Shared.Drawing.CreateRoundedRegion(ClientRectangle, style);
            }
            else
            {
                Region = new Region(ClientRectangle);
            }

            string txt;

            // Unfocused with the dropdown closed, or in the designer, the value is drawn as
            // caption text; otherwise the native edit box is styled and shown.
            if (DesignMode || (!Focused && !IsDropDownOpened))
            {
                txt = (style.TextFormat.CustomFormat ?? string.Empty);
                // A non-empty custom format on a style whose format type is still 0 is switched to
                // FormatType.Custom, so Format applies it to the value below.
                if (txt.Length > 0 && style.TextFormat.Type == 0)
                {
                    style.TextFormat.CustomFormat = txt;
                    style.TextFormat.Type = FormatType.Custom;
                }

                txt = style.TextFormat.Format(mEditBox.Value);
                ButtonPainter.DrawCaptionText(e.Graphics, this.EditorRectangle, this, style, txt);
                // The style object returned by GetControlStyle is disposed after each use in both
                // branches of this method.
                ButtonPainter.DisposeStyle(style);
            }
            else
            {
                ButtonPainter.DrawEditorBackground(e.Graphics, this, this.EditorRectangle, this.ButtonRectangle, style);

                // Draw native control
                ButtonPainter.ApplyTextBoxStyle(mEditBox, style);

                // Draws a one-pixel frame in the edit box's back color just outside it. For
                // example, with Left 3 and Width 50 the rectangle starts at x 2 and spans 51,
                // ending at x 53, the box's right edge.
                Pen p = GDICache.GetPen(mEditBox.BackColor, 1);
                e.Graphics.DrawRectangle(p, mEditBox.Left - 1, mEditBox.Top - 1, mEditBox.Width + 1, mEditBox.Height + 1);
                GDICache.ReleasePen(p);

                // The previous cached font is released before a new one is fetched, so repeated
                // paints do not accumulate font references.
                if (mFontRef != null)
                {
                    GDICache.ReleaseFont(mFontRef);
                    mFontRef = null;
                }

                mFontRef = GDICache.GetFont(style.FontData);

                // When the style yields no cached font, the edit box falls back to the combo's own
                // Font.
                if (mFontRef != null)
                {
                    mEditBox.Font = mFontRef.Font;
                }
                else
                {
                    mEditBox.Font = this.Font;
                }

                // On the first paint in this branch, a focused control moves the edit box to the
                // editor position; the flag is cleared even when not focused.
                if (mInitEditorPosition)
                {
                    mInitEditorPosition = false;
                    if (Focused)
                    {
                        mEditBox.Location = _mEditorPosition;
                    }
                }

                ButtonPainter.DisposeStyle(style);
            }
        }

        #endregion

        #region OnResize

        /// <summary>
        /// Lays the edit box out in the editor area; without the focus, and with the calculator
        /// closed, it stands out of sight and the combo draws the value.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (mEditBox == null) return;
            PlaceEditor(mEditBox, out _mEditorPosition, out _mEditPosition);
            // Chooses between the two positions that PlaceEditor just computed, based on the
            // current focus and dropdown state.
            mEditBox.Location = (Focused || IsDropDownOpened) ? _mEditorPosition : _mEditPosition;
        }
        #endregion

        #region OnGotFocus

        /// <summary>
        /// This member overrides <see cref="Control.OnGotFocus"/>.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            // Before the edit box exists there is nothing to focus, and the base handler is
            // skipped too.
            if (mEditBox == null) return;

            // Focus is handed to the child, and it is moved into view so typing goes to the
            // visible box.
            mEditBox.Focus();
            mEditBox.Location = _mEditorPosition;

            base.OnGotFocus(e);
        }
        #endregion

        #region OnLostFocus

        /// <summary>
        /// This member overrides <see cref="Control.OnLostFocus"/>.
        /// </summary>
        protected override void OnLostFocus(EventArgs e)
        {
            // While the calculator is open it takes the focus, so the edit box stays in view;
            // during initialization its location is left alone.
            if (!IsDropDownOpened && !Initializing)
            {
                mEditBox.Location = _mEditPosition;
            }
            base.OnLostFocus(e);
        }

        #endregion
	
        #endregion

        #region Methods

        #region OpenDropDown

        public override void OpenDropDown()
        {
            // An empty operator makes InnerOpenDropDown load the current value rather than start
            // an operation.
            InnerOpenDropDown(string.Empty);
        }

        #endregion

        #region CloseDropDown

        public override void CloseDropDown()
        {
            // Repeated calls, such as a Deactivate arriving after the dropdown was already closed,
            // do nothing.
            if (!IsDropDownOpened) return;

            try
            {
                // The opened flag is cleared before Focus, so the focus handlers see a closed
                // dropdown while the calculator is being hidden.
                IsDropDownOpened = false;
                Focus();
                mCalculatorDropDown.IsShown = false;
            }
            catch (Exception ex)
            {
                throw ex;
            }

            // CloseUp is raised only after the calculator has been hidden without an exception.
            base.OnCloseUp(new System.EventArgs());
        }

        #endregion

        #region ControlUIStyles

        /// <summary>
        /// Supplies the typed Styles object to base-class code that works with UiControlStylesBase.
        /// </summary>
        protected override UiControlStylesBase ControlUIStyles
        {
            get { return this.Styles; }
        }

        #endregion

        #region Dispose

        /// <summary>
        /// Override method
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The edit box and the cached font are released only on explicit disposal, and only
            // once the edit box has been created.
            if (disposing && mEditBox != null)
            {
                mEditBox.Dispose();
                if (mFontRef != null)
                {
                    GDICache.ReleaseFont(mFontRef);
                    mFontRef = null;
                }
            }
            base.Dispose(disposing);
        }

        #endregion

        #region OnContextMenuChanged

        protected override void OnContextMenuChanged(EventArgs e)
        {
            base.OnContextMenuChanged(e);
            if (mEditBox != null)
            {
                // Keeps the child's context menu the same as the combo's, since the child covers
                // the editor area while it is shown.
                mEditBox.ContextMenu = this.ContextMenu;
            }
        }

        #endregion

        #endregion

        #region Edit Box Event Handlers

        private void mEditBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Alt+Down opens the calculator with the current value; in the switch below, Down
            // alone matches no case.
            if (e.KeyCode == Keys.Down && e.Modifiers == Keys.Alt)
            {
                OpenDropDown();
            }

            // Arithmetic operator keys open the calculator with that operator already pending on
            // the current value. Keypad and main-keyboard plus and minus behave the same.
            switch (e.KeyCode)
            {
                case Keys.Multiply:
                    InnerOpenDropDown("*");
                    break;

                case Keys.Divide:
                    InnerOpenDropDown("/");
                    break;

                case Keys.Add:
                case Keys.Oemplus:
                    InnerOpenDropDown("+");
                    break;

                case Keys.Subtract:
                case Keys.OemMinus:
                    // With the caret at position 0, minus does not open the calculator, so it is
                    // not turned into a subtraction at the start of the text.
                    if (mEditBox.SelectionStart != 0)
                    {
                        InnerOpenDropDown("-");
                    }
                    break;
            }
        }

        #endregion

        #region mEditBox_ValueChanged

        /// <summary>
        /// Relays the edit box's value change as this control's ValueChanged, with the same event
        /// arguments.
        /// </summary>
        private void mEditBox_ValueChanged(object sender, EventArgs e)
        {
            OnValueChanged(e);
        }

        #endregion

        #region mEditBox_MouseEnterLeave

        /// <summary>
        /// Repaints when the mouse enters or leaves the child, so the state-dependent background is
        /// redrawn.
        /// </summary>
        private void mEditBox_MouseEnterLeave(object sender, EventArgs e)
        {
            Invalidate();
        }
        #endregion

        #region mEditBox_MouseWheel

        private void mEditBox_MouseWheel(object sender, MouseEventArgs e)
        {
            // One wheel notch is 120 units, so integer division gives whole steps. For example, a
            // Delta of 240 adds 2, a Delta of -120 subtracts 1, and a Delta of 60 adds 0.
            int delta = e.Delta/120;
            this.Value = this.Value + delta;
        }

        #endregion

        #region InnerOpenDropDown method

        /// <summary>
        /// Opens a new calculator window each time. It is seeded with the edit box value, plus a
        /// pending operator when oper is not empty, and receives focus.
        /// </summary>
        private void InnerOpenDropDown(string oper)
        {
            try
            {
                // The flag is set before anything else so that focus changes during opening keep
                // the edit box at the editor position.
                IsDropDownOpened = true;

                mEditBox.Location = _mEditorPosition;

                // The dropdown's styles come from Styles.DropDownStyles, which the constructor
                // sets to a UiSimpleControlStyles. Null styles are passed to the calculator as
                // null.
                UiSimpleControlStyles simpleStyles = (UiSimpleControlStyles) Styles.DropDownStyles;
                UiControlStyle dropDownStyles = simpleStyles == null ? null : simpleStyles.BackgroundStyle;

                mCalculatorDropDown = new CalculatorDropDown(this, dropDownStyles);
                this.DropDownWindow = mCalculatorDropDown;
                mCalculatorDropDown.Change += this.mCalculatorDropDown_Change;
                mCalculatorDropDown.Deactivate += this.mCalculatorDropDown_Deactivate;

                // The calculator is opened at the size its key layout takes.
                mCalculatorDropDown.Open(mCalculatorDropDown.Size);

                // Without dropdown styles, or with an empty or transparent Normal back color, the
                // calculator uses SystemColors.Control; otherwise it uses the style's color.
                Color backColor = simpleStyles == null ? Color.Empty : simpleStyles.BackgroundStyle.ResolvedNormal.BackColor;
                if (simpleStyles == null || backColor == Color.Empty || ButtonPainter.IsTransparentColor(backColor))
                {
                    mCalculatorDropDown.BackColor = SystemColors.Control;
                }
                else
                {
                    mCalculatorDropDown.BackColor = backColor;
                }

                double dblValue = mEditBox.Value;

                if (oper.Length == 0)
                {
                    mCalculatorDropDown.LoadValue(dblValue);
                }
                else
                {
                    mCalculatorDropDown.BeginOperation(dblValue, oper);
                }
                mCalculatorDropDown.IsShown = true;

                mCalculatorDropDown.Focus();

            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // DropDown is raised from finally, so it fires even when opening throws.
                base.OnDropDown(new System.EventArgs());
            }
        }

        #endregion

        #region Calculator Drop Down Event Handlers

        #region mCalculatorDropDown_Change

        private void mCalculatorDropDown_Change(object sender, EventArgs e)
        {
            // While the calculator is open, each change to its display is copied into the edit box
            // text.
            mEditBox.Text = mCalculatorDropDown.DisplayText;
        }
        #endregion

        #region mCalculatorDropDown_Deactivate

        /// <summary>
        /// Losing activation, for example when the user clicks elsewhere, closes the calculator
        /// through the normal close path.
        /// </summary>
        private void mCalculatorDropDown_Deactivate(object sender, EventArgs e)
        {
            CloseDropDown();
        }

        #endregion
	
        #endregion

        #region Private Implementation

        #region WillProcessKey

        /// <summary>
        /// Decides per key whether this editor keeps the key; returning false leaves it to the grid
        /// host. Keys not listed fall through to the base decision.
        /// </summary>
        protected override bool WillProcessKey(Keys keyData)
        {
            bool result = true;
            switch (keyData)
            {
                case Keys.Left:
                    // ignore all keys except the start caret for navigation between cells
                    result = (SelectionLength != Text.Length) && (SelectionStart != 0);
                    break;

                case Keys.Right:
                    // ignore all keys except the end caret for navigation between cells
                    result = (SelectionLength != Text.Length) && (SelectionStart != Text.Length);
                    break;

                case Keys.PageUp:
                case Keys.PageDown:
                case Keys.Up:
                case Keys.Down:
                    result = false;
                    break;

                case Keys.Clear:
                case Keys.Home:
                case Keys.End:
                case Keys.Delete:
                    break;

                case Keys.F4:
                case Keys.Alt|Keys.Down:
                    // F4 and Alt+Down are kept only when the dropdown button is hidden.
                    result = (ShowButton == ShowButton.HideButton);
                    break;

                case Keys.BrowserBack:
                case Keys.BrowserForward:
                    result = false;
                    break;

                case Keys.Tab:
                    result = false;
                    break;

                case Keys.Enter:
                    // Enter is kept only while the calculator is open; otherwise it goes to the
                    // host.
                    result = IsDropDownOpened;
                    break;

                case Keys.Escape:
                    result = false;
                    break;
                default:
                    result = base.WillProcessKey(keyData);
                    break;
            }
            return result;
        }

        #endregion

        #endregion

        #region Cell Editor Implementation

        protected internal override void AttachTo(ICellEditorHost host, object initData)
        {
            // The host is stored before base.AttachTo runs, and it is notified only at the end,
            // after the editor is fully set up.
            mHost = host;
            base.AttachTo(host, initData);
            FlatStyle = GetEffectiveFlatStyle();
            this.Name = "SGCalculatorCellEditor";
		
            this.TabIndex = 0;

            this.Text = string.Empty;
            this.AutoSize = false;
            // Passes this control to the edit box through SetProcessKey, which links the child
            // with this editor.
            this.mEditBox.SetProcessKey(this);

            this.mHost.CellEditorEventsSink.OnCellEditorCreated();
        }

        protected internal override Value GetData(ValueVersion version)
        {
            // Data is returned as the edit box text, not as a double. Empty text yields a Value
            // whose V is left unset.
            Value value = new Value();

            if (Text.Length > 0)
            {
                value.V = Text;
            }

            return value;
        }

        protected internal override void SetData(Value data, ValueVersion version)
        {
            // Null data clears the editor; otherwise the text comes from V.ToString().
            if (data.IsNull())
            {
                Text = string.Empty;
                return;
            }

            Text = data.V.ToString();
            // The caret is moved to the end, and then all text is selected, so the first keystroke
            // replaces the loaded value.
            SelectionStart = Text.Length;
            SelectAll();
        }

        #endregion
    }

    #endregion
}
