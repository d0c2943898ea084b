// Stand-in for the UI control library the Indexer names under Crownwood.DotNetMagic: the title bar
// its dialogs carry. A small working control: it shows its Text on its BackColor and, while
// ShowClose is set, a close button whose click raises CloseClick.
namespace Crownwood.DotNetMagic.Controls
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	using Crownwood.DotNetMagic.Common;
	using Crownwood.DotNetMagic.Enums;

	public class TitleBar : Control
	{
		private const int ButtonMargin = 4;

		private bool m_showClose = true;

		public event EventHandler CloseClick;

		public TitleBar()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer |
				ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
			AllowClose = true;
			AllowContextClose = true;
			AllowContextMenu = true;
			AllowFloating = true;
			AllowPin = true;
			ShowIcon = true;
			ShowMaximize = true;
			ShowMinimize = true;
			ShowPin = true;
			DoubleClickAction = DoubleClickAction.None;
		}

		/// <summary>
		/// The text shown, the same as Text.
		/// </summary>
		public string Caption
		{
			get { return Text; }
			set { Text = value; }
		}

		/// <summary>
		/// False leaves the close button shown but without effect.
		/// </summary>
		[DefaultValue(true)]
		public bool AllowClose { get; set; }

		[DefaultValue(true)]
		public bool ShowClose
		{
			get { return m_showClose; }
			set
			{
				m_showClose = value;
				Invalidate();
			}
		}

		// The title bar has no context menu, pin, floating, icon, minimize or maximize: these are kept
		// as set.
		[DefaultValue(true)]
		public bool AllowContextClose { get; set; }

		[DefaultValue(true)]
		public bool AllowContextMenu { get; set; }

		[DefaultValue(true)]
		public bool AllowFloating { get; set; }

		[DefaultValue(true)]
		public bool AllowPin { get; set; }

		[DefaultValue(true)]
		public bool ShowIcon { get; set; }

		[DefaultValue(true)]
		public bool ShowMaximize { get; set; }

		[DefaultValue(true)]
		public bool ShowMinimize { get; set; }

		[DefaultValue(true)]
		public bool ShowPin { get; set; }

		public DoubleClickAction DoubleClickAction { get; set; }

		/// <summary>
		/// Given each message before the control handles it; True from it takes the message.
		/// </summary>
		public PreProcessMessageHandler PreProcessMessageDelegate { get; set; }

		public override bool PreProcessMessage(ref Message msg)
		{
			if (PreProcessMessageDelegate != null && PreProcessMessageDelegate(ref msg))
			{
				return true;
			}
			return base.PreProcessMessage(ref msg);
		}

		private Rectangle CloseButtonBounds
		{
			get
			{
				int size = Math.Max(0, Math.Min(ClientSize.Height - 2 * ButtonMargin, 16));
				return new Rectangle(ClientSize.Width - ButtonMargin - size, (ClientSize.Height - size) / 2, size, size);
			}
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			e.Graphics.Clear(BackColor);
			Rectangle textBounds = new Rectangle(ButtonMargin, 0, ClientSize.Width - 2 * ButtonMargin, ClientSize.Height);
			if (m_showClose)
			{
				Rectangle button = CloseButtonBounds;
				textBounds.Width = button.Left - 2 * ButtonMargin;
				using (Pen pen = new Pen(ForeColor, 2f))
				{
					e.Graphics.DrawLine(pen, button.Left + 3, button.Top + 3, button.Right - 3, button.Bottom - 3);
					e.Graphics.DrawLine(pen, button.Left + 3, button.Bottom - 3, button.Right - 3, button.Top + 3);
				}
			}
			TextRenderer.DrawText(e.Graphics, Text, Font, textBounds, ForeColor,
				TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
		}

		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			if (e.Button == MouseButtons.Left && m_showClose && AllowClose && CloseButtonBounds.Contains(e.Location))
			{
				OnCloseClick(EventArgs.Empty);
			}
		}

		protected virtual void OnCloseClick(EventArgs e)
		{
			if (CloseClick != null)
			{
				CloseClick(this, e);
			}
		}
	}
}

namespace Crownwood.DotNetMagic.Enums
{
	/// <summary>
	/// What double-clicking the title bar does.
	/// </summary>
	public enum DoubleClickAction
	{
		None
	}
}

namespace Crownwood.DotNetMagic.Common
{
	using System.Windows.Forms;

	public delegate bool PreProcessMessageHandler(ref Message msg);
}
