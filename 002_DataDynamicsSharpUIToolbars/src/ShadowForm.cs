using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The edge a shadow strip's gradient runs from: FFromLeft for the strip at a popup's right
	/// edge, FFromTop for the strip under it.
	/// </summary>
	internal enum ToolbarOrientation
	{
		FFromLeft,
		FFromTop
	}

	/// <summary>
	/// A 4-pixel strip, shown without taking focus, that draws the drop shadow at the right or
	/// bottom edge of a popup. The manager keeps one of each and the popups place them.
	/// </summary>
	internal class ShadowForm : NoFocusForm
	{
		internal ToolbarOrientation sfType = ToolbarOrientation.FFromTop;

		internal ShadowForm()
		{
			this.BackColor = Color.DarkGray;
			this.Size = new Size(4, 4);
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
		}

		/// <summary>
		/// Shows the strip without activating it, or hides it.
		/// </summary>
		internal bool IsVisible
		{
			get { return Visible; }
			set
			{
				if (value != base.Visible)
				{
					Visible = value;
				}
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle area = ClientRectangle;
			if (area.Width <= 0 || area.Height <= 0)
			{
				return;
			}
			LinearGradientMode mode = sfType == ToolbarOrientation.FFromLeft ? LinearGradientMode.Horizontal : LinearGradientMode.Vertical;
			using (LinearGradientBrush brush = new LinearGradientBrush(area, Color.DarkGray, Color.LightGray, mode))
			{
				e.Graphics.FillRectangle(brush, area);
			}
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}
	}
}
