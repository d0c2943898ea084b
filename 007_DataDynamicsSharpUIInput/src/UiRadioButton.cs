/*
 * A radio button control that hands drawing to an ICheckBoxRenderer chosen from the effective flat
 * style, with its look set by UiCheckBoxStyles, which holds a background style and a check box
 * style. Setting Checked to true clears every other UiRadioButton under the same parent, then
 * repaints and raises CheckedChanged. Clicking, or entering while no mouse button is held, sets
 * Checked. OnPaint resolves a style per draw state, has the renderer paint background and text,
 * then the selector inside the background's content rectangle, and disposes the resolved styles.
 * Changes to the normal styles are copied back onto BackColor, ForeColor, TextAlign, Font and
 * transparency.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using DataDynamics.SharpUI.Input.Design;

namespace DataDynamics.SharpUI.Input
{
    [LicenseProvider(typeof(DataDynamicsLicenseProvider))]
	[
        DefaultProperty("Checked"),
        DefaultEvent("CheckedChanged"),
        ToolboxItem(true),
        ToolboxBitmap(typeof(UiRadioButton), "ToolboxIcons.RadioButton.ico")
    ]
    public class UiRadioButton : UiButtonBase
    {
		/// <summary>
		/// Bit masks tested against a style change event's ChangedProperties in
		/// OnNormalStyleChanged.
		/// </summary>
		private const long BackgroundImageChangedFlag = 128L;
		private const long FontChangedFlags = 75366400L;

		/// <summary>
		/// An unchecked radio button 104 by 24, its button on the middle left, drawn in its flat
		/// style.
		/// </summary>
		[Description("Initializes a new instance of the UiRadioButton class.")]
		public UiRadioButton() : base()
		{
			// The license is validated before any field of this class is set.
			ValidateLicense(typeof(UiRadioButton));
			checkAlign = ContentAlignment.MiddleLeft;
			Size = new Size(104, 24);
			// Assigning Styles runs its setter, which hooks the style events and applies the style
			// manager; CreateRenderer then picks the painter for the current flat style.
			Styles = new UiCheckBoxStyles();
			CreateRenderer();
		}

		private EventHandler checkedChanged;
		private ContentAlignment checkAlign;
		private bool isChecked;
		private UiCheckBoxStyles styles;
		private ICheckBoxRenderer renderer;

        [
            Description("Determines the location of the radio button inside the control."),
            Category("Appearance"),
            Browsable(true),
            DefaultValue(ContentAlignment.MiddleLeft)
        ]
        public ContentAlignment CheckAlign
        {
            get
            {
                return checkAlign;
            }
            set
            {
                // Enum.IsDefined rejects values that match no member, such as combined flags;
                // casting 3 to ContentAlignment, for example, throws here.
                if (!Enum.IsDefined(typeof(ContentAlignment), value))
                {
                    throw new InvalidEnumArgumentException(
                        "ContentAlignment", (int)value, typeof(ContentAlignment));
                }
                checkAlign = value;
                Invalidate();
            }
        }

        [
            DefaultValue(false),
            Browsable(true),
            Description("Indicates whether the radio button is checked or unchecked."),
            Category("Appearance"),
            Bindable(true)
        ]
        public bool Checked
        {
            get
            {
                return isChecked;
            }
            set
            {
                try
                {
                    if (value)
                    {
                        // Siblings are cleared first, and their setters take the false branch, so
                        // the call does not come back here. Each sibling still raises its own
                        // CheckedChanged.
                        UncheckSiblings();
                        // Only the checked button stays a tab stop; UncheckSiblings sets TabStop
                        // false on the others.
                        TabStop = true;
                    }
                    isChecked = value;
                    this.Invalidate();
                    // Raised on every assignment, even when the value is unchanged; clicking an
                    // already checked button fires it again.
                    OnCheckedChanged(new EventArgs());
                }
                catch (Exception ex)
            {
                throw ex;
            }
            }
        }

        [
			Category("Appearance"),
            DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
            Description("Gets or sets the style object associated with the radio button."),
            TypeConverter(typeof(ExpandableObjectConverter))
        ]
        public UiCheckBoxStyles Styles
        {
            get
            {
                return styles;
            }
            set
            {
                // Null and the same instance are ignored, leaving the current styles in place.
                if (value == null || styles == value)
                {
                    return;
                }

                styles = value;
                // OnStylesCreated is called directly once so the current normal styles are hooked
                // before subscribing to later creations.
                OnStylesCreated(this, new UiControlStyleEventArgs(null, DrawState.Normal));

                styles.StylesCreated += new UiControlStyleEventHandler(OnStylesCreated);
                styles.StyleChanged += new UiControlStyleEventHandler(OnStyleChanged);
                ApplyStyleManager();
            }
        }

        [
        Category("Appearance"),
        Description("The image that will be displayed instead a checkbox when its checked."),
        DefaultValue(null)
        ]
        public Image CheckedImage
        {
            get
            {
				// ResolvedNormal gives a style that this getter disposes after reading it, so only
				// the Image reference is returned.
				UiStyle checkBoxStyle = styles.CheckBoxStyle.ResolvedNormal;
				if (checkBoxStyle == null) return null;
				Image image = checkBoxStyle.Image;
				checkBoxStyle.Dispose();
				return image;
            }
            set
            {
				// Writes to the stored normal check box style in place; painters show this image
				// for any state other than unchecked.
				UiStyle style = styles.CheckBoxStyle.Normal;
				if (style == null) return;
				if (style.Image == value) return;
                style.Image = value;
			}
		}

        [Description("The image that will be displayed instead a checkbox when its unchecked")]
        [Category("Appearance")]
        [DefaultValue(null)]
        public Image UncheckedImage
        {
            get
            {
				UiStyle checkBoxStyle = styles.CheckBoxStyle.ResolvedNormal;
				if (checkBoxStyle == null) return null;
				Image image = checkBoxStyle.BackOptions.Image;
				checkBoxStyle.Dispose();
				return image;
            }
            set
            {
 				// The back image is what StandardRadioPainter draws for the unchecked state.
 				UiStyle style = styles.CheckBoxStyle.Normal;
				if (style == null) return;
				if (style.BackOptions.Image == value) return;
				style.BackOptions.Image = value;
            }
        }

        [
        Description("Indicates whether the Styles property should be persisted.")
        ]
        public bool ShouldSerializeStyles()
        {
            // The designer persists Styles only when the styles object reports save flags.
            return styles.HasSaveFlags();
        }

        public event EventHandler CheckedChanged
        {
            // Synchronized locks on the control instance, so concurrent add and remove calls don't
            // lose handlers.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                checkedChanged += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                checkedChanged -= value;
            }
        }

        protected virtual void OnCheckedChanged(EventArgs e)
        {
            // Skips the call when nothing is subscribed.
            if (checkedChanged != null)
            {
                checkedChanged(this, e);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
			// When the control is disabled, Disabled overrides whatever DrawState the base
			// reports.
			DrawState currControlState = Enabled ? DrawState : DrawState.Disabled;
			// The background never uses a Focused style: focus is shown as Hot for the background,
			// while the selector still receives Focused.
			DrawState bgState = currControlState == DrawState.Focused ? DrawState.Hot : currControlState;
			UiStyle bkStyle = ButtonPainter.GetControlStyle(styles.BackgroundStyle, bgState, this, false);

			renderer.DrawBackground(e.Graphics, ClientRectangle, Text, bkStyle, bgState);

			Rectangle rc = ClientRectangle;
			if (bkStyle != null)
			{
				UiStyleInfo info = new UiStyleInfo(bkStyle);
				// The selector area shrinks to the background style's content rectangle, so that
				// style's borders and padding push the selector inward.
				rc = info.GetContentRectangle(ClientRectangle);
			}
			// One more pixel is removed from every side.
			rc.Inflate(-1, -1);

			// Resolved with the unmodified state, so the renderer can tell Focused from Hot.
			UiStyle checkBoxStyle = ButtonPainter.GetControlStyle(styles.CheckBoxStyle, currControlState, this, true);

			// Without a background style the control's own BackColor is passed instead.
			renderer.DrawCheckBox(e.Graphics, rc, checkBoxStyle, bkStyle != null ? bkStyle.BackColor : BackColor,
				 Checked ? CheckState.Checked : CheckState.Unchecked, 
				 currControlState);

			// Non-System styles clip the control to a rounded region shaped by the background
			// style; System uses the plain client rectangle. The region is reassigned on every
			// paint.
			if (GetEffectiveFlatStyle() != UiFlatStyle.System)
			{
			    Region = DataDynamics.Shared.Drawing.CreateRoundedRegion(ClientRectangle, bkStyle);
			}
			else
			{
				Region = new Region(ClientRectangle);
			}

			ButtonPainter.DisposeStyle(bkStyle);
			ButtonPainter.DisposeStyle(checkBoxStyle);
            base.OnPaint(e);

        }

        protected override void  OnClick(EventArgs e)
        {
            // A click always checks; clicking a checked button never unchecks it.
            Checked = true;
            base.OnClick(e);
        }

        protected override void  OnEnter(EventArgs e)
        {
            // Focus that arrives with no mouse button down, such as by tabbing, checks the button
            // as if clicked; a mouse click goes through OnClick on its own.
            if (Control.MouseButtons == MouseButtons.None)
            {
                OnClick(e);
            }
            base.OnEnter(e);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
        }

        protected override void OnFlatStyleChanged(EventArgs e)
        {
            base.OnFlatStyleChanged(e);
            // The renderer is rebuilt after the base handles the change, so GetEffectiveFlatStyle
            // reports the new style.
            CreateRenderer();
        }

        protected override UiControlStylesBase ControlUIStyles
        {
            get
            {
                return styles;
            }
        }

        class RadioButtonClickEventArgs : System.EventArgs
        {
            public override string ToString()
            {
                return "RadioButtonClick";
            }
        }

		/// <summary>
		/// Only direct children of Parent are considered, so buttons in different containers form
		/// separate groups; with no parent nothing is cleared.
		/// </summary>
		private void UncheckSiblings()
        {
            if (Parent != null)
            {
                UiRadioButton rb;
                foreach (Control ctrl in Parent.Controls)
                {
                    if (ctrl is UiRadioButton)
                    {
                        rb = (UiRadioButton)ctrl;
                        if (!((UiRadioButton)ctrl).Equals(this))
                        {
                            rb.TabStop = false;
                            rb.Checked = false;
                        }
                    }
                }
            }
        }

		private void CreateRenderer()
        {
			// System gives the themed painter, Standard and Office2003 the ControlPaint-based one,
			// Popup and Flat their own, and any other value StandardRadioPainter.
			switch (GetEffectiveFlatStyle())
            {
				case UiFlatStyle.System :
					renderer = new ThemedRadioPainter(this);
					break;
				case UiFlatStyle.Standard :
				case UiFlatStyle.Office2003 :
					renderer = new SystemRadioPainter(this);
					break;
				case UiFlatStyle.Popup :
					renderer = new PopupRadioPainter(this);
					break;
                case UiFlatStyle.Flat:
                    renderer = new FlatRadioPainter(this);
                    break;
                default :
					renderer = new StandardRadioPainter(this);
					break;
            }
        }

		/// <summary>
		/// Shared by the Changed events of both normal styles, but it always reads the normal
		/// background style.
		/// </summary>
		private void OnNormalStyleChanged(object sender, DataDynamics.Shared.UiStyleChangedEventArgs e)
		{
			UiStyle bkStyle = styles.BackgroundStyle.Normal;
			Color clr;

			clr = bkStyle.BackColor;
			// Empty colors are ignored, and equal ones skipped, so the property setter only runs
			// on a real change.
			if (clr != Color.Empty && clr != BackColor)
			{
			    BackColor = clr;
			}

			clr = bkStyle.ForeColor;
			if (clr != Color.Empty && clr != ForeColor)
			{
			    ForeColor = clr;
			}

		    if (((long)e.ChangedProperties & BackgroundImageChangedFlag) != 0)
		    {
				// Transparency is turned on whenever the alpha level is not fully opaque (255).
				UseTransparency = bkStyle.BackOptions.AlphaLevel != 255;
		    }

			// A Left alignment in the style is never pushed to TextAlign.
			if (bkStyle.TextFormat.TextAlignment != Shared.Alignment.Left
			    && ButtonPainter.TextAlignToContentAlignment(bkStyle.TextFormat.TextAlignment) != TextAlign)
			{
			    TextAlign = ButtonPainter.TextAlignToContentAlignment(bkStyle.TextFormat.TextAlignment);
			}

			// fontUpdating blocks reentry while Font is being assigned, so a style change raised
			// during that assignment does not rebuild the font again.
			if (!fontUpdating && ((long)e.ChangedProperties & FontChangedFlags) != 0)
			{
				fontUpdating = true;
				Font f = ButtonPainter.CreateFontFromData(bkStyle.FontData, Font);
				if (f != null)
				{
				    Font = f;
				}
				fontUpdating = false;
			}
			
			Invalidate();
		}

        private void OnStylesCreated(object sender, UiControlStyleEventArgs e)
        {
			// The normal style Changed events are hooked only when bqu returns true for
			// DrawState.Normal.
			if (styles.BackgroundStyle.bqu(DrawState.Normal))
			{
				styles.BackgroundStyle.Normal.Changed += new UiStyleChangedEventHandler(OnNormalStyleChanged);
				UpdateTransparency();
			}
			if (styles.CheckBoxStyle.bqu(DrawState.Normal))
            {
				styles.CheckBoxStyle.Normal.Changed += new UiStyleChangedEventHandler(OnNormalStyleChanged);
            }

            Invalidate();
        }

        private void OnStyleChanged(object sender, UiControlStyleEventArgs e)
        {
            // Any other style change only triggers a repaint.
            Invalidate();
        }
    }
}
