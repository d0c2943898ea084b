/*
 * A base button for style-editing panels that draws itself from UiStyle objects and works in one
 * of four modes: Normal opens a drop-down below itself, Spin has two arrow areas with auto-repeat,
 * Toggle flips on and off, and Flat only tracks hover and press. Mouse and key handlers move one
 * state field through SetState, and painting reads that state to choose a background style.
 * Content is then drawn clipped to the inner rectangle. Subclasses supply the value through
 * EditedStyle, EditedProperty and EnumValue, and they override DrawContent, ResetValue and
 * CreateDropDownControl. They call NotifyStyleChanged to raise StylePropertyChanged.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using DataDynamics.Shared.Design;

namespace DataDynamics.Shared.Design
{
    [ToolboxItem(false)]
    public partial class UiButtonCtrl : System.Windows.Forms.Button, IStyleEditor
    {
        /// <summary>
        /// Selects both input handling and painting; it is set through ButtonStyle so that
        /// isActionButton and the layout stay in step.
        /// </summary>
        protected enum ButtonMode
        {
            Normal = 0,
            Spin   = 1,
            Toggle = 2,
            Flat   = 3
        }

        /// <summary>
        /// The states split by arrow are set only in Spin mode, and Toggled only in Toggle mode;
        /// Toggled survives mouse leave and mouse up.
        /// </summary>
        protected enum ButtonState2
        {
            Idle             = 0,
            Hover            = 1,
            HoverDownArrow   = 2,
            HoverUpArrow     = 3,
            Pressed          = 4,
            PressedUpArrow   = 5,
            PressedDownArrow = 6,
            Toggled          = 7
        }

        /// <summary>
        /// Signature for drawing a sample of one enumerated item in a list drop-down; it is handed
        /// on through SetItemPainter.
        /// </summary>
        public delegate void ItemSamplePainter(Graphics gr, Rectangle rcContent, int enumValue, UiStyle editedStyle);

        /// <summary>
        /// Auto-repeat timing in milliseconds: the first repeat fires after InitialRepeatDelay, and
        /// later ones every RepeatInterval.
        /// </summary>
        const Int32 InitialRepeatDelay = 500;
        const Int32 RepeatInterval = 60;

        string labelText;
        int labelWidth;
        ButtonMode ctrlStyle;
        UiStyle styleBackground;
        UiStyle styleBkgHot;
        UiStyle styleBkgPressed;
        UiStyle styleContent;
        /// <summary>
        /// innerRect bounds the content, outerRect the button frame and labelRect the label text;
        /// prevArea and nextArea are the arrow areas used for hit testing and drawing.
        /// </summary>
        Rectangle innerRect;
        Rectangle labelRect;
        Rectangle outerRect;
        Rectangle prevArea;
        Rectangle nextArea;
        /// <summary>
        /// True in Normal and Spin modes, where the background draws a splitter line and arrows.
        /// </summary>
        bool isActionButton;
        ButtonState2 state;
        /// <summary>
        /// Lets OnMouseMove choose pressed over hover states while a button is held down.
        /// </summary>
        bool mousePressed;
        UiStyle editedStyle;
        StyleProperties editedProperty;
        int enumValue;
        /// <summary>
        /// Holds a control only while DoDropDown is showing a drop-down.
        /// </summary>
        Control m_hostedControl;
        /// <summary>
        /// Static, so all instances share one string table, created by the first constructor that
        /// runs.
        /// </summary>
        static StringResources stringTable;
        protected MenuItem resetMenuItem;

        //
        // Constructor
        //
        public UiButtonCtrl()
        {
            // Style member initialization
            // Background Styles
            StyleBackground = new UiStyle();
            StyleBkgHot = new UiStyle();
            StyleContent = new UiStyle();

            // The styles must exist before InitStyleThemeDefaults, which writes into styleContent.
            StyleBkgPressed = new UiStyle();

            InitStyleThemeDefaults();

            SetState(ButtonState2.Idle);

            // Miscellaneous memeber initialization
            mousePressed = false;
            // Assigned through the property so that isActionButton and the layout are set up as
            // well.
            ButtonStyle = ButtonMode.Normal;

            if (stringTable == null) {
                stringTable = new StringResources();
            }

            FillContextMenu();
        }

        protected override void Dispose (bool disposing)
        {
            // Whatever styles the properties hold at this point are disposed, including any
            // assigned from outside through the setters.
            if (disposing) {
                if (styleBackground != null) {
                    styleBackground.Dispose();
                    styleBackground = null;
                }
                if (styleBkgPressed != null) {
                    styleBkgPressed.Dispose();
                    styleBkgPressed = null;
                }
                if (styleBkgHot != null) {
                    styleBkgHot.Dispose();
                    styleBkgHot = null;
                }
                if (styleContent != null) {
                    styleContent.Dispose();
                    styleContent = null;
                }
            }

            base.Dispose(disposing);
        }

        public string LabelText
        {
            get{return labelText;}
            set
            {
                labelText = value;
                Invalidate();
            }
        }

        public int LabelWidth
        {
            get{return labelWidth;}
            set
            {
                labelWidth = value;
                // A new label width changes the layout, so the layout is recomputed before the
                // repaint.
                UpdateLayout();
                Invalidate();
            }
        }

        // Style Edit Control Properties (internal use)
        [Browsable(false)]
        public StyleProperties EditedProperty
        {
            get{return editedProperty;}
            set{editedProperty = value;}
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiStyle EditedStyle
        {
            get{return editedStyle;}
            set
            {
                editedStyle = value;
                // Subclasses reload their shown value from the new style in OnEditedStyleChanged.
                OnEditedStyleChanged();
            }
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int EnumValue
        {
            get{return enumValue;}
            set{enumValue = value;}
        }

        // Controls Properties
        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiStyle StyleBackground
        {
            get{return styleBackground;}
            set{styleBackground = value;}
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiStyle StyleContent
        {
            get{return styleContent;}
            set{styleContent = value;}
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiStyle StyleBkgHot
        {
            get{return styleBkgHot;}
            set{styleBkgHot = value;}
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiStyle StyleBkgPressed
        {
            get{return styleBkgPressed;}
            set{styleBkgPressed = value;}
        }

        [Browsable(false)]
        public Control HostedControl
        {
            get{return m_hostedControl;}
        }

        // Integration with Style Settings Dialog
        public void CmdResetProperty()
        {
            if (EditedStyle != null) {
                // Removes the property from the style's assigned set, then lets the subclass
                // reload its value through ResetValue.
                EditedStyle.Attributes.ClearProperty(EditedProperty);
                ResetValue();
            }
        }

        public virtual bool IsPropertySet()
        {
            // False when no style is attached. The result drives the highlighted border in OnPaint
            // and the bold label in DrawLabel.
            bool res = false;

            if (EditedStyle != null) {
                res = EditedStyle.Attributes.IsAssigned(EditedProperty);
            }

            return res;
        }

        // Events
        public event ButtonDropDownEventHandler ButtonDropDown;

        protected virtual void OnButtonDropDown(ButtonDropDownEventArgs e)
        {
            // The drop-down opens unless a ButtonDropDown handler sets CancelDrop; with no
            // handlers attached it always opens.
            bool doDrop = true;

            if (ButtonDropDown != null) {
                ButtonDropDown(this, e);
                if (e.CancelDrop) {
                    doDrop = false;
                }
            }

            if (doDrop) {
                DoDropDown();
            }
        }

        void DoButtonDropDown()
        {
            ButtonDropDownEventArgs e = new ButtonDropDownEventArgs();
            e.CancelDrop = false;

            OnButtonDropDown(e);
        }

        public event UiStyleChangedEventHandler StylePropertyChanged;

        protected virtual void OnStylePropertyChanged(UiStyleChangedEventArgs e)
        {
            if (StylePropertyChanged != null) {
                StylePropertyChanged(this, e);
            }
        }

        protected void NotifyStyleChanged()
        {
            // With no edited style there is nothing to report, so no event is raised.
            if (EditedStyle != null) {
                UiStyleChangedEventArgs args = new UiStyleChangedEventArgs(EditedStyle, EditedProperty);
                OnStylePropertyChanged(args);
            }
        }

        /// <summary>
        /// Empty hooks for subclasses. Spin clicks and auto-repeat ticks call the up and down
        /// hooks, and ToggleState calls the toggle hook after each flip.
        /// </summary>
        protected virtual void OnUpButtonClick()
        {
        }
        
        protected virtual void OnDnButtonClick()
        {
        }

        protected virtual void OnToggleButton()
        {
        }

        /// <summary>
        /// Static: one timer is shared by all buttons, so at most one auto-repeat runs at a time.
        /// It calls back the instance whose handler was attached when it was created.
        /// </summary>
        protected static System.Windows.Forms.Timer repeatTimer    = null;

        protected ButtonMode ButtonStyle
        {
            get {return ctrlStyle;}
            set
            {
                ctrlStyle = value;
                // Normal and Spin are the action modes; Toggle and Flat get no splitter or arrows.
                isActionButton = ctrlStyle == ButtonMode.Normal || ctrlStyle == ButtonMode.Spin;

                UpdateLayout();
                Invalidate();
            }
        }

        // Mouse Input Processing
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);

            // F4 or Alt with Down or Up opens the drop-down. Space toggles, and since it is not a
            // mouse action, switching off goes to Idle rather than Hover.
            if (e.KeyCode == Keys.F4 || (e.Alt && (e.KeyCode == Keys.Down || e.KeyCode == Keys.Up))) {
                DoButtonDropDown();
            }
            else if (e.KeyCode == Keys.Space) {
                ToggleState(false);
            }
        }
        protected override void OnMouseEnter(EventArgs e)
        {
            // Spin and Flat modes keep their state on enter, and a Toggled button stays Toggled.
            if (this.ButtonStyle == ButtonMode.Normal) {
                SetState(ButtonState2.Hover);
            }
            else if (ButtonStyle == ButtonMode.Toggle) {
                if (State != ButtonState2.Toggled) {
                    SetState(ButtonState2.Hover);
                }
            }
            base.OnMouseEnter (e);
            base.Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            // Leaving resets every state except Toggled, which also stops any auto-repeat through
            // SetState.
            if (State != ButtonState2.Toggled) { 
                SetState(ButtonState2.Idle);
            }
            base.OnMouseLeave(e);
            base.Invalidate();
        }
        protected override void OnMouseHover(EventArgs e)
        {
            base.OnMouseHover(e);
            base.Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            mousePressed = true;

            // Toggle reacts only to the left button. Normal enters Pressed for any button but
            // opens the drop-down only for a left click inside outerRect.
            if (ButtonStyle == ButtonMode.Toggle) {
                if (e.Button == System.Windows.Forms.MouseButtons.Left) {
                    ToggleState(true);
                }
            }
            else if (ctrlStyle == ButtonMode.Normal) {
                SetState(ButtonState2.Pressed);

                if (outerRect.Contains(e.X, e.Y) && e.Button == System.Windows.Forms.MouseButtons.Left) {
                    DoButtonDropDown();
                }
            }
            else if (ctrlStyle == ButtonMode.Spin) {
                // In Spin mode prevArea holds the down arrow and nextArea the up arrow. A left
                // click calls the hook at once and starts auto-repeat.
                if (prevArea.Contains(e.X, e.Y)) {
                    SetState(ButtonState2.PressedDownArrow);
                    if (e.Button == System.Windows.Forms.MouseButtons.Left) {
                        HandleDownClick(true);
                    }
                }
                else if (nextArea.Contains(e.X, e.Y)) {
                    SetState(ButtonState2.PressedUpArrow);
                    if (e.Button == System.Windows.Forms.MouseButtons.Left) {
                        HandleUpClick(true);
                    }
                }
            }

            base.OnMouseDown (e);
            base.Invalidate();

        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            mousePressed = false;

            // Returning to Idle stops auto-repeat; a toggle button keeps its toggled or hover
            // state.
            if (ButtonStyle != ButtonMode.Toggle) {
                SetState(ButtonState2.Idle);
            }

            base.OnMouseUp(e);
            base.Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Toggle mode only promotes Idle to Hover while no button is down; Toggled is left
            // alone.
            if (ButtonStyle == ButtonMode.Toggle) {
                if (State == ButtonState2.Idle) {
                    if (!mousePressed) {
                        SetState(ButtonState2.Hover);
                    }
                }
            }
            else if (ctrlStyle == ButtonMode.Normal || ctrlStyle == ButtonMode.Flat) {
                // Dragging outside the client area drops back to Idle, which also cancels
                // auto-repeat.
                if (ClientRectangle.Contains(e.X, e.Y)) {
                    if (mousePressed) {
                        SetState(ButtonState2.Pressed);
                    }
                    else {
                        SetState(ButtonState2.Hover);
                    }
                }
                else {
                    SetState(ButtonState2.Idle);
                }
            }
            else if (ctrlStyle == ButtonMode.Spin) {
                // Hovering prevArea sets HoverUpArrow and hovering nextArea sets HoverDownArrow;
                // DrawArrows maps these states back to the same areas, so the highlight follows
                // the pointer.
                if (prevArea.Contains(e.X, e.Y)) {
                    if (mousePressed) {
                        SetState(ButtonState2.PressedDownArrow);
                    }
                    else {
                        SetState(ButtonState2.HoverUpArrow);
                    }
                }
                else if (nextArea.Contains(e.X, e.Y)) {
                    if (mousePressed) {
                        SetState(ButtonState2.PressedUpArrow);
                    }
                    else {
                        SetState(ButtonState2.HoverDownArrow);
                    }
                }
                else {
                    SetState(ButtonState2.Idle);
                }
            }

            base.OnMouseMove(e);
            base.Invalidate();
        }

        protected override void OnCreateControl()
        {
            // The default colors and borders are applied once the control is created, after the
            // constructor has copied the font into styleContent.
            InitContentDefaultStyle();
            UpdateLayout();
        }

        protected virtual void ResetValue()
        {
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            // Nothing is drawn for an empty clip rectangle.
            if (pe.ClipRectangle.IsEmpty == false) {
                Drawing drw = new Drawing();

                // A highlighted border marks a property assigned on the edited style, and a white
                // border marks one that is unset.
                if (EditedStyle != null)
                    if (EditedStyle.Attributes.IsAssigned(EditedProperty))
                        styleBackground.Border.Color = SystemColors.Highlight;
                    else
                        styleBackground.Border.Color = Color.White;

                // Draw Judging by State
                if (ctrlStyle == ButtonMode.Normal) {
                    if (State == ButtonState2.Idle)
                        DrawBackground(pe.Graphics, drw, styleBackground);
                    else if (State == ButtonState2.Hover) {
                        DrawBackground(pe.Graphics, drw, styleBackground);
                    }
                    else if (State == ButtonState2.Pressed)
                        DrawBackground(pe.Graphics, drw, styleBackground);
                }
                else if (ctrlStyle == ButtonMode.Spin) {                    
                    DrawBackground(pe.Graphics, drw, styleBackground);
                }
                else if (ctrlStyle == ButtonMode.Toggle) {
                    if (State == ButtonState2.Idle)
                        DrawBackground(pe.Graphics, drw, styleBackground);
                    else if (State == ButtonState2.Hover) {
                        DrawBackground(pe.Graphics, drw, styleBackground);
                    }
                    else if (State == ButtonState2.Pressed) {
                        DrawBackground(pe.Graphics, drw, StyleBkgPressed);
                    }
                    else if (State == ButtonState2.Toggled) {
                        DrawBackground(pe.Graphics, drw, StyleBkgPressed);
                    }
                }
                else if (ctrlStyle == ButtonMode.Flat) {
                    if (State == ButtonState2.Idle)
                        DrawBackground(pe.Graphics, drw, styleBackground);
                    else if (State == ButtonState2.Hover) {
                        DrawBackground(pe.Graphics, drw, styleBackground);
                    }
                    else if (State == ButtonState2.Pressed)
                        DrawBackground(pe.Graphics, drw, styleBackground);
                }

                // The clip is narrowed to innerRect so that DrawContent overrides cannot paint
                // over the frame or arrows. It is restored before the focus rectangle is drawn.
                RectangleF saveClip = pe.Graphics.ClipBounds;
                pe.Graphics.IntersectClip (innerRect);
                DrawContent(pe.Graphics, drw, innerRect, styleContent);
                pe.Graphics.SetClip (saveClip);
                
                if (Focused)
                    DrawFocusRect (pe.Graphics);
            }
        }

        protected virtual void DrawFocusRect (Graphics gr)
        {
            ControlPaint.DrawFocusRectangle(gr, outerRect);
        }

        protected virtual void DrawLabel(Graphics gr, Drawing dr, UiStyle style)
        {
            // Drawn only with non-empty text and a positive LabelWidth, offset 2 pixels into
            // labelRect, and in bold when the edited property is assigned.
            if (labelText != null && labelText.Length > 0 && labelWidth > 0) {
                FontStyle fStyle = FontStyle.Regular;
                if (EditedStyle != null)
                    if (EditedStyle.Attributes.IsAssigned(EditedProperty))
                        fStyle = FontStyle.Bold;

                // The derived font is disposed as soon as the text is drawn.
                using (Font f = new Font(Font, fStyle)) {
                    gr.DrawString (LabelText, f, SystemBrushes.ControlText, labelRect.Left+2, labelRect.Top+2);
                }
            }
        }

        protected virtual void DrawBackground(Graphics gr, Drawing dr, UiStyle style)
        {
            // drawBackground of the whole button rect 
            gr.FillRectangle(new SolidBrush(BackColor), base.ClientRectangle);
            dr.DrawBackground(gr, style, base.ClientRectangle);
            dr.DrawBorders(gr, style, this.outerRect);

            // draw label
            DrawLabel(gr,dr, styleBackground);

            // draw other elements
            if (isActionButton) {
                using (Pen penSplitter = new Pen(style.Border.Color)) {
                    gr.DrawLine(penSplitter, 
                        prevArea.X, 
                        outerRect.Y,
                        prevArea.X,
                        outerRect.Bottom
                        );
                }
                DrawArrows(gr, dr);
            }
        }

        void DrawArrows(Graphics gr, Drawing dr)
        {
            Rectangle arrowRect;
            UiStyle arrowStyle;
            arrowRect = new Rectangle(0, 0, 0, 0);
            arrowStyle = null;

            // In Spin mode the hovered or pressed arrow area is first filled with the hot or
            // pressed style.
            if (ButtonStyle == ButtonMode.Spin) {
                switch (State) {
                    case ButtonState2.HoverUpArrow:
                        arrowRect = prevArea;
                        arrowStyle = styleBkgHot;
                        break;

                    case ButtonState2.HoverDownArrow:
                        arrowRect = nextArea;
                        arrowStyle = styleBkgHot;
                        break;

                    case ButtonState2.PressedDownArrow:
                        arrowRect = prevArea;
                        arrowStyle = styleBkgPressed;
                        break;

                    case ButtonState2.PressedUpArrow:
                        arrowRect = nextArea;
                        arrowStyle = styleBkgPressed;
                        break;

                    default:
                        break;
                }

                if (arrowStyle != null) {
                    dr.DrawBackground(gr, arrowStyle, arrowRect);
                }
            }

            // The pen is disposed in finally, even if a draw call throws.
            Pen blackPen = new Pen(Color.FromKnownColor(KnownColor.ControlText));
            try {
                // UP
                if (ctrlStyle == ButtonMode.Normal) {
                    int x, y, lineWidth;
                    // A centred downward triangle of five rows with widths 9, 7, 5, 3, 1. For a
                    // prevArea with X 80 and Right 96, x is (80+96-8)/2 = 84.
                    x = (
						                prevArea.X + 
						 				prevArea.Right -
										9 + 1) / 2;
                    y = (
											    prevArea.Y + 
												prevArea.Bottom - 
												5) / 2;
                    lineWidth = 9;
                
                    for (int i = 0; i < 5; i++) {
						gr.DrawLine (blackPen, x, y, x+lineWidth, y);
						x++;
						y++;
						lineWidth-=2;
                    }
                }
        
                // Draw triangle(s)
                else if (ctrlStyle == ButtonMode.Spin) {
                    int x, y, lineWidth;
                    // Up arrow in nextArea: four rows of widths 7, 5, 3 and 1, each one pixel
                    // higher. For X 80, Right 96, Y 0 and Bottom 10, the base starts at x
                    // (80+96-7)/2 = 84, y (0+10+4)/2 = 7, and the tip lands at y 4.
                    x = (
                            nextArea.X + 
                            nextArea.Right - 7
                            )/2;
                    y = (
                            nextArea.Y + 
                            nextArea.Bottom +4
                        )/2;
                    lineWidth = 7;

                    for (int i = 0; i < 4; i++) {
                        gr.DrawLine (blackPen, x, y, x+lineWidth, y);
                        x++;
						y--;
						lineWidth-=2;
                    }
			
                    // Down arrow in prevArea, mirrored: with the same numbers the widest row is at
                    // y (0+10-4)/2 = 3, and the rows step down to the tip at y 6.
                    x = (
                        prevArea.X + 
                        prevArea.Right - 7
                        )/2;
                    y = (
                        prevArea.Y + 
                        prevArea.Bottom - 4
                        )/2;
                    lineWidth = 7;

                    for (int i = 0; i < 4; i++) {
                        gr.DrawLine (blackPen, x, y, x+lineWidth, y);
						x++;
						y++;
						lineWidth-=2;
                    }
                }
            }
            finally {
                if (blackPen != null) {
                    blackPen.Dispose();
                }
            }
        }

        protected virtual void DrawContent (Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
        {
            DrawStyledContent (gr, dr, rcContent, style);
        }

        protected void DrawStyledContent (Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
        {
            // The default content is the style's background and border over rcContent.
            dr.DrawBackground(gr, style, rcContent);
            dr.DrawBorders(gr, style, rcContent);
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            // Recomputes the layout rectangles on every layout event.
            UpdateLayout();
        }

        protected virtual void DoDropDown()
        {
            // Nothing opens while the button has no top-level control to own the drop-down.
            if (Parent == null || Parent.TopLevelControl == null)
                return;


            // Only Normal mode opens a drop-down.
            if (ctrlStyle == ButtonMode.Normal) {
                DropDownHost dd = new DropDownHost ();
                // Positioned in screen coordinates directly under outerRect, and widened to at
                // least outerRect's width.
                dd.Location = PointToScreen(outerRect.Location);
                dd.Location = new Point (dd.Location.X, dd.Location.Y + outerRect.Height);

                // HostedControl refers to the new control from here until it is cleared below. If
                // CreateDropDownControl returns null, nothing is shown.
                m_hostedControl = CreateDropDownControl();
                if (m_hostedControl != null) {
                    dd.AttachControl (m_hostedControl);
                    if (m_hostedControl.Width < outerRect.Width) {
                        dd.Width = outerRect.Width;
                    }
                    dd.DoDropDown (Parent.TopLevelControl);
                }

                dd.Dispose();
                m_hostedControl = null;
            }
        }

        protected virtual Control CreateDropDownControl()
        {
            return null;
        }

        protected virtual void OnEditedStyleChanged()
        {
            Invalidate();
        }

        protected void SetItemPainter (ItemSamplePainter painterFunc)
        {
            // Has an effect only while the hosted drop-down is a UiListBoxCtrl.
            UiListBoxCtrl list = HostedControl as UiListBoxCtrl;
            if (list != null) {
                list.samplePainter = painterFunc;
            }
        }

        void InitContentDefaultStyle()
        {
            // Applies fixed system-color defaults to each style that exists. Content is light with
            // a dark 1-pixel border, and the background uses the control color with a white border
            // and a 2-pixel margin. The hot style gets the highlight fill and the pressed style a
            // dark fill, both with black borders.
            if (styleContent != null)
            {
                // SampleContent Color
                styleContent.BackColor = SystemColors.ControlLightLight;
                styleContent.BackOptions.Style = FillStyle.Solid;

                styleContent.Border.Style = BorderStyle.Solid;
                styleContent.Border.Color = SystemColors.ControlDark;
                styleContent.Border.Width = 1;
            }

            if (styleBackground != null) {
                styleBackground.BackColor = SystemColors.Control;
                styleBackground.BackOptions.Style = FillStyle.Solid;

                styleBackground.Border.Style = BorderStyle.Solid;
                styleBackground.Border.Color = Color.White;
                styleBackground.Border.Width = 1;
                styleBackground.Margin.Width = 2;
            }
            
            if (styleBkgHot != null) {
                styleBkgHot.BackColor = SystemColors.Highlight;
                styleBkgHot.BackOptions.Style = FillStyle.Solid;

                styleBkgHot.Border.Style = BorderStyle.Solid;
                styleBkgHot.Border.Color = Color.Black;
                styleBkgHot.Border.Width = 1;

                styleBkgHot.Margin.Width = 2;
            }

            if (styleBkgPressed != null) {
                styleBkgPressed.BackColor = SystemColors.ControlDark;
                styleBkgPressed.BackOptions.Style = FillStyle.Solid;

                styleBkgPressed.Border.Style = BorderStyle.Solid;
                styleBkgPressed.Border.Color = Color.Black;
                styleBkgPressed.Border.Width = 1;

                styleBkgPressed.Margin.Width = 2;
            }
        }

        protected virtual void OnUpdateLayout()
        {
        }

        protected Rectangle ContentRect
        {
            get {return innerRect;}
        }

        protected virtual void FillContextMenu()
        {
            // Replaces any existing context menu with a single reset item, whose text is filled in
            // on each popup.
            ContextMenu = new ContextMenu ();

            resetMenuItem = new MenuItem (String.Empty, new EventHandler (OnCmdResetProperty));
            ContextMenu.MenuItems.Add (resetMenuItem);

            ContextMenu.Popup += new EventHandler (ContextMenu_DoPopup);
        }

        void ContextMenu_DoPopup(object sender, EventArgs e)
        {
            // The text is looked up at popup time; InitContextMenu then lets subclasses adjust the
            // menu.
            resetMenuItem.Text = GetLocalizedString ("IDS_MNU_STYLEEDIT_RESET");
            resetMenuItem.Enabled = true;
            InitContextMenu ();
        }

        protected virtual void InitContextMenu()
        {
        }

        protected virtual void OnCmdResetProperty(object sender, EventArgs e)
        {
            CmdResetProperty();
        }

        void InitStyleThemeDefaults()
        {
            // Copies the control's current font and fore color into styleContent.
            if (Font != null) {
                styleContent.FontData.Name = Font.Name;
                styleContent.FontData.Bold = Font.Bold;
                styleContent.FontData.Italic = Font.Italic;
                styleContent.FontData.SizeInPoints = Font.SizeInPoints;
                styleContent.FontData.Strikeout = Font.Strikeout;
                styleContent.FontData.Underline = Font.Underline;
            }
            styleContent.ForeColor = ForeColor;
        }

        protected void HandleDownClick (bool enableAutoRepeat)
        {
            // The immediate call is skipped while a repeat timer is already running, and
            // StartRepeat also keeps that timer and its handler.
            if (repeatTimer == null)
                OnDnButtonClick();

            if (enableAutoRepeat) {
                StartRepeat(new EventHandler(RepeatTimer_DnTick));
            }
        }

        protected void HandleUpClick (bool enableAutoRepeat)
        {
            if (repeatTimer == null)
                OnUpButtonClick();

            if (enableAutoRepeat) {
                StartRepeat(new EventHandler(RepeatTimer_UpTick));
            }
        }

        void ToggleState(bool mouseAction)
        {
            // Has no effect outside Toggle mode. Untoggling by mouse goes to Hover, since the
            // pointer is still over the button.
            if (ctrlStyle == ButtonMode.Toggle) {
                if (State == ButtonState2.Toggled) {
                    if (mouseAction) {
                        SetState(ButtonState2.Hover);
                    }
                    else {
                        SetState(ButtonState2.Idle);
                    }
                }
                else {
                    SetState(ButtonState2.Toggled);
                }

                OnToggleButton();
            }
        }

        protected void StartRepeat(EventHandler eh)
        {
            // Creates a timer only when none exists. The first tick comes after 500 ms, and each
            // tick handler then cuts the interval to 60 ms. Holding for one second gives the
            // immediate call plus ticks at 500, 560, …, 980 ms: ten calls in all.
            if (repeatTimer == null) {
                repeatTimer = new System.Windows.Forms.Timer();
                repeatTimer.Enabled = true;
                repeatTimer.Interval = InitialRepeatDelay;
                repeatTimer.Tick += eh;
                repeatTimer.Start();
            }
        }

        protected void StopRepeat()
        {
            // Disposes and clears the shared timer, so the next press creates a fresh one with the
            // initial delay.
            if (repeatTimer != null) {
                repeatTimer.Stop();
                repeatTimer.Enabled = false;
                repeatTimer.Dispose();
                repeatTimer = null;
            }
        }

        void RepeatTimer_DnTick(object sender, EventArgs e)
        {
            repeatTimer.Interval = RepeatInterval;
            OnDnButtonClick();
        }

        void RepeatTimer_UpTick(object sender, EventArgs e)
        {
            repeatTimer.Interval = RepeatInterval;
            OnUpButtonClick();
        }

        protected string GetLocalizedString(string id)
        {
            return stringTable.GetString(id);
        }

        protected void SetState(ButtonState2 newState)
        {
            state = newState;
            // Any move to Idle ends auto-repeat; this is how releasing the mouse, leaving the
            // control or dragging away stops the spinning.
            if (state == ButtonState2.Idle) {
                StopRepeat();
            }
        }

        protected ButtonState2 State
        {
            get {return state;}
        }
    }
}
