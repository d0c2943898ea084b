/*
 * Button that shows a font family name and drops down a UiFontListBoxCtrl of installed fonts. A
 * pick in the list fires OnFontPicked, which copies the list's family back, reports the style
 * change and repaints.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiFontFamilyButtonCtrl : UiButtonCtrl
	{
		public UiFontFamilyButtonCtrl()
		{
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
				// When a font list is currently hosted, it is kept in step with the new value.
				UiFontListBoxCtrl ctrl = HostedControl as UiFontListBoxCtrl;
				if(ctrl != null)
				{
					ctrl.FontFamily = m_strFontFamily;
				}
			}
		}

        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			base.DrawContent (gr, dr, rcContent, style);
			StringFormat format = new StringFormat(StringFormatFlags.NoWrap);
			format.LineAlignment = StringAlignment.Center;
			// The name is drawn 2 pixels in from the left, centered vertically and on a single
			// line.
			Rectangle rcCaption = rcContent;
			rcCaption.X += 2;
			rcCaption.Width -= 2;
			gr.DrawString(m_strFontFamily, Font, SystemBrushes.ControlText, rcCaption, format);
		}
	
		protected override System.Windows.Forms.Control CreateDropDownControl()
		{
			UiFontListBoxCtrl child = new UiFontListBoxCtrl();
			child.EditedStyle = this.EditedStyle;
			child.EditedProperty = this.EditedProperty;
			child.FontFamily = m_strFontFamily;
			child.StylePropertyChanged+=new UiStyleChangedEventHandler(OnFontPicked);
			return child;
		}
	
		protected virtual void OnFontPicked(Object sender, UiStyleChangedEventArgs e)
		{
			// The cast requires the hosted control to be the UiFontListBoxCtrl built by
			// CreateDropDownControl.
			m_strFontFamily = ((UiFontListBoxCtrl)HostedControl).FontFamily;
			NotifyStyleChanged();
			Invalidate();
		}

		//** Members

		private string		m_strFontFamily;
	}
}
