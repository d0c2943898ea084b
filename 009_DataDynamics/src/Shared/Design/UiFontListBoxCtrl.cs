/*
 * Owner-drawn list of installed font family names, each row showing an "Ab" sample in that font
 * followed by the name in the list's own font. Clicking a row or pressing Enter stores the chosen
 * family and calls NotifyStyleChanged, which, when a style is being edited, raises
 * StylePropertyChanged and closes a hosting drop-down. The FontFamily setter only moves the
 * selection and reports nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	public class UiFontListBoxCtrl : UiListBoxCtrl
	{
		public UiFontListBoxCtrl()
		{
			DrawMode = DrawMode.OwnerDrawFixed;
			ItemHeightChanged();
			// The list is filled once here, so fonts installed later do not appear in an existing
			// list.
			FillListBox();	
		}

		public string FontFamily
		{
			get
			{
				return m_strFontFamily;
			}
			set
			{
				m_strFontFamily = value;
				SelectFontFamily( m_strFontFamily );
			}
		}

        protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged (e);
			ItemHeightChanged();
		}

        protected override void OnDrawItem(DrawItemEventArgs e)
		{
			if(e.Index >= 0)
			{
				string fontName = base.Items[e.Index] as string;
				
				Rectangle rcBounds = e.Bounds;
				// The sample box is 1.4 times the row height wide; a 15-pixel row gives w = 21, a
				// 19 by 13 box after the 1-pixel inset, and the name starting at x + 23.
				int w = (int)(1.4*rcBounds.Height);

				e.DrawBackground();
				
				Rectangle rcSample = rcBounds;
				rcSample.Width = w;
				rcSample.Inflate(-1,-1);
				PaintFontSample(e.Graphics, e.BackColor, e.ForeColor, rcSample, "Ab", fontName );

				Pen pen = new Pen( e.ForeColor );
				e.Graphics.DrawRectangle( pen, rcSample );
				pen.Dispose();

				if(Font != null)
				{
					Brush brush = new SolidBrush(e.ForeColor);
					RectangleF rect = new RectangleF(rcBounds.X+w+2, rcBounds.Y, rcBounds.Width-w-2, rcBounds.Height);
					StringFormat strFormat = new StringFormat();
					strFormat.Alignment = StringAlignment.Near;
					e.Graphics.DrawString(fontName, Font, brush, rect, strFormat);
					brush.Dispose();
				}
			}
			else
			{
				e.DrawBackground();
			}
		}
	
		public void PaintFontSample(Graphics gr, Color backColor, Color foreColor, Rectangle bounds, string text, string fontName)
		{
			Brush brushBack = new SolidBrush(backColor);
			gr.FillRectangle(brushBack, bounds);
			brushBack.Dispose();

			// The sample font is sized in pixels to the box height minus 2; if the Font
			// constructor throws ArgumentException, for instance for a size of zero or less when
			// the box is 2 pixels high or less, it is swallowed and only the background is drawn.
			if(fontName != null && fontName.Length>0)
			{
				Font font = null;
				try
				{
					font = new Font(fontName, bounds.Height-2, GraphicsUnit.Pixel);
				}
				catch(ArgumentException)
				{
				}

				if(font != null)
				{
					Brush brush = new SolidBrush(foreColor);
					RectangleF rect = new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height);
					StringFormat strFormat = new StringFormat();
					strFormat.Alignment = StringAlignment.Center;
					gr.DrawString(text, font, brush, rect, strFormat);
					font.Dispose();	
					brush.Dispose();	
				}
			}
		}

        protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown (e);
			// Enter acts like a click so a pick can be confirmed from the keyboard.
			if(e.KeyCode == Keys.Enter)
			{
				OnClick(EventArgs.Empty);
			}
		}

        protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			if(SelectedItem == null)
			{
				return;
			}
			m_strFontFamily = SelectedItem.ToString();
			NotifyStyleChanged();
		}

		//** Implementation

		private void FillListBox()
		{
			Items.Clear();
			System.Drawing.Text.InstalledFontCollection fonts = new System.Drawing.Text.InstalledFontCollection();
			FontFamily[] arrFonts = fonts.Families;
			int n = arrFonts.Length;
			for(int i=0; i<n; i++)
			{
				FontFamily family = arrFonts[i];
				Items.Add( family.Name );			
			}
		}

		private void ItemHeightChanged()
		{
			// Two pixels above the font's line height; recomputed whenever Font changes.
			ItemHeight = (int)Font.Height + 2;
		}

		private void SelectFontFamily( string fontFamily )
		{
			SelectedItem = fontFamily;
		}

		//** Members

		private string m_strFontFamily;
	}
}
