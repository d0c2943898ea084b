/*
 * Shows a borderless popup list of an EditTool's items, painting the rows itself and scrolling by
 * a first-visible index. Tool must be set before the form is shown, because painting, the mouse
 * handlers and the key handlers all use it without a null check. The scroll bar, the mouse wheel,
 * the mouse and the keys each change firstItemIndex or the tool's selection. They then go through
 * RefreshList or UpdateLayout, which clamp or follow that index, resize the form and sync the
 * scroll bar before repainting.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace DataDynamics.SharpUI.Toolbars
{
	#region ComboDropList
	internal class ComboDropList : NoFocusForm
	{
		#region Private Members
		private VScrollBar verticalScroll;
		/// <summary>
		/// Number of rows shown at once: the item count, capped at the tool's MaxDropDownItems.
		/// </summary>
		private int itemCount	= 0;
		/// <summary>
		/// Index of the item drawn in the top row; UpdateLayout keeps it within range.
		/// </summary>
		private int firstItemIndex = 0;
		/// <summary>
		/// Row height in pixels: the font height rounded, plus one pixel of spacing.
		/// </summary>
		private int itemHeight = 0;
		private EditTool interactToolSource = null;
		private Font font;
		#endregion //Private Members
		
		#region Constructor
		internal ComboDropList(Font font)
		{
			this.font = font;

			// The 2-pixel padding matches the +4 in UpdateLayout's height and the 2-pixel offsets
			// in ItemIndexAt and OnPaint.
			this.DockPadding.All = 2;
      
			this.verticalScroll = new VScrollBar();
			this.verticalScroll.Parent			= this;
			this.verticalScroll.Visible			= false;
			this.verticalScroll.Dock			= DockStyle.Right;
			this.verticalScroll.Scroll			+= new ScrollEventHandler(OnScrollBarScroll);
			this.verticalScroll.LargeChange		= 10;
            this.itemHeight = Convert.ToInt32 (this.font.GetHeight()) + 1;

			this.SetStyle(ControlStyles.UserMouse, true);
			this.SetStyle(ControlStyles.UserPaint, true);
		}
		#endregion //Constructor

		#region Tool
		internal EditTool Tool
		{
			get{ return this.interactToolSource; } 
			set
			{
				this.interactToolSource = value;
				// Opening the list scrolls so the currently selected item is the top row;
				// RefreshList then clamps that index into range.
				this.firstItemIndex = this.interactToolSource.SelectedIndex;

				if (this.interactToolSource != null && 
					this.interactToolSource.ParentBand != null &&
					this.interactToolSource.ParentBand.UiToolbarManager != null && 
					this.interactToolSource.ParentBand.UiToolbarManager.RightToLeftInternal)
				{
					// In right-to-left layouts the scroll bar moves to the left edge; ItemIndexAt
					// and OnPaint check the same flag to match.
					this.verticalScroll.Dock = DockStyle.Left;
				}

				this.RefreshList();
			}
		}
		#endregion //Tool

		#region RefreshList
		internal void RefreshList()
		{
			this.UpdateLayout(false);
			this.Invalidate();
		}
		#endregion //RefreshList
	
		#region Create Params
		protected override CreateParams CreateParams
		{
			// Overridden to make the list a topmost popup tool window
			//
			get
			{
				CreateParams cn = base.CreateParams;
				cn.ClassStyle = 0x080B;
				cn.Style = unchecked((int)0x82000000);
				cn.ExStyle = 0x88;
				return cn;
			}
		}
		#endregion //Create Params

		#region UpdateLayout
		internal void UpdateLayout(bool isKeyPress)
		{
			if (this.interactToolSource == null)
				return;

			if (this.interactToolSource.Items.Count > this.interactToolSource.MaxDropDownItems)
				this.itemCount = this.interactToolSource.MaxDropDownItems;
			else
				this.itemCount = this.interactToolSource.Items.Count;
			
			// For mouse and scroll changes, the index is clamped so a full page of items stays
			// visible, e.g. 25 items, 10 rows, index 20 becomes 15.
			if (!isKeyPress)
			{
				if (this.firstItemIndex < 0)
					this.firstItemIndex = 0;
				else if (this.firstItemIndex + this.itemCount > this.interactToolSource.Items.Count)
					this.firstItemIndex = this.interactToolSource.Items.Count - this.itemCount;
			}
			else
			{
				// For arrow keys, the view scrolls just enough to keep the selection visible, e.g.
				// top row 0 with 8 rows and the selection moving to 8 gives top row 1.
				if (this.interactToolSource.SelectedIndex < this.firstItemIndex)
					this.firstItemIndex = this.interactToolSource.SelectedIndex;
				else if (this.interactToolSource.SelectedIndex > this.firstItemIndex + this.itemCount - 1)
					this.firstItemIndex = this.interactToolSource.SelectedIndex - (this.itemCount - 1);
			}

			// size the list
			//
			int iHeight = itemHeight * this.itemCount + 4;

			if (this.Height != iHeight)
				this.Height = iHeight;
			
			// set scroll stuff
			int itemCount = interactToolSource.Items.Count;

			// A DropDownWidth of -1 means the list matches the width of the tool's text box.
			if (this.interactToolSource.DropDownWidth == -1)
				this.Width = this.interactToolSource.TextBoxControl.Size.Width;
			else
				if (this.interactToolSource.DropDownWidth != this.Width)
					this.Width = this.interactToolSource.DropDownWidth;
			
			if (itemCount > this.itemCount)
			{
				if (!this.verticalScroll.Visible)
					this.verticalScroll.Visible = true;

				this.verticalScroll.Minimum = 0;
				// A WinForms scroll bar only reaches Maximum - LargeChange + 1, so LargeChange is
				// added back. With 25 items and 10 rows, Maximum is 24 and the highest value is
				// 15, matching the highest top index.
				this.verticalScroll.Maximum = (itemCount + this.verticalScroll.LargeChange - 1) - this.itemCount;
				this.verticalScroll.Value = this.firstItemIndex; 
			}
			else
			{
				if (this.verticalScroll.Visible)
					this.verticalScroll.Visible = false;
			}
		}
		#endregion UpdateLayout

        #region ItemIndexAt 
		internal int ItemIndexAt(Point pt)
		{
			// Points over the visible scroll bar map to -1, so they never pick an item.
			if (this.verticalScroll.Visible)
			{
				if (this.interactToolSource.ParentBand.UiToolbarManager.RightToLeftInternal)
				{
					if (pt.X < this.verticalScroll.Right)
						return -1;
				}
				else
				{
					if (pt.X >= this.verticalScroll.Left)
						return -1;
				}
			}
			
			// The 2-pixel padding is removed before dividing, e.g. row height 14 and Y 30 give
			// (30-2)/14 = row 2, plus the top index. The result is not range-checked.
			pt.Y -= 2;
			int iIndex = pt.Y / this.itemHeight;

			return iIndex + this.firstItemIndex;
		}
		#endregion ItemIndexAt
	
		#region Mouse Handling
		#region OnMouseDown
		/// <summary>
		/// Left empty so a mouse press does not select; selection happens on release.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
		}
		#endregion OnMouseDown

		#region OnMouseUp
		protected override void OnMouseUp(MouseEventArgs e)
		{
			Point pt = Point.Empty;
			pt.X = e.X;
			pt.Y = e.Y;

			// Releases of the right button are ignored, and so are releases on the scroll bar. Any
			// other release hides the list and then commits the item under the pointer.
			if (e.Button != System.Windows.Forms.MouseButtons.Right)
			{
				if ( !(this.verticalScroll.Visible && this.verticalScroll.Bounds.Contains(pt)))
				{
					this.Visible = false;
					this.interactToolSource.SelectedIndex = this.ItemIndexAt (pt);
				}
			}
		}
		#endregion OnMouseUp

		#region OnMouseMove
		protected override void OnMouseMove(MouseEventArgs e)
		{
			Point pt = Point.Empty;
			pt.X = e.X;
			pt.Y = e.Y;
			
			int iIndex = this.ItemIndexAt (pt);

			if (iIndex != this.interactToolSource.SelectedIndex)
			{
				// Hovering moves the highlight through SelectedIndexInternal, while a release in
				// OnMouseUp sets the public SelectedIndex.
				this.interactToolSource.SelectedIndexInternal = iIndex;

				this.RefreshList();
			}
		}
		#endregion OnMouseMove

		#region OnMouseWheel
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel (e);
			
			// One wheel notch (a Delta of 120) moves the view by one item, and scrolling down
			// gives a negative Delta, which raises the index. RefreshList clamps the result.
			this.firstItemIndex -= e.Delta / SystemInformation.MouseWheelScrollDelta;
			this.RefreshList();
		}  
		#endregion OnMouseWheel        
		#endregion Mouse Handling

		#region HandleKeyCode
		/// <summary>
		/// Returns true when the key belongs to the list. Up and Down move the selection one step
		/// without wrapping, and Alt with either arrow closes the list. Enter, Escape and F4 close
		/// it too.
		/// </summary>
		internal bool HandleKeyCode(int iKeyCode)
		{
			if (iKeyCode == (int)Keys.Down)
			{
				if ((Control.ModifierKeys & Keys.Alt) != 0)
				{
					this.Visible = false;
				}
				else
				{
					if (this.interactToolSource.SelectedIndex < this.interactToolSource.Items.Count - 1)
					{
						this.interactToolSource.SelectedIndex++;
						
						this.UpdateLayout(true);
						this.Invalidate();
					}
				}

				return true;
			}
			else if (iKeyCode == (int)Keys.Up)
			{
				if ((Control.ModifierKeys & Keys.Alt) != 0)
				{
					this.Visible = false;
				}
				else
				{
					if (this.interactToolSource.SelectedIndex > 0)
					{
						this.interactToolSource.SelectedIndex--;

						this.UpdateLayout(true);
						this.Invalidate();
					}
				}
				
				return true;
			}
			else if (iKeyCode == (int)Keys.Enter)
			{
				this.Visible = false;
				
				return true;
			}
			else if (iKeyCode == (int)Keys.Escape)
			{
				this.Visible = false;

				return true;
			}
			else if (iKeyCode == (int)Keys.F4)
			{
				this.Visible = false;
				
				return true;
			}
			
			return false;
		}
        #endregion //HandleKeyCode
	
		#region OnKeyDown
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// Keys the list handles are marked Handled before the base handler runs.
			e.Handled = this.HandleKeyCode((int)e.KeyCode);
			base.OnKeyDown(e);
		}
		#endregion OnKeyDown

		#region OnScrollBarScroll
		/// <summary>
		/// Each scroll event only adjusts firstItemIndex. Clamping an overshoot, such as a
		/// LargeIncrement past the end, is left to UpdateLayout inside RefreshList.
		/// </summary>
		internal void OnScrollBarScroll(object sender, ScrollEventArgs e)
		{
			switch (e.Type)
			{
				case ScrollEventType.First:
					
					this.firstItemIndex = 0;
					break;
				case ScrollEventType.Last:

					this.firstItemIndex = this.interactToolSource.Items.Count - this.itemCount;
					break;
				case ScrollEventType.SmallDecrement:

					this.firstItemIndex -= this.verticalScroll.SmallChange;
					break;
				case ScrollEventType.SmallIncrement:

					this.firstItemIndex += this.verticalScroll.SmallChange;
					break;
				case ScrollEventType.LargeDecrement:

					this.firstItemIndex -= this.verticalScroll.LargeChange;
					break;
				case ScrollEventType.LargeIncrement:

					this.firstItemIndex += this.verticalScroll.LargeChange;
					break;
				case ScrollEventType.ThumbPosition:
				case ScrollEventType.ThumbTrack:
					
					this.firstItemIndex = e.NewValue;
					break;
			}

			this.RefreshList();
		}
		#endregion //OnScrollBarScroll
		
		#region OnLayout
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout (e);
			this.UpdateLayout(false);
		}
		#endregion //OnLayout

		#region OnPaint
		protected override void OnPaint(PaintEventArgs e)
		{
			e.Graphics.FillRectangle(SystemBrushes.Window, this.ClientRectangle);
			
			bool isRightToLeft = this.interactToolSource.ParentBand.UiToolbarManager.RightToLeftInternal;

			Rectangle r = this.ClientRectangle;
			r.X += 2;
			r.Y += 2;
			// Each row is inset by the 2-pixel padding on every side.
			r.Width = this.Width - 4;
			
			if (this.verticalScroll.Visible)
			{
				// With the scroll bar showing, each row is narrowed by half the bar's width, and
				// in right-to-left mode it is shifted right by the same amount.
				r.Width -= this.verticalScroll.Width / 2;

				if (isRightToLeft)
					r.X += this.verticalScroll.Width / 2;
			}
			
			r.Height = this.itemHeight;

			// draw items
			for (int i = this.firstItemIndex; i < this.firstItemIndex + this.itemCount; i++)
			{
				// Only the visible rows, from firstItemIndex through firstItemIndex + itemCount -
				// 1, are drawn.
				string s = this.interactToolSource.Items[i].ToString();

				if (isRightToLeft)
					s = Pane.ReverseText(s, this.font, r.Width, e.Graphics);

				Brush b = null;

				if (i == this.interactToolSource.SelectedIndex)
				{
					e.Graphics.FillRectangle(SystemBrushes.Highlight, r);

					b = SystemBrushes.HighlightText;
				}
				else
					b = SystemBrushes.ControlText;

				StringFormat sf = new StringFormat();

				if (isRightToLeft)
					sf.Alignment = StringAlignment.Far; 
						 
				e.Graphics.DrawString(s, this.font, b, r, sf);
				
				r.Y += this.itemHeight;
			}

			// draw border
			e.Graphics.DrawRectangle(SystemPens.GrayText, 
				ClientRectangle.X, 
				ClientRectangle.Y, 
				ClientRectangle.Width - 1, 
				ClientRectangle.Height - 1);
		}
		#endregion // OnPaint

		#region AccessibilityObject
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new ComboDropListAccessibleObject(this);
		}
		#endregion //AccessibilityObject
	}
	#endregion //ComboDropList

	#region ComboDropListAccessibleObject

	internal class ComboDropListAccessibleObject : Control.ControlAccessibleObject
	{
		public ComboDropListAccessibleObject(Control control) : base (control)
		{
		}

		public override AccessibleRole Role
		{
			get{ return AccessibleRole.List;}
		}

		public override AccessibleStates State
		{
			get
			{
				// Adds the Invisible flag to whatever state the base control reports.
				return base.State | AccessibleStates.Invisible;
			}
		}

		public override string Value
		{
			get
			{
				EditTool comboEditor = ((ComboDropList)this.Owner).Tool;

				// Reads the selected item directly, and reports no value while nothing is selected.
				if (comboEditor.SelectedIndex < 0)
					return null;
				return comboEditor.Items[comboEditor.SelectedIndex].ToString();
			}
		}
	}
	#endregion //ComboDropListAccessibleObject
}
