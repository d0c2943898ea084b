/*
 * Hosts a borderless TextBox on a toolbar band, with an optional dropdown arrow that opens a list
 * of string items, so the tool behaves like a combo box on docked, floating and popup bands.
 * CalcSize, SetSpringSize, SetLocation and SetPopupWidth all work on the shared ControlBounds and
 * m_rcArrow rectangles: the textbox rectangle is narrowed to make room for the arrow, then the
 * arrow is placed beside it on the side given by right-to-left layout. Draw later moves the real
 * textbox onto ControlBounds and paints its frame and the arrow. Opening the list runs
 * ShowDropdownInternal, which places the list on screen, redirects keyboard input on the dock
 * manager, and blocks inside FilterWindowMessage's message loop until the list closes. Settings
 * and items are saved and restored as XML attributes or as a tagged binary stream.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace DataDynamics.SharpUI.Toolbars
{
	#region Tool Implementation
    /// <summary>
    /// Summary description for EditTool.
    /// </summary>
    [DefaultProperty("Items")]
	public sealed class EditTool : ControlTool
	{
		#region Static Members
		/// <summary>
		/// Starting size of the textbox in pixels, applied by the default constructor before any
		/// layout pass has run.
		/// </summary>
		private const int DEFAULT_HEIGHT = 16;
		private const int DEFAULT_WIDTH = 98;

		/// <summary>
		/// Standard Win32 message IDs that FilterWindowMessage examines while the dropdown list's
		/// message loop is running.
		/// </summary>
		private const int WM_CANCELMODE = 0x001F;
		private const int WM_NCACTIVATE = 0x0086;
		private const int WM_NCLBUTTONDOWN = 0x00A1;
		private const int WM_NCRBUTTONDOWN = 0x00A4;
		private const int WM_KEYDOWN = 0x0100;
		private const int WM_SYSKEYDOWN = 0x0104;
		private const int WM_LBUTTONDOWN = 0x0201;
		private const int WM_LBUTTONUP = 0x0202;
		private const int WM_RBUTTONDOWN = 0x0204;
		private const int WM_RBUTTONUP = 0x0205;

		/// <summary>
		/// Tags for the binary stream written by Save and read by Load. Each value is written as a
		/// short tag followed by its payload, and Tag_EndOfSerialize closes an item, the item list
		/// or the whole record. Changing any of these values stops streams that were saved earlier
		/// from loading correctly.
		/// </summary>
		private const int Tag_EndOfSerialize = 4095;
		private const int TOOL_COMBOBOX_READONLY = 269;
		private const int TOOL_COMBOBOX_MAXITEMS = 270;
		private const int TOOL_COMBOBOX_SHOWDROPDOWNARROW = 271;
		private const int TOOL_COMBOBOX_SELECTEDINDEX = 272;
		private const int TOOL_COMBOBOX_SORTED = 273;
		private const int TOOL_COMBOBOX_DROPDOWNWIDTH = 274;
		private const int BASE_TEXT = 2049;
		private const int COMBO_ITEMS = 2584;
		#endregion Static Members

		#region Member Variables
		private EditTypes m_EditType = EditTypes.ComboBox;
		/// <summary>
		/// The open list window. ShowDropdownInternal creates it on demand, and FilterWindowMessage
		/// closes it, disposes it and sets it to null when its loop ends, so it is normally null
		/// whenever no dropdown is showing.
		/// </summary>
		private ComboDropList m_ComboDropDown = null;
		/// <summary>
		/// Arrow area in band coordinates. CalcSize sets its width and height, SetLocation or
		/// SetPopupWidth set its position, and HitTest and Draw read it.
		/// </summary>
		private Rectangle m_rcArrow = Rectangle.Empty;
		private DDTextBox m_textboxControl = null;
		/// <summary>
		/// True while FilterWindowMessage's loop is running. A nested call returns at once, and the
		/// message handlers inside the loop clear it to end the loop.
		/// </summary>
		private bool m_bIsSubbandDisplayed = false;
		/// <summary>
		/// The tool's own item list. Items returns it only when Command is not an EditCommand.
		/// </summary>
		private ComboListCollection m_ComboItems = new ComboListCollection();
		/// <summary>
		/// -1 means nothing is selected. Any index outside the item range shows empty text (see
		/// SelectedIndex).
		/// </summary>
		private int m_iSelectedIndex = -1;
		private int m_iMaxItems = 10;
		private bool m_bReadOnly = false;
		private bool m_bSorted = false;
		/// <summary>
		/// -1 means no explicit list width. Right-to-left placement in ShowDropdownInternal uses
		/// the width only when it is not -1.
		/// </summary>
		private int m_iDropDownWidth = -1;
		private bool m_bShowDropdownArrow = true;
		/// <summary>
		/// Set when the dropdown loop starts and cleared by the first left-button-up over this
		/// tool, so the mouse release from the click that opened the list does not close it.
		/// </summary>
		private bool m_bIgnoreSelectedIndexChanged = false;
		/// <summary>
		/// Text of the textbox, captured each time the textbox gains focus.
		/// </summary>
		private string m_strOldText = null;
		/// <summary>
		/// Subclasses the textbox's native window through AssignHandle, so the filter receives that
		/// window's messages.
		/// </summary>
		private EditToolMessageFilter m_oTextBoxBase = null;
		private ToolbarManagerEventHandler m_eDropDown = null;
		private System.EventHandler m_eSelectedIndexChanged = null;
		#endregion Member Variables

		#region Constructors
        /// <summary>
        /// Summary description for EditTool.
        /// </summary>
		public EditTool() 
		{
			m_textboxControl = new DDTextBox();

			m_textboxControl.Visible = false;
			// AutoSize must be off for a TextBox before an explicit Height takes effect; otherwise
			// the height follows the font.
			m_textboxControl.AutoSize = false;
			m_textboxControl.Height = DEFAULT_HEIGHT;
			m_textboxControl.Width = DEFAULT_WIDTH;
			m_textboxControl.BorderStyle = BorderStyle.None;
			m_textboxControl.TabStop = false;
			m_textboxControl.Visible = true;

			// Attach events.
			m_textboxControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TextboxControl_OnKeyDown);
			m_textboxControl.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TextboxControl_OnKeyPress);
			m_textboxControl.GotFocus += new EventHandler(this.TextboxControl_OnGotFocus);
			m_textboxControl.LostFocus += new EventHandler(this.TextboxControl_OnLostFocus);
			m_textboxControl.MouseMove += new MouseEventHandler(this.TextboxControl_OnMouseMove);
			m_textboxControl.MouseDown += new MouseEventHandler(this.TextboxControl_OnMouseDown);
			m_textboxControl.Resize +=new EventHandler(this.TextboxControl_OnResize);

			// Registers the textbox as the hosted control and seeds the base tool's bounds and
			// size from it, so the first CalcSize starts from the default 98x16.
			HostedControl = m_textboxControl;
			ControlBounds = m_textboxControl.Bounds;
			ControlSize = m_textboxControl.Size;
			// Reading Handle on the next step creates the textbox's native window if it does not
			// exist yet, so the filter always has a real window to attach to.
			m_oTextBoxBase = new EditToolMessageFilter(this);

			// Assign the handle of textbox.
			m_oTextBoxBase.AssignHandle(m_textboxControl.Handle);
		}

		/// <summary>
		/// Creates an EditTool with the given command.
		/// </summary>
		/// <param name="command"></param>
		public EditTool(EditCommand command)
			: this()
		{
			// Assigning through the Command override calls EditCommand.Create(this). From then on,
			// Items reads the command's list instead of the tool's own.
			Command = command;
		}


		/// <summary>
		/// Copy constructor used by Clone. It builds a new textbox with the source's display
		/// settings, wires the handlers to this instance, and attaches its own message filter,
		/// because a Windows control and its handle cannot be shared between two tools.
		/// </summary>
		internal EditTool(EditTool tool, Band band, string name)
			: base(tool, band, name)
		{
			m_EditType = tool.m_EditType;

			m_textboxControl = new DDTextBox();
			m_textboxControl.Visible = tool.TextBoxControl.Visible;
			m_textboxControl.AutoSize = tool.TextBoxControl.AutoSize;
			m_textboxControl.Height = tool.TextBoxControl.Height;
			m_textboxControl.Width = tool.TextBoxControl.Width;
			m_textboxControl.BorderStyle = tool.TextBoxControl.BorderStyle;
			m_textboxControl.TabStop = tool.TextBoxControl.TabStop;
			m_textboxControl.Visible = tool.TextBoxControl.Visible;
			// Attach events.
			m_textboxControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TextboxControl_OnKeyDown);
			m_textboxControl.GotFocus += new EventHandler(this.TextboxControl_OnGotFocus);
			m_textboxControl.LostFocus += new EventHandler(this.TextboxControl_OnLostFocus);
			m_textboxControl.MouseMove += new MouseEventHandler(this.TextboxControl_OnMouseMove);
			m_textboxControl.MouseDown += new MouseEventHandler(this.TextboxControl_OnMouseDown);
			m_textboxControl.Resize +=new EventHandler(this.TextboxControl_OnResize);
			
			HostedControl = m_textboxControl;
			ControlBounds = m_textboxControl.Bounds;
			ControlSize = m_textboxControl.Size;
			m_oTextBoxBase = new EditToolMessageFilter(this);

			// Assign the handle of textbox.
			m_oTextBoxBase.AssignHandle(m_textboxControl.Handle);			

			// Reads tool.Items, which is the command's list when the source has an EditCommand,
			// and copies the strings into this clone's private list.
			for (int i = 0; i < tool.Items.Count; i++)
			{
				m_ComboItems.Add(tool.Items[i]);
			}
			// Delegates are immutable, so the clone starts with the same subscribers. Adding or
			// removing a handler on either tool afterwards does not affect the other.
			m_eSelectedIndexChanged = tool.m_eSelectedIndexChanged;
			m_eDropDown = tool.m_eDropDown;
		}
		#endregion Constructors

        /// <summary>
        /// Creates a clone of this Tool.
        /// </summary>
        /// <returns></returns>
        public override Tool Clone()
        {
            // The clone stays in the same band and gets an empty name.
            return new EditTool(this, ownerBand, string.Empty);
        }

		#region Properties
        /// <summary>
        /// Occurs when the dropdown for this combobox is opened.
        /// </summary>
		[Description("")]
		public event ToolbarManagerEventHandler DropDown
		{ 
			add	{ m_eDropDown += value;}
			remove { m_eDropDown -= value;}
		}

        /// <summary>
        /// Occurs when the selected index changes in the combo box.
        /// </summary>
		[Description("")]
		public event EventHandler SelectedIndexChanged
		{
			add	{ m_eSelectedIndexChanged += value;}
			remove { m_eSelectedIndexChanged -= value;}
		}

		/// <summary>
		/// Lets other types in the assembly ask DropDown subscribers whether the list may open,
		/// without showing it.
		/// </summary>
		internal bool ConfirmDropDown()
		{
			return OnDropDown();
		}

		/// <summary>
		/// Returns true when there are no subscribers. Otherwise it raises DropDown with fresh
		/// args, and any handler that sets Cancel makes it return false. ShowDropdownInternal stops
		/// on false.
		/// </summary>
		private bool OnDropDown()
		{
			if (m_eDropDown != null)
			{
				ToolbarManagerEventArgs evt = new ToolbarManagerEventArgs();					
				m_eDropDown(this, evt);
				return !evt.Cancel;
			}
			return true;
		}

		internal void ResetState()
		{
		}

		/// <summary>
		/// Called by the SelectedIndex setter on every assignment, including one that does not
		/// change the index.
		/// </summary>
		private void OnSelectedIndexChanged()
		{
			if (m_eSelectedIndexChanged != null)
			{
				m_eSelectedIndexChanged(this, EventArgs.Empty);
			}
		}

		/// <summary>
        /// Gets or sets the Command associated with this Tool.
        /// </summary>
        [Description("Gets or sets the Command associated with this Tool.")]
        [DefaultValue(null)]
        public override Command Command
        {
            get { return base.Command; }
            set
            {
                // Acts only on a change, so assigning the same command twice does not call Create
                // again.
                if (base.Command != value)
                {
                    base.Command = value;
                    if (value is EditCommand)
                    {
                        ((EditCommand)value).Create(this);
                    }
                }
            }
        }
		#endregion Properties

		#region Events
		/// <summary>
		/// Marks the Enter character as handled so the textbox does not process it. The Return key
		/// itself is acted on in TextboxControl_OnKeyDown.
		/// </summary>
		private void TextboxControl_OnKeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '\r')
			{
				e.Handled = true;
				return;
			}
		}

		/// <summary>
		/// Escape cancels the edit. Return clicks the tool and then restores focus. Alt+Down,
		/// Alt+Up and F4 toggle the list. Plain Down and Up move the selection one step but stop at
		/// the ends: with 3 items and index 2, Down tests 3 &lt; 3, does nothing and leaves the key
		/// unhandled.
		/// </summary>
		private void TextboxControl_OnKeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				CancelEdit();
				e.Handled = true;
				return;
			}
			else if (e.KeyCode == Keys.Return)
			{
				TriggerClick();
				e.Handled = true;
                // Hands focus back to wherever the dock manager last saved it, so the caret leaves
                // the textbox after the command runs.
                ParentBand.UiToolbarManager.BandDockManager.RestoreFocus();
				return;
			}
			else if (e.KeyCode == Keys.Down)
			{
				if (e.Alt)
				{
					// The toggle does not set Handled. Setting it to true blocks in
					// ShowDropdownInternal until the list closes.
					DroppedDown = !DroppedDown;
					return;
				}
				else if (m_iSelectedIndex + 1 < Items.Count)
				{
					// The setter replaces the text and raises SelectedIndexChanged. SelectAll then
					// highlights the new text so typing overwrites it. From index -1 with at least
					// one item, Down selects item 0.
					SelectedIndex = m_iSelectedIndex + 1;
					m_textboxControl.SelectAll();
					e.Handled = true;
					return;
				}
			}	
			else if (e.KeyCode == Keys.Up)
			{
				if (e.Alt)
				{
					DroppedDown = !DroppedDown;
					return;
				}
				else if (m_iSelectedIndex - 1 >= 0)
				{
					SelectedIndex = m_iSelectedIndex - 1;
					m_textboxControl.SelectAll();
					e.Handled = true;
					return;
				}
			}
            else if (e.KeyCode == Keys.F4)
            {
                DroppedDown = !DroppedDown;
                return;
            }
		}

		/// <summary>
		/// Keeps the tool's layout in step when the textbox is resized from outside. It acts only
		/// when the textbox bounds differ from ControlBounds.
		/// </summary>
		private void TextboxControl_OnResize(object sender, EventArgs e)
		{
			if ((m_textboxControl != null))
			{
				if (!m_textboxControl.Bounds.Equals(ControlBounds))
				{
					ControlBounds = m_textboxControl.Bounds;
					// In spring mode the width comes from the space left in the band, so
					// ControlSize is not taken from the textbox.
					if (!((ISpringSizable)this).IsSpring)
					{
						ControlSize = m_textboxControl.Size;
					}
					// Flags a size pass and a repaint; Refresh then applies both.
					NeedsCalcSize = true;
					NeedsInvalidate = true;
					Refresh();
				}
			}
		}

		/// <summary>
		/// Returns the tool to Normal when the textbox loses focus, mirroring the Raised state set
		/// on focus.
		/// </summary>
		private void TextboxControl_OnLostFocus(object sender, EventArgs e)
		{
			if (State != ToolState.Normal)
			{
				State = ToolState.Normal;
			}
			OnLostFocus();
		}
		/// <summary>
		/// Saves the current text and raises the tool from Normal to Raised, so the tool shows as
		/// active while it is being edited.
		/// </summary>
		private void TextboxControl_OnGotFocus(object sender, EventArgs e)
		{
			m_strOldText = m_textboxControl.Text;
			if (State == ToolState.Normal)
			{
				State = ToolState.Raised;
			}
			OnGotFocus();
		}

		private void TextboxControl_OnMouseDown(object sender, MouseEventArgs e)
		{
			OnMouseDown(e.Button, e.Clicks, e.X, e.Y, e.Delta);
		}

		/// <summary>
		/// The band never sees mouse moves over the child textbox, so they are forwarded as a hit
		/// test in toolbar-manager coordinates, but only while the textbox does not have focus.
		/// </summary>
		private void TextboxControl_OnMouseMove(object sender, MouseEventArgs e)
		{
			if ((Visible) && (ownerBand != null) && ownerBand.UiToolbarManager != null && m_textboxControl != null && !m_textboxControl.ContainsFocus)
			{
				Point pt = Point.Empty;
				// Converts from textbox-local to parent-client coordinates. With the textbox at
				// (40,3) and the mouse at (5,4), pt becomes (45,7).
				pt.X = m_textboxControl.Left + e.X;
				pt.Y = m_textboxControl.Top + e.Y;
				// Parent client to screen, then screen to the manager parent's client area.
				// ProcessHitTest receives both that point and the original one.
				Point p = ownerBand.UiToolbarManager.Parent.PointToClient(m_textboxControl.Parent.PointToScreen(pt));
				ownerBand.UiToolbarManager.BandDockManager.ProcessHitTest(ownerBand, p, m_textboxControl.Parent, pt);
			}
		}
		#endregion Events

		#region Overrides
		/// <summary>
		/// Chooses between content sizing, which grows DockSize around the textbox, and fixed or
		/// stretched sizing, which narrows the textbox to fit the arrow inside the space it already
		/// has.
		/// </summary>
		protected override void CalcSize(Graphics graphics)
		{
			base.CalcSize (graphics);
			if (ownerBand != null)
			{			
				// Content autosize always takes the growing path. Spring autosize takes it too
				// when the band is floating or docked left or right, when the band is neither
				// stretched nor filling its docking row, or when the band is not a DockableBand.
				bool bSpring = (AutoSizeValue == AutoSizeTypes.Content);
				if (!bSpring && AutoSizeValue == AutoSizeTypes.Spring)
				{
					if (ownerBand is DockableBand)
					{
						if (((DockableBand)ownerBand).DockingArea == DockAreaTypes.Floating 
							|| ((DockableBand)ownerBand).DockingArea == DockAreaTypes.Right 
							|| ((DockableBand)ownerBand).DockingArea == DockAreaTypes.Left)
						{
							bSpring = true;
						}
						else if (!((DockableBand)ownerBand).Stretch 
							&& !ownerBand.UiToolbarManager.FillDockingRow)
						{
							bSpring = true;
						}
					}
					else 
					{
						bSpring = true;
					}
				}

				Rectangle rcTextboxBounds = ControlBounds;
				if (bSpring)
				{
					// Grows the preferred size by 2 in each direction. On a toolbar the arrow
					// width is added as well: DockSize 100x20 with an arrow width of 13 becomes
					// 115x22.
					Size szPrefSize = DockSize;
					szPrefSize.Width += 2;
					szPrefSize.Height += 2;
					// A popup gets 2 more pixels of width, and its extraArea and borderAreaRect
					// are resized to match. The arrow width is not added to the popup's size;
					// SetPopupWidth places the arrow later.
					if (ownerBand is PopupMenu)
					{
						szPrefSize.Width += 2;
						Rectangle rc = extraArea;
						rc = extraArea;
						rc.Size = szPrefSize;
						extraArea = rc;
						rc = borderAreaRect;
						rc.Size = szPrefSize;
						borderAreaRect = rc;
						if (m_bShowDropdownArrow)
						{
							ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
							m_rcArrow.Width = GetArrowWidth(style);
							// Arrow height is the textbox height plus a padding that depends on
							// the style.
							m_rcArrow.Height = rcTextboxBounds.Height + GetArrowHeightPadding(style);
							ControlBounds = rcTextboxBounds;
						}
					}
					else
					{
						if (m_bShowDropdownArrow)
						{
							ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
							m_rcArrow.Width = GetArrowWidth(style);
							m_rcArrow.Height = rcTextboxBounds.Height + GetArrowHeightPadding(style);
							ControlBounds = rcTextboxBounds;
							szPrefSize.Width += m_rcArrow.Width;
						}
					}
					DockSize = szPrefSize;
				}
				else
				{
					// Fixed size: the textbox must fit inside its existing bounds. In a popup it
					// loses 2 pixels each way plus the arrow width. On a toolbar, bounds of 120x22
					// at y=4 with an arrow width of 13 become 106x20 at y=3.
					if (AutoSize == AutoSizeTypes.None)
					{
						if (ownerBand is PopupMenu)
						{
							rcTextboxBounds.Width -= 2;
							rcTextboxBounds.Height -= 2;
							if (m_bShowDropdownArrow)
							{
								ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
								m_rcArrow.Width = this.GetArrowWidth(style);
								m_rcArrow.Height = rcTextboxBounds.Height + this.GetArrowHeightPadding(style);
								rcTextboxBounds.Width -= m_rcArrow.Width;
							}
						}
						else
						{
							int iWidth = rcTextboxBounds.Width - 1;
							rcTextboxBounds.Height -= 2;
							rcTextboxBounds.Y -= 1;
							if (m_bShowDropdownArrow)
							{
								ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
								m_rcArrow.Width = this.GetArrowWidth(style);
								m_rcArrow.Height = rcTextboxBounds.Height + this.GetArrowHeightPadding(style);
								iWidth -= m_rcArrow.Width;
							}
							rcTextboxBounds.Width = iWidth;
						}
						ControlBounds = rcTextboxBounds;
						// Returns early so the fixed-size result is not narrowed again by the
						// arrow step below.
						return;
					}

					// Stretched spring path: the textbox gives up the arrow's width. Without an
					// arrow, ControlBounds stays as it is.
					if (m_bShowDropdownArrow)
					{
						ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
						m_rcArrow.Width = GetArrowWidth(style);
						m_rcArrow.Height = rcTextboxBounds.Height + this.GetArrowHeightPadding(style);
						rcTextboxBounds.Width -= m_rcArrow.Width;
						ControlBounds = rcTextboxBounds;
					}
				}
			}
		}

		/// <summary>
		/// Runs after the base class has placed the tool. It shifts the textbox by a pixel offset
		/// that depends on the band type, then puts the arrow on the right, or on the left in
		/// right-to-left layout.
		/// </summary>
		protected override void SetLocation(Point pt)
		{
			base.SetLocation(pt);
			if (ownerBand == null) 
				return;
			// Copies the manager parent's RightToLeft to the textbox only when it differs, so the
			// caret and text alignment match the form.
			if (m_textboxControl.RightToLeft != ownerBand.UiToolbarManager.Parent.RightToLeft)
				m_textboxControl.RightToLeft = ownerBand.UiToolbarManager.Parent.RightToLeft;	

			// Toolbars move the textbox 1 pixel right. Popups with autosize move it 2 pixels left
			// and 2 down. Fixed popups stay where they are.
			Rectangle rcTextbox = ControlBounds;
			if (ownerBand is PopupMenu)
			{
				if (AutoSize != AutoSizeTypes.None)
				{
					rcTextbox.X -= 2;
					rcTextbox.Y += 2;
				}
			}
			else
			{
				rcTextbox.X += 1;
			}

			ControlBounds = rcTextbox;
			if (m_bShowDropdownArrow)
			{
				if (!(ownerBand is PopupMenu))
				{
					ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
					// Arrow top is 2 pixels above the textbox top, plus a style offset.
					m_rcArrow.Y = rcTextbox.Y - 2 + this.GetArrowTopOffset(style);
					if (ownerBand.UiToolbarManager.RightToLeftInternal)
					{
						m_rcArrow.X = rcTextbox.Left;
						// In right-to-left layout the arrow takes the textbox's left edge and the
						// textbox starts where the arrow ends. With X=10 and an arrow width of 13,
						// the arrow spans 10 to 23 and the textbox starts at 23.
						rcTextbox.X = m_rcArrow.Right;
						ControlBounds = rcTextbox;
					}
					else
					{
						m_rcArrow.X = rcTextbox.Right;
					}
				}
				else
				{
					// Only autosized popups place an arrow here. For fixed popups, SetPopupWidth
					// positions it.
					if (AutoSize != AutoSizeTypes.None)
					{
						ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle ;
						rcTextbox.X -= m_rcArrow.Width;
						ControlBounds = rcTextbox;
						if (ownerBand.UiToolbarManager.RightToLeftInternal)
						{
							m_rcArrow.X = rcTextbox.Left;
							rcTextbox.X = m_rcArrow.Right;
							ControlBounds = rcTextbox;
						}
						else
						{
							m_rcArrow.X = rcTextbox.Right;
						}
                        m_rcArrow.Y = rcTextbox.Y - 2 + this.GetArrowTopOffset(style);
					}
				}
			}
		}

		/// <summary>
		/// The arrow is checked first and returns SubBandArea. A read-only textbox area returns
		/// SubBandArea too, so it behaves like the arrow. An editable one returns Normal, and
		/// anything outside both goes to the base test.
		/// </summary>
		protected override ToolHitTestValues HitTest(Point pt)
		{
			if (m_bShowDropdownArrow && m_rcArrow.Contains(pt))
			{
				return ToolHitTestValues.SubBandArea;
			}
			else
			{
				Rectangle rcTextbox = ControlBounds;
				if (rcTextbox.Contains(pt))
				{
					if (m_bReadOnly)
						return ToolHitTestValues.SubBandArea;
					else
						return ToolHitTestValues.Normal;
				}
			}
			return base.HitTest (pt);
		}

		protected override void GenerateClick()
		{
			bool bCancel = false;
			// RaiseToolClickForTool returns true when a handler cancels, which skips OnClick.
			// PrepareClick, the adaptive counters and the focus reset still run.
			if (this.ParentBand != null && this.ParentBand.UiToolbarManager != null )
				bCancel = this.ParentBand.UiToolbarManager.RaiseToolClickForTool(this, GeneratedByTypes.ToolPress);
			PrepareClick();
			if (!bCancel)
				OnClick();
			UpdateAdaptiveCounters();
			if (this.Control != null)
				this.Control.Focus();
		}



		/// <summary>
		/// Gets or sets the size of this EditTool.
		/// </summary>
		[Description("Gets or sets the size of this EditTool.")]
		public override Size Size
		{
			// A tool docked vertically with a display mode other than Hide reports the base size,
			// because it is drawn as a plain tool. Otherwise it returns SpringSize2 in spring
			// mode, or DockSize.
			get 
			{ 
				Size size = DockSize;				
				if (ownerBand != null && ownerBand is DockableBand) 
				{
					DockAreaTypes areaType = ((DockableBand)ownerBand).DockingArea;
					if (areaType == DockAreaTypes.Left || areaType == DockAreaTypes.Right)
					{
						if (VerticalDisplayMode != VerticalDisplayTypes.Hide)
						{
							return base.Size;
						}
					}
				}
                if ((ownerBand != null) && (this.Control != null) && !this.Control.Visible)
                {
					// A side effect of reading Size: a hidden textbox is shown again when the tool
					// and band are visible and the tool is not read-only.
					bool bShow = isVisible && (ParentBand.Visible && this.InternalVisible) && !m_bReadOnly;
					if (bShow != this.Control.Visible)
						this.Control.Visible = bShow;
				}
				if (((ISpringSizable)this).IsSpring)
					return SpringSize2;
				return size;
			}
			set
			{
				base.Size = value;			
			}
		}

		/// <summary>
		/// Gets or sets the size of the dropdown for this EditTool.
		/// </summary>
		[Description("Gets or sets the size of the dropdown for this EditTool.")]
		[Localizable(true)]
		[DefaultValue(-1)]
		public int DropDownWidth
		{
			get { return m_iDropDownWidth; }
			// Only repaints. The width is applied the next time ShowDropdownInternal places the
			// list.
			set { m_iDropDownWidth = value; Refresh(); }
		}
		
		/// <summary>
		/// Gets or sets whether the dropdown for the EditTool is showing.
		/// </summary>
		[Description("Gets or sets whether the dropdown for the EditTool is showing.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Localizable(true)]
		public bool DroppedDown
		{
			get
			{
				// True only while the list exists and is visible.
				return m_ComboDropDown != null && m_ComboDropDown.Visible;
			}
			set
			{
				if (value)
				{
					// Blocks until the list closes, because ShowDropdownInternal runs the modal
					// message loop. Reading DroppedDown right after setting it true therefore
					// gives false.
					ShowDropdownInternal(false);
				}
				else
				{
					if (m_ComboDropDown != null && m_ComboDropDown.Visible)
						m_ComboDropDown.Visible = false;
				}
			}
		}

		internal int SelectedIndexInternal
		{
			get { return m_iSelectedIndex; }
			set 
			{ 
				// Stores the index and notifies accessibility clients only. Unlike SelectedIndex,
				// it does not change the text or raise SelectedIndexChanged.
				if (m_iSelectedIndex != value)
				{
					m_iSelectedIndex = value;
					if (m_ComboDropDown != null && m_ComboDropDown.Visible)
					{
						((System.Windows.Forms.Control.ControlAccessibleObject)m_ComboDropDown.AccessibilityObject).NotifyClients(AccessibleEvents.Selection); 
					}
				}
			}
		}
		/// <summary>
		/// Gets or sets the index of the selected item.
		/// </summary>
		[Description("Gets or sets the index of the selected item.")]
		[DefaultValue(-1)]
		[Localizable(true)]
		public int SelectedIndex
		{
			get
			{
				return m_iSelectedIndex;
			}
			set
			{
				// Stores the value even when it does not change. With 2 items, setting 5 keeps
				// index 5 and shows empty text.
				bool bChanged = (m_iSelectedIndex != value);
				m_iSelectedIndex = value;
				// After CleanUp the textbox is null. The index is kept, but no text, event or
				// notification follows.
				if (this.TextBoxControl == null)
					return;			
				if (m_iSelectedIndex >= 0 && m_iSelectedIndex < this.Items.Count)
				{
                    this.TextBoxControl.Text = this.Items[m_iSelectedIndex];
				}
				else
				{
					this.TextBoxControl.Text = string.Empty;
				}
                // Raised on every assignment; only the accessibility notification below depends on
                // bChanged.
                this.OnSelectedIndexChanged();
				// An open list gets a Selection notification. Otherwise the tool reports Focus.
				if (bChanged)
				{
					if (m_ComboDropDown != null && m_ComboDropDown.Visible)
					{
						((System.Windows.Forms.Control.ControlAccessibleObject)m_ComboDropDown.AccessibilityObject).NotifyClients(AccessibleEvents.Selection);
					}
					else
					{
	                    this.NotifyAccessibilityEvent(AccessibleEvents.Focus);					
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the Control associated with this Tool.
		/// </summary>
		[DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override Control Control
		{
			get
			{
				return base.Control;	
			}
			set
			{
				base.Control = value;
			}
		}

		/// <summary>
		/// Gets the TextBox associated with this Tool.
		/// </summary>
		[Description("Gets the TextBox associated with this Tool.")]
		[Localizable(true)]
		[TypeConverter("DataDynamics.SharpUI.Toolbars.Design.TextboxControlConverter, SharpUI.Toolbars.Design")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public TextBox TextBoxControl
		{
			get
			{
				return m_textboxControl;
			}
		}

		/// <summary>
		/// Gets or sets the maximum number of items to display in the dropdown.
		/// </summary>
		[Description("Gets or sets the maximum number of items to display in the dropdown.")]
		[Localizable(true)]
		[DefaultValue(10)]
		public int MaxDropDownItems
		{
			get { return m_iMaxItems; }
			// Not checked for range; the value is stored as given.
			set { m_iMaxItems = value; }
		}

		/// <summary>
		/// Gets or sets whether to show the Dropdown arrow of the EditTool to show as a combobox.
		/// </summary>
		[DefaultValue(true)]
		[Localizable(true)]
		[Description("Gets or sets whether to show the Dropdown arrow of the EditTool to show as a combobox.")]
		public bool ShowDropdownArrow
		{
			get
			{
				return m_bShowDropdownArrow;
			}
			set
			{
				m_bShowDropdownArrow = value;
				// Adding or removing the arrow changes the width split, so the next layout pass
				// has to recalculate.
				NeedsCalcSize = true;
				Refresh();
			}
		}

		/// <summary>
		/// Gets or sets whether the Items should be sorted alphabetically.
		/// </summary>
		[DefaultValue(false)]
		[Localizable(true)]
		[Description("Gets or sets whether the Items should be sorted alphabetically.")]
		public bool Sorted
		{
			get 
			{ 
				return m_bSorted; 
			}
			set 
			{ 
				m_bSorted = value; 
				// Applied to whichever list Items returns, which may be the command's list rather
				// than the tool's own.
				Items.Sorted = value;
			}
		}

		/// <summary>
		/// Gets or sets whether the textbox portion of the EditTool is readonly.
		/// </summary>
		[DefaultValue(false)]
		[Localizable(true)]
		[Description("Gets or sets whether the textbox portion of the EditTool is readonly.")]
		public bool ReadOnly
		{
			get
			{
				return m_bReadOnly;
			}
			set
			{
				m_bReadOnly = value;
				// HideControl keeps the real textbox hidden. Draw then paints the text itself
				// through DrawTextBoxFrame, and CanFocus becomes false.
				HideControl = value;
			}
		}

		/// <summary>
		/// Gets the items associated with this EditTool.
		/// </summary>
		[Description("Gets the items associated with this EditTool.")]
		[Localizable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design",typeof(System.Drawing.Design.UITypeEditor))]
		public ComboListCollection Items
		{
			get 
            { 
                // An EditCommand owns the items, so tools sharing that command share one list.
                if (Command == null || !(Command is EditCommand))
				    return m_ComboItems;
                return ((EditCommand)Command).Items;
			}
		}

        /// <summary>
        /// Designer serialization hook: the items are serialized with the tool only when the tool
        /// owns them, not when an EditCommand does.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeItems()
        {
            if (Command == null || !(Command is EditCommand))
                return true;
            return false;
        }
		#endregion Properties

		#region Overrides
		/// <summary>
		/// Vertical docking with a display mode other than Hide hides the textbox and skips spring
		/// sizing altogether.
		/// </summary>
		protected override void SetSpringSize(Size szSpring, Graphics graphics)
		{
			if (ownerBand != null && ownerBand is DockableBand) 
			{
				DockAreaTypes areaType = ((DockableBand)ownerBand).DockingArea;
				if (areaType == DockAreaTypes.Left || areaType == DockAreaTypes.Right)
				{
					if (VerticalDisplayMode != VerticalDisplayTypes.Hide)
					{
						if (this.Control != null && this.Control.Visible)
							this.Control.Visible = false;

						return;
					}
				}
			}

            // Shows the textbox again when the tool and band are visible and the tool is not
            // read-only.
            if ((this.Control != null) && !this.Control.Visible)
            {
                this.Control.Visible = isVisible && (ParentBand.Visible && this.InternalVisible) && !m_bReadOnly;
            }
			base.SetSpringSize(szSpring, graphics);

			if ((HostedControl != null))
			{
				Rectangle rcTextbox = ControlBounds;
				// After the base spring sizing, the textbox loses 1 pixel and the arrow width, and
				// moves up 1 pixel.
				int iWidth = rcTextbox.Width - 1;
				if (m_bShowDropdownArrow)
				{
					iWidth -= m_rcArrow.Width;
				}
				rcTextbox.Width =  iWidth;
				rcTextbox.Y -= 1;
				ControlBounds = rcTextbox;
				Point point = locationPoint;
				// Running SetLocation again reapplies the band offsets and places the arrow
				// against the resized textbox.
				this.SetLocation(point);
			}
		}

		/// <summary>
		/// An open list counts as input focus even though the textbox itself may not have it.
		/// </summary>
		protected override bool HasInputFocus
		{
			get
			{
				return base.HasInputFocus || (m_ComboDropDown != null && m_ComboDropDown.Visible);
			}
		}

		public override void HideDropdown()
		{
			if (m_ComboDropDown != null)
			{	
				m_ComboDropDown.Visible = false;
			}
		}


		/// <summary>
		/// Positions the list below the tool, inside the working area of the screen, then runs the
		/// modal loop.
		/// </summary>
		protected override void ShowDropdownInternal(bool bUseAnimation)
		{
			UiToolbarManager oManager =	ownerBand.UiToolbarManager;
			// Does nothing without a manager, at design time, or in customize mode.
			if (oManager == null || oManager.DesignTimeMode || oManager.CurrentMode == CurrentModeTypes.Customize)
				return;
			if (!OnDropDown())
				return;

			// Created on first use with the textbox font, and reused only until
			// FilterWindowMessage disposes it.
			if (m_ComboDropDown == null)
				m_ComboDropDown = new ComboDropList(this.TextBoxControl.Font);
			m_ComboDropDown.Tool = this;
			Point ptDropLocation = Point.Empty;
			Dock pDockingPanel = null;
			// A docked band takes its screen position from the dock manager. Floating and popup
			// bands use their form's position instead.
			if (ownerBand is DockableBand)
			{
				pDockingPanel = oManager.BandDockManager.GetDock(((DockableBand)ownerBand).DockingArea);
			}
			if (pDockingPanel != null)
			{
				// Starts just under the control and 1 pixel to its left.
				ptDropLocation = oManager.BandDockManager.GetDockedBandLocation(this.Control.Location, ownerBand as DockableBand);
				ptDropLocation.Y += this.Control.Size.Height;
				ptDropLocation.X -= 1;

				// Clamping uses the working area of the screen under the drop point, which
				// excludes the taskbar.
				Screen scr = Screen.FromPoint(ptDropLocation);
				Rectangle rect = scr.WorkingArea;

				// In right-to-left layout with an explicit width, the list's right edge is lined
				// up with the control's. With a control 120 wide and a list 200 wide, X moves 80
				// to the left.
				if (oManager.RightToLeftInternal && m_iDropDownWidth != -1)
				{
					ptDropLocation.X += (this.Control.Width - m_iDropDownWidth);
					
					if (ptDropLocation.Y + m_ComboDropDown.Size.Height > rect.Bottom)
					{
						// When the list would run past the bottom of the screen, it flips above
						// the control. With Y=1000, a control 20 high, a list 150 high and a
						// bottom edge of 1040, Y becomes 1000-168=832.
						ptDropLocation.Y = ptDropLocation.Y - (this.Control.Size.Height + m_ComboDropDown.Size.Height - 2);
					}
					if (ptDropLocation.X < rect.Left)
					{
						ptDropLocation.X = rect.Left;
					}
					else if (ptDropLocation.X + m_ComboDropDown.Size.Width > rect.Right)
					{
						// Moves left by the overflow so the list's right edge meets the screen
						// edge. X=1900 with width 200 and right edge 1920 gives 1720.
						ptDropLocation.X = ptDropLocation.X - ((ptDropLocation.X + m_ComboDropDown.Size.Width) - rect.Right);
					}
				}
				else
				{
					if (ptDropLocation.Y + m_ComboDropDown.Size.Height > rect.Bottom)
					{
						ptDropLocation.Y = ptDropLocation.Y - (this.Control.Size.Height + m_ComboDropDown.Size.Height - 2);
					}
					if (ptDropLocation.X + m_ComboDropDown.Size.Width > rect.Right)
					{
						ptDropLocation.X = ptDropLocation.X - ((ptDropLocation.X + m_ComboDropDown.Size.Width) - rect.Right);
					}
					else if (ptDropLocation.X < rect.Left)
					{
						ptDropLocation.X = rect.Left;
					}
				}
			}
			else
			{
				// Finds the floating form for a dockable band or the popup form for any other
				// band. When neither is found, the location stays at Point.Empty.
				ContainerControl cc = null;
				if (ownerBand is DockableBand)
				{
					cc = oManager.BandDockManager.FindFloatingForm(ownerBand);
				}
				else
				{
					cc = oManager.BandDockManager.FindPopupForm(ownerBand);
				}
				if (cc != null)
				{
					// Half the horizontal non-client width is taken as one side border. A form 206
					// wide with a client 200 wide gives 3.
					int iWindowBorder = (cc.Width - cc.ClientSize.Width) / 2;
					int iWindowHeight = cc.Height - cc.ClientSize.Height - iWindowBorder;
					
					ptDropLocation.X = cc.Location.X + iWindowBorder + this.Control.Location.X;
					// iWindowHeight is the top non-client height, caption plus top border: a form
					// 130 high with a client 100 high and a border of 3 gives 27. Subtracting 1
					// makes the list overlap the control's bottom edge.
					ptDropLocation.Y = cc.Location.Y + iWindowHeight + this.Control.Location.Y + (this.Control.Size.Height - 1);
					
					Screen scr = Screen.FromPoint(ptDropLocation);
					Rectangle rect = scr.WorkingArea;
					
					if (oManager.RightToLeftInternal && m_iDropDownWidth != -1)
					{
						ptDropLocation.X += (this.Control.Width - m_iDropDownWidth);
						
						if (ptDropLocation.Y + m_ComboDropDown.Size.Height > rect.Bottom)
						{
							ptDropLocation.Y = ptDropLocation.Y - (this.Control.Size.Height + m_ComboDropDown.Size.Height - 2);
						}
						if (ptDropLocation.X < rect.Left)
						{
							ptDropLocation.X = rect.Left;
						}
						else if (ptDropLocation.X + m_ComboDropDown.Size.Width > rect.Right)
						{
							ptDropLocation.X = ptDropLocation.X - ((ptDropLocation.X + m_ComboDropDown.Size.Width) - rect.Right);
						}
					}
					else
					{
						if (ptDropLocation.Y + m_ComboDropDown.Size.Height > rect.Bottom)
						{
							ptDropLocation.Y = ptDropLocation.Y - (this.Control.Size.Height + m_ComboDropDown.Size.Height - 2);
						}
						if (ptDropLocation.X + m_ComboDropDown.Size.Width > rect.Right)
						{
							ptDropLocation.X = ptDropLocation.X - ((ptDropLocation.X + m_ComboDropDown.Size.Width) - rect.Right);
						}
						else if (ptDropLocation.X < rect.Left)
						{
							ptDropLocation.X = rect.Left;
						}
					}
				}

			}
			// Shows the list, then saves the dock manager's drag mode, key eating and key receiver
			// and replaces them, so keyboard input is routed to this tool while the list is open.
			m_ComboDropDown.Location = ptDropLocation;
			m_ComboDropDown.Visible = true;
			subBandShown = true;
			ToolbarDisplayMode oKeyboardMode = oManager.BandDockManager.DragMode;
			bool oOldParentFormEatKeys = oManager.BandDockManager.EatParentFormKeys;
			Tool oOldReceiver = oManager.BandDockManager.KeyReceiverTool;

			oManager.BandDockManager.DragMode = ToolbarDisplayMode.ForToolbar;
			oManager.BandDockManager.EatParentFormKeys = true;
			oManager.BandDockManager.KeyReceiverTool = this;
			((System.Windows.Forms.Control.ControlAccessibleObject)m_ComboDropDown.AccessibilityObject).NotifyClients(AccessibleEvents.Selection);
			// Blocks here until the list is closed or the loop is ended.
			FilterWindowMessage();

			// Restores the saved dock-manager state in reverse order, after the list is already
			// gone.
			subBandShown = false;
			oManager.BandDockManager.DragMode = oKeyboardMode;
			oManager.BandDockManager.EatParentFormKeys = oOldParentFormEatKeys;
			oManager.BandDockManager.KeyReceiverTool = oOldReceiver;
		}
		#endregion Overrides

		#region Methods
		/// <summary>
		/// Null whenever no list is open.
		/// </summary>
		internal ComboDropList ComboDropdown
		{
			get
			{
				return m_ComboDropDown;
			}
		}

		/// <summary>
		/// Runs after the base class has fixed the popup width. It moves the textbox by the arrow
		/// width, then trims it and places the arrow to the right, or to the left in right-to-left
		/// layout, with a style offset.
		/// </summary>
		protected override void SetPopupWidth(Graphics graphics, int iWidth)
		{
			base.SetPopupWidth(graphics, iWidth);

			Rectangle rcTextbox = ControlBounds;

            if (ownerBand.UiToolbarManager.RightToLeftInternal)
                rcTextbox.X += this.m_rcArrow.Width;
            else
                rcTextbox.X -= this.m_rcArrow.Width;

            // Fixed size, left to right: the two shifts combine to X+1 and the width shrinks by 2
            // plus the arrow. X=30 and width 150 with an arrow width of 13 become X=31 and width
            // 135.
            if (AutoSize == AutoSizeTypes.None)
			{
                if (ownerBand.UiToolbarManager.RightToLeftInternal)
					rcTextbox.X -= 1;
				else
				{
					rcTextbox.X += (1 + m_rcArrow.Width);
					rcTextbox.Width -= (2 + m_rcArrow.Width);
				}
				rcTextbox.Y += 1;
				rcTextbox.Height -= 2;
				if (m_bShowDropdownArrow)
				{
					ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
					// The arrow sits 2 pixels above the textbox top plus the style offset. On the
					// right it also gets a horizontal style offset.
					m_rcArrow.Y = rcTextbox.Y - 2  + this.GetArrowTopOffset(style);
                    if (ownerBand.UiToolbarManager.RightToLeftInternal)
						m_rcArrow.X = rcTextbox.Left - m_rcArrow.Width;
					else
					{
						m_rcArrow.X = rcTextbox.Right;
						m_rcArrow.X += GetArrowOffset(style);
					}
				}
			}
			else
			{
				// Autosized: moves down 1. Combined with the earlier shift, X changes by the arrow
				// width plus 1, leftwards, or rightwards in right-to-left layout.
				rcTextbox.Y += 1;
				if (ownerBand.UiToolbarManager.RightToLeftInternal)
					rcTextbox.X += 1;
				else
					rcTextbox.X -= 1;
				if (m_bShowDropdownArrow)
				{
					ToolbarStyles style = ownerBand.UiToolbarManager.ToolbarStyle;
					m_rcArrow.Y = rcTextbox.Y - 2  + this.GetArrowTopOffset(style);
                    if (ownerBand.UiToolbarManager.RightToLeftInternal)
						m_rcArrow.X = rcTextbox.Left - m_rcArrow.Width;
					else
					{
						m_rcArrow.X = rcTextbox.Right;
						m_rcArrow.X += GetArrowOffset(style);
					}
				}
			}
			ControlBounds = rcTextbox;
		}


		protected override int GetTextWidth(Graphics graphics)
		{
			return base.GetTextWidth(graphics);
		}



		/// <summary>
		/// Vertical docking with a display mode other than Hide falls back to drawing as a plain
		/// tool. Otherwise it draws the textbox and, when the tool is read-only, also paints the
		/// background and text. The arrow is drawn last, over both.
		/// </summary>
		internal override void Draw(Graphics theGraphics, Point point)
		{
			if (ParentBand == null)
				return;
            // Cleared before drawing so a repaint requested during the draw is not lost.
            needsRepaint = false;
            if (ownerBand != null && ownerBand is DockableBand)
            {
                DockAreaTypes areaType = ((DockableBand)ownerBand).DockingArea;
                if (areaType == DockAreaTypes.Left || areaType == DockAreaTypes.Right)
                {
                    if (VerticalDisplayMode != VerticalDisplayTypes.Hide)
                    {
                        base.Draw(theGraphics, point);
                        return;
                    }
                }
            }
			if (m_bReadOnly)
			{
				DrawTextBox(theGraphics, point);
				DrawTextBoxFrame(theGraphics, ControlBounds, ParentBand.UiToolbarManager);
			}
			else
				DrawTextBox(theGraphics, point);
			if (m_bShowDropdownArrow)
				DrawDropdownArrow(theGraphics, m_rcArrow, ParentBand.UiToolbarManager);
		}

		/// <summary>
		/// Moves the real textbox onto ControlBounds, copies the command's Enabled state, and
		/// paints a frame around the textbox. In popups it also paints the separator, highlight and
		/// background.
		/// </summary>
		internal void DrawTextBox(Graphics theGraphics, Point point)
		{
			// First draw the textbox.
			Rectangle rcTextbox = Rectangle.Empty;
			// Stops when the band is missing or the textbox was disposed by CleanUp.
			if (ParentBand == null || m_textboxControl == null)
				return;
			needsRepaint = false;
			if (m_textboxControl.Parent == null)
			{
				UpdateControlState();
			}
            if (ownerBand != null && ownerBand is DockableBand)
            {
                DockAreaTypes areaType = ((DockableBand)ownerBand).DockingArea;
                if (areaType == DockAreaTypes.Left || areaType == DockAreaTypes.Right)
                {
                    if (VerticalDisplayMode != VerticalDisplayTypes.Hide)
                    {
                        base.Draw(theGraphics, point);
                        return;
                    }
                }
            }

			// Inside a floating window the band sits at an offset under the caption, so the child
			// textbox's bounds are shifted by the same amount.
			Rectangle rcPreferredSize = ControlBounds;
			// In a floating window the band sits at its offset, under the caption.
			if (m_textboxControl.Parent is FloatingWindow)
				rcPreferredSize.Offset(((FloatingWindow)m_textboxControl.Parent).BandOffset);
			// Calls SetBounds only when the bounds differ. A size change raises Resize, which runs
			// TextboxControl_OnResize.
			if (!m_textboxControl.Bounds.Equals(rcPreferredSize))
			{
				m_textboxControl.SetBounds(rcPreferredSize.X, rcPreferredSize.Y, rcPreferredSize.Width, rcPreferredSize.Height);
				m_textboxControl.Refresh();
			}
			// Without a command, the textbox keeps whatever Enabled state it already has.
			if (this.Command != null)
			{
				m_textboxControl.Enabled = this.Command.Enabled;
			}

			ToolbarStyles style = ParentBand.UiToolbarManager.ToolbarStyle;
			if (ParentBand is PopupMenu)
			{
                m_textboxControl.BringToFront();

				rcTextbox = Rectangle.Empty;
				rcTextbox.Location = m_textboxControl.Location;
				rcTextbox.Size = m_textboxControl.Size;
				// The frame is drawn 2 pixels outside the textbox, or 1 in customize mode: a
				// 100x18 textbox gets a 104x22 frame.
				if (State == ToolState.Customize)
				{
					rcTextbox.Inflate(1, 1);
				}
				else
				{
					rcTextbox.Inflate(2, 2);
				}
				DrawSeparator(theGraphics, this.extraArea, style);
				DrawHighlight(theGraphics, this.borderAreaRect, style);
				DrawBackground(theGraphics, this.textAreaRect, style, true);
				DrawFrame(theGraphics, rcTextbox, style);
				return;
			}
			// Only a tool whose caption style is not Default gets a grip drawn in its text area.
			if (captionStyleValue != ToolCaptionStyles.Default)
			{
				DrawGrip(theGraphics, this.textAreaRect, style, true);
			}

            m_textboxControl.BringToFront();

            rcTextbox = Rectangle.Empty;
			rcTextbox.Location = ControlBounds.Location;
			rcTextbox.Size = m_textboxControl.Size;
			if (State == ToolState.Customize)
			{
				rcTextbox.Inflate(1, 1);
			}
			else
			{
				rcTextbox.Inflate(2, 2);
			}
			DrawFrame(theGraphics, rcTextbox, style);
		}

		/// <summary>
		/// Paints the background and text for read-only display with the painter for the style. Any
		/// style not listed paints nothing.
		/// </summary>
		protected void DrawTextBoxFrame(Graphics theGraphics, Rectangle rcTextbox, UiToolbarManager manager)
		{
			switch(manager.ToolbarStyle)
			{
				case ToolbarStyles.Office2003:
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.FillToolBackground(theGraphics, rcTextbox, this, manager);
					ToolbarPainting.BandPainter.DrawEditToolText(theGraphics, rcTextbox, this, manager);
					break;
				case ToolbarStyles.Office2000:
                case ToolbarStyles.IE:
                    ToolbarPainting.Office2000Painter.FillToolBackground(theGraphics, rcTextbox, this, manager);
                    ToolbarPainting.Office2000Painter.DrawEditToolText(theGraphics, rcTextbox, this, manager);
                    break;
			}						
		}

		/// <summary>
		/// Fills, borders and draws the arrow glyph with the painter for the style. Any style not
		/// listed draws no arrow.
		/// </summary>
		private void DrawDropdownArrow(Graphics theGraphics, Rectangle rcArrow, UiToolbarManager manager)
		{
			switch(manager.ToolbarStyle)
			{
				case ToolbarStyles.OfficeXP:
					ToolbarPainting.BandPainter.FillComboBackground(theGraphics, rcArrow, this, manager);
					ToolbarPainting.BandPainter.DrawToolBorder(theGraphics, rcArrow, this, manager);
					ToolbarPainting.BandPainter.DrawComboArrow(theGraphics, rcArrow, this, manager);
					break;
				case ToolbarStyles.Office2003:
					ToolbarPainting.Office2003Painter.FillComboBackground(theGraphics, rcArrow, this, manager);
					ToolbarPainting.Office2003Painter.DrawComboBorder(theGraphics, rcArrow, this, manager);
					ToolbarPainting.Office2003Painter.DrawComboArrow(theGraphics, rcArrow, this, manager);
					break;
				case ToolbarStyles.Office2000:
                case ToolbarStyles.IE:
					ToolbarPainting.Office2000Painter.FillComboBackground(theGraphics, rcArrow, this, manager);
					ToolbarPainting.Office2000Painter.DrawToolBorder(theGraphics, rcArrow, this, manager);
					ToolbarPainting.Office2000Painter.DrawDropDownArrow( theGraphics, rcArrow, this, manager);
					break;
			}
		}

		/// <summary>
		/// Extra horizontal gap between the textbox and a right-side arrow, taken from the painter
		/// for the style. An unknown style gives 0.
		/// </summary>
		internal int GetArrowOffset(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.EditArrowOffset;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.IconMargin;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.FocusWidth;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.EditArrowOffset;
				default:
					return 0;
			}
		}

		/// <summary>
		/// Arrow width for each style. An unknown style gives 0, so the layout methods take nothing
		/// away from the textbox.
		/// </summary>
		internal int GetArrowWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.EditArrowWidth;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ArrowWidth;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.ChevronAreaWidth;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.BandOffset;
				default:
					return 0;
			}
		}

		/// <summary>
		/// Height added to the textbox height to get the arrow height.
		/// </summary>
		internal int GetArrowHeightPadding(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.EditArrowHeightPadding;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ArrowInset;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.IconOffsetX;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.EditArrowHeightPadding;
				default:
					return 0;
			}
		}

		/// <summary>
		/// Added to the arrow's top, which starts 2 pixels above the textbox.
		/// </summary>
		internal int GetArrowTopOffset(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.EditArrowTopOffset;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ArrowSpacing;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.ZeroOffset;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.EditArrowTopOffset;
				default:
					return 0;
			}
		}



		protected override void SetInputFocus()
		{
			PrepareClick();
		}

		/// <summary>
		/// A read-only tool never takes focus, so keyboard navigation passes over it.
		/// </summary>
		protected override bool CanFocus
		{
			get
			{
				return !m_bReadOnly && HostedControl != null && HostedControl.CanFocus;
			}
		}

		/// <summary>
		/// Called by the Return key so keyboard activation goes through the same cancelable path as
		/// a click.
		/// </summary>
		protected void TriggerClick()
		{
			GenerateClick();
		}

		protected void CancelEdit()
		{
		}

		protected void PrepareClick()
		{

		}


		protected void ReleaseDockCapture()
		{
            ParentBand.UiToolbarManager.BandDockManager.SetCapture(false);
		}

		/// <summary>
		/// Hides and disposes the textbox only once, skipping it when disposal is already under
		/// way. Setting it to null is what the null checks in SelectedIndex and DrawTextBox rely
		/// on.
		/// </summary>
		protected override void CleanUp()
		{
			base.CleanUp();
			if (m_textboxControl != null)
			{
				if (!m_textboxControl.IsDisposed && !m_textboxControl.Disposing)
				{
					m_textboxControl.Visible = false;
					m_textboxControl.Dispose();
					m_textboxControl = null;
				}
			}
		}

		/// <summary>
		/// Overridden. Release all our resources.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			// Managed cleanup runs only from an explicit Dispose, not from finalization.
			if (disposing)
			{
				CleanUp();
			}
			base.Dispose(disposing);
		}

		#endregion Methods

		#region Messages
		/// <summary>
		/// Modal loop that keeps the list open: it waits for messages, inspects each one before
		/// removing it, and ends when the list hides or a message signals that it should close. It
		/// always disposes the list and resets the state on exit.
		/// </summary>
		private void FilterWindowMessage()
		{
			UiToolbarManager manager = ParentBand.UiToolbarManager;
			// Guards against re-entry; a nested call returns without touching the list.
			if (m_bIsSubbandDisplayed)
				return;
			m_bIsSubbandDisplayed = true;
			// Set so the release of the click that opened the list is not treated as an outside
			// click.
			m_bIgnoreSelectedIndexChanged = true;
			while (m_bIsSubbandDisplayed && m_ComboDropDown.Visible)
			{
				if (m_bIsSubbandDisplayed && m_ComboDropDown.Visible && User32.WaitMessage())
				{
					User32.NativeMessage msg = new User32.NativeMessage();
					// Each message is inspected while still queued. Unless a case says otherwise,
					// GetMessage below removes it and dispatches it as usual.
					while (m_bIsSubbandDisplayed && (m_ComboDropDown.Visible && User32.PeekMessage(ref msg, 0, 0, 0, 0)))
					{
						switch (msg.MessageId)
						{
							case WM_CANCELMODE:
							case WM_NCACTIVATE:
							case WM_NCLBUTTONDOWN:
							case WM_NCRBUTTONDOWN:
								// Activation changes, cancel mode or a non-client click close and
								// dispose the list at once and end the loop.
								m_bIsSubbandDisplayed = false;
								if (m_ComboDropDown != null)
								{
									m_ComboDropDown.Close();
									m_ComboDropDown.Dispose();
									m_ComboDropDown = null;
								}
								if (State == ToolState.SubBandDisplayed)
								{
									State = ToolState.Normal;
								}
								break;
							case WM_KEYDOWN:
							case WM_SYSKEYDOWN:
								// A key message is removed here so that the general dispatch below
								// does not handle it a second time.
								User32.GetMessage(ref msg, 0, 0, 0); // removes the key message from the queue
								// The list gets the key first, for navigation or selection. Only a
								// key it does not handle reaches the focused window.
								if (!m_ComboDropDown.HandleKeyCode(msg.WParam.ToInt32()))
								{
									User32.TranslateMessage(ref msg);
									User32.DispatchMessage(ref msg);
								}
								// Skips the dispatch at the bottom, since the key has already been
								// removed.
								continue;
							case WM_LBUTTONDOWN:
							case WM_LBUTTONUP:
							case WM_RBUTTONDOWN:
							case WM_RBUTTONUP:
							{
								// Clicks on the list itself, by target window or by cursor
								// position, are dispatched without closing it.
								Point ptEditMouse = Control.MousePosition;
								if (m_ComboDropDown.Handle == msg.Hwnd || m_ComboDropDown.Bounds.Contains(ptEditMouse))
								{
									break;
								}
								// Finds the band under the cursor and converts the point into that
								// band's coordinates: popup form, floating form, or dock panel
								// offset.
								Point pt = manager.Parent.PointToClient(ptEditMouse);
								Band band = manager.BandDockManager.FindBandAt(pt);
								if (band != null)
								{
									if (band is PopupBand)
									{
										ContainerControl cc = manager.BandDockManager.FindPopupForm(band);
										if (cc != null)
										{
											pt = cc.PointToClient(ptEditMouse);
										}
									}
									else if (((DockableBand)band).DockingArea == DockAreaTypes.Floating)
									{
										if (manager.BandDockManager.FindFloatingForm(band) != null)
										{
											pt = manager.BandDockManager.FindFloatingForm(band).PointToClient(ptEditMouse);
										}
									}
									else
									{
										Dock dp = manager.BandDockManager.GetDock(((DockableBand)band).DockingArea);
										if (dp != null)
										{
											pt.X -= dp.Location.X;
											pt.Y -= dp.Location.Y;
										}
									}

									Tool localTool = null; 
									band.HitTestInternal(pt, ref localTool);
									// While the opening flag is set, clicks on this tool keep the
									// list open, and the first left-button-up clears the flag.
									// After that, a further click on the tool drops through and
									// closes the list.
									if ((localTool != null) && (localTool == this) && m_bIgnoreSelectedIndexChanged)
									{
										if (msg.MessageId == WM_LBUTTONUP)
										{
											m_bIgnoreSelectedIndexChanged = false;
										}
										break;
									}
								}
								// Only a left-button-down closes the list here. Other outside
								// clicks just end the loop, and the cleanup after the loop closes
								// the list. The click is still dispatched below, so it reaches the
								// window under it.
								if (msg.MessageId == WM_LBUTTONDOWN)
								{
									m_ComboDropDown.Close();
								}
								m_bIsSubbandDisplayed = false;
								break;
							}
						}

						if (User32.GetMessage(ref msg, 0, 0, 0))
						{
							User32.TranslateMessage(ref msg);
							User32.DispatchMessage(ref msg);
						}
					}
				}
			}
			// Cleanup that runs however the loop ended. The next ShowDropdownInternal creates a
			// new list.
			if (m_ComboDropDown != null)
			{
				m_ComboDropDown.Close();
				m_ComboDropDown.Dispose();
				m_ComboDropDown = null;
			}
			if (State == ToolState.SubBandDisplayed)
			{
				State = ToolState.Normal;
			}
			m_bIsSubbandDisplayed =false;
		}

		/// <summary>
		/// True when the tool should react to user input. In design mode it selects this tool in
		/// the designer and returns false, and in customize mode it switches to the Customize state
		/// and returns false.
		/// </summary>
		internal bool IsInteractive()
		{
			if (ownerBand != null && ownerBand.UiToolbarManager != null)
			{
				// While the band's layout is suppressed, the tool counts as interactive without
				// checking the modes below.
				if (ownerBand.suppressLayout)
					return true;
				if (ownerBand.UiToolbarManager.Parent != null && ownerBand.UiToolbarManager.Parent.Site != null 
					&& ownerBand.UiToolbarManager.Parent.Site.DesignMode)
				{
					ownerBand.UiToolbarManager.SelectDesignComponent(this);
					return false;
				}
				else if (ownerBand.UiToolbarManager.CurrentMode == CurrentModeTypes.Customize)
				{
					State = ToolState.Customize;
					return false;
				}
			}
			return true;
		}
		#endregion Messages

		#region ISharpUISerializable members
		/// <summary>
		/// A missing attribute falls back to a fixed default; a missing Sorted gives true. Fields
		/// are assigned directly, so the side effects of the property setters (Refresh,
		/// HideControl, Items.Sorted) do not run.
		/// </summary>
		protected override void LoadXml(XmlElement elm)
		{
			base.LoadXml (elm);
			if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm,"Sorted",ref m_bSorted))
				m_bSorted = true;
			if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm,"ShowDropdownArrow",ref m_bShowDropdownArrow))
				m_bShowDropdownArrow = true;
			if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm,"ReadOnly",ref m_bReadOnly))
				m_bReadOnly = false;
			if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm,"SelectedIndex",ref m_iSelectedIndex))
				m_iSelectedIndex = -1;
			if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm,"MaxItems",ref m_iMaxItems))
				m_iMaxItems = 10;
			if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm,"ListWidth",ref m_iDropDownWidth))
				m_iDropDownWidth = -1;

			// Only ComboItems child elements are read. Each element child of one adds its
			// ComboText attribute to the tool's own list, and a child without that attribute is
			// skipped.
			this.m_ComboItems.Clear();
			int iCount = elm.ChildNodes.Count;
			for (int i = 0; i < iCount; i++)
			{
				XmlNode itemNode = elm.ChildNodes[i];
				if (itemNode.NodeType == XmlNodeType.Element)
				{
					if (((XmlElement)itemNode).Name == "ComboItems")
					{
						int iSubCount = itemNode.ChildNodes.Count;
						for (int j = 0; j < iSubCount; j++)
						{
							XmlNode node = itemNode.ChildNodes[j];
							if (node != null && node.NodeType == XmlNodeType.Element)
							{
								string strItem = string.Empty;
								if (ImageSerializer.XmlAttributeHelper.TryGetString(node,"ComboText",ref strItem))
								{
									m_ComboItems.Add(strItem);
								}
							}
						}
					}
				}
			}

			// Registers the textbox as the hosted control again after the base load.
			HostedControl = m_textboxControl;
		}

		/// <summary>
		/// Reads tags until the end tag. A tag not listed here consumes no payload, so the next
		/// short is read as a tag.
		/// </summary>
		protected override void Load(BinaryReader brIn)
		{
			base.Load (brIn);
			this.m_ComboItems.Clear();
			int iTag = brIn.ReadInt16();
			while (iTag != Tag_EndOfSerialize)
			{
				switch(iTag) 
				{
					case TOOL_COMBOBOX_SELECTEDINDEX:		
						m_iSelectedIndex = brIn.ReadInt32();
						break;
					case TOOL_COMBOBOX_MAXITEMS:
						m_iMaxItems = brIn.ReadInt32();
						break;
					case TOOL_COMBOBOX_DROPDOWNWIDTH:
						m_iDropDownWidth = brIn.ReadInt32();
						break;
					case TOOL_COMBOBOX_SORTED:
						m_bSorted = brIn.ReadBoolean();
						break;
					case TOOL_COMBOBOX_SHOWDROPDOWNARROW:
						m_bShowDropdownArrow = brIn.ReadBoolean();
						break;
					case TOOL_COMBOBOX_READONLY:
						m_bReadOnly = brIn.ReadBoolean();
						break;
					case COMBO_ITEMS:
						// Item list layout: for each item, tags up to an end tag, where BASE_TEXT
						// carries the string; then one more end tag. COMBO_ITEMS, BASE_TEXT "A",
						// end, BASE_TEXT "B", end, end loads A and B.
						iTag = brIn.ReadInt16();
						while (iTag != Tag_EndOfSerialize)
						{
							string sItem = string.Empty;
							while (iTag != Tag_EndOfSerialize)
							{
								switch (iTag)
								{
									case BASE_TEXT:
										sItem = brIn.ReadString();
										break;
								}
								iTag = brIn.ReadInt16();
							}
							// An item record without BASE_TEXT adds an empty string.
							m_ComboItems.Add(sItem);
							iTag = brIn.ReadInt16();
						}
						break;
				}
				iTag = brIn.ReadInt16();
			}

			HostedControl = m_textboxControl;
		}

		/// <summary>
		/// Writes the same attribute names that LoadXml reads. Items come from the tool's own list,
		/// not from an EditCommand's.
		/// </summary>
		protected override void SaveXml(XmlElement elm, XmlDocument layoutDoc)
		{
			base.SaveXml (elm, layoutDoc);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm,"Sorted",m_bSorted);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm,"ShowDropdownArrow",m_bShowDropdownArrow);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm,"ReadOnly",m_bReadOnly);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm,"SelectedIndex",m_iSelectedIndex);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm,"MaxItems",m_iMaxItems);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm,"ListWidth",m_iDropDownWidth);
			// The ComboItems element is written only when there are items. LoadXml then finds none
			// and leaves the list empty.
			int iItems = m_ComboItems.Count;
			if (iItems > 0)
			{
				XmlElement comboItemsElement = layoutDoc.CreateElement("ComboItems");
				elm.AppendChild(comboItemsElement);
                for (int iCounter = 0; iCounter < iItems; iCounter++)
				{
					XmlElement itemElement = layoutDoc.CreateElement("ComboItem");
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(itemElement,"ComboText",m_ComboItems[iCounter]);
					comboItemsElement.AppendChild(itemElement);
				}
			}
		}

		/// <summary>
		/// Writes the fields in a fixed order, each preceded by its tag, so Load can read them back
		/// in any order.
		/// </summary>
		protected override void Save(BinaryWriter bwOut)
		{
			base.Save (bwOut);
			bwOut.Write((short)TOOL_COMBOBOX_SELECTEDINDEX);
			bwOut.Write(m_iSelectedIndex);
			bwOut.Write((short)TOOL_COMBOBOX_MAXITEMS);
			bwOut.Write(m_iMaxItems);
			bwOut.Write((short)TOOL_COMBOBOX_DROPDOWNWIDTH);
			bwOut.Write(m_iDropDownWidth);
			bwOut.Write((short)TOOL_COMBOBOX_SORTED);
			bwOut.Write(m_bSorted);
			bwOut.Write((short)TOOL_COMBOBOX_SHOWDROPDOWNARROW);
			bwOut.Write(m_bShowDropdownArrow);
			bwOut.Write((short)TOOL_COMBOBOX_READONLY);
			bwOut.Write(m_bReadOnly);
			// Saves the tool's own list. The list block is left out entirely when it is empty.
			int iItems = m_ComboItems.Count;
			if (iItems > 0)
			{
				bwOut.Write((short)COMBO_ITEMS);
                for (int i = 0; i < iItems; i++)
				{
					bwOut.Write((short)BASE_TEXT);
					bwOut.Write(m_ComboItems[i]);
					bwOut.Write((short)Tag_EndOfSerialize);
				}
				// Ends the item list; Load's outer items loop stops on this tag.
				bwOut.Write((short)Tag_EndOfSerialize);
			}
			// Ends this tool's record; Load's main loop stops here.
			bwOut.Write((short)Tag_EndOfSerialize);
		}
		#endregion ISharpUISerializable members
	}
	#endregion Tool Implementation
}
