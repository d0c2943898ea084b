using System;
using System.Windows.Forms;
using System.Runtime.Serialization.Formatters;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Design;
using System.ComponentModel;
using DataDynamics.SharpUI.Panels.Design;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Component Designer defined caption buttons
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(ButtonConverter))]
	public class PanelButton
	{
		/// <summary>
		/// Name of the Widget
		/// </summary>
		public string	Name
		{
			set
			{
				name = value;
			}
			get
			{
				return name;
			}
		}

		/// <summary>
		/// Font of caption
		/// </summary>
		[DefaultValue(null)]
		public Font Font
		{
			set
			{
				font = value;
				Change();
			}
			// A null font falls back to the owner panel's Font. Without an owner the getter
			// returns null.
			get
			{
				// return parent font if our font value is null
				if ((font == null) && (null != ownerPanel))
					return ownerPanel.Font;

				return font;
			}
		}

		/// <summary>
		/// Foreground color
		/// </summary>
		public Color ForeColor
		{
			set
			{
				foreColor = value;
				Change();
			}
			get
			{
				return foreColor;
			}
		}

		/// <summary>
		/// Control looks different when not enabled
		/// </summary>
		[DefaultValue(true)]
		public bool Enabled
		{
			set
			{
				enabled = value;
				Change();
			}
			get
			{
				return enabled;
			}
		}

		/// <summary>
		/// Button caption
		/// </summary>
		[Localizable(true)]
		public string Caption
		{
			set
			{
				caption = value;
				Change();
			}
			get
			{
				return caption;
			}
		}

		/// <summary>
		/// Background color
		/// </summary>
		public Color BackColor
		{
			set
			{
				backColor = value;
				Change();
			}
			get
			{
				return backColor;
			}
		}

		/// <summary>
		/// User defined data
		/// </summary>
		public object Tag
		{
			set
			{
				tag = value;
			}
			get
			{
				return tag;
			}
		}

		/// <summary>
		/// Button image
		/// </summary>
		public Image Image
		{
			set
			{
				image = value;
			}
			get
			{
				return image;
			}
		}

		/// <summary>
		/// Tooltip text
		/// </summary>
		[Localizable(true)]
		public string Tooltip
		{
			set
			{
				tooltip = value;
			}
			get
			{
				return tooltip;
			}
		}

		/// <summary>
		/// Index of this button in owner button bar
		/// </summary>
		[Browsable(false),
		 EditorBrowsable(EditorBrowsableState.Never)]
		public int Index
		{
			get
			{
				if (owner == null)
					return -1;

				// Index is one-based for callers; a button with no owner panel reports -1, and a
				// button that is not in its owner's list reports 0.
				return owner.Buttons.IndexOf(this) + 1;
			}
			set
			{
				if (owner == null)
					return;

				ButtonsCollection collection = owner.Buttons;

				// The requested position is clamped to 1..Count, then made zero-based. For
				// example, with 3 buttons, 0 becomes slot 0 and 9 becomes slot 2.
				value = Math.Min(Math.Max(value, 1), collection.Count) - 1;
				int nOldPos = collection.IndexOf(this);
				//
				if (nOldPos < 0)
					return;

				if (value != nOldPos)
				{
					// Removing the button clears its owner in OnRemoveComplete, and
					// OnInsertComplete sets it again, so the button ends up with the same owner.
					collection.Remove(this);
					collection.Insert(value, this);
				}
			}
		}

		/// <summary>
		/// Near/far alignment
		/// </summary>
		public ButtonPosition Position
		{
			set
			{
				position = value;
				Change();
			}
			get
			{
				return position; 
			}
		}

		//////////////////////////////////////////////////////
		// attributes

		string	name;		// id of button
		Font	font;		// caption font
		Color	foreColor;	// foreground color
		bool	enabled;	// enable attribute
		string	caption;	// button's caption
		Color	backColor;	// color of background
		object	tag;		// user
		Image	image;		// image button
		string	tooltip;	// tooltip
		ButtonPosition position;		// near/far alignment


		/// <summary>
		/// Constructor
		/// </summary>
		public PanelButton()
            : this(string.Empty, null, SystemColors.ControlText, true, string.Empty, SystemColors.Control, null, null, string.Empty, 0, ButtonPosition.Far)
		{
		}

		/// <summary>
		/// Hover and press state are runtime only and are not serialized. A disabled button always
		/// reports Disabled through buttonState, whatever value is stored here.
		/// </summary>
		[NonSerialized]
		internal PanelButtonState currentState = 0;

		[NonSerialized]
		private UiPanel		ownerPanel = null;		// the caption where this item is located
		/// <summary>
		/// Set outside this class. UiPanel hit-tests mouse positions against it and invalidates
		/// this area when the button's state changes.
		/// </summary>
		[NonSerialized]
		internal Rectangle		hitBounds = Rectangle.Empty;		// rect of the widget (disp. coords)

		public PanelButton(string name,
		Font font, Color foreColor, bool enabled,
		string caption, Color backColor, object tag,
		Image image, string tooltip, int index,
			ButtonPosition position)
		{
			// set
			this.name = name;
			this.font = font;
			this.foreColor = foreColor;
			this.enabled = enabled;
			this.caption = caption;
			this.backColor = backColor;
			this.tag = tag;
			this.image = image;
			this.tooltip = tooltip;
			this.position = position;
		}

		// panel where we're displayed
		internal UiPanel owner
		{
			get{return ownerPanel;}
			set{ownerPanel = value;}
		}

		// get the button state
		internal PanelButtonState buttonState
		{
			get
			{
				// if not enabled, then cant be 'hover/pressed'
				if (!Enabled)
					return PanelButtonState.Disabled;
				//
				return currentState;
			}
			set
			{
				currentState = value;
			}
		}

		/// <summary>
		/// Appearance setters repaint the whole owner panel. Name, Tag, Image and Tooltip do not
		/// call this, so changing them does not repaint.
		/// </summary>
		private void Change()
		{
			if (ownerPanel != null)
				ownerPanel.Invalidate();
		}
	}
}
