/*
 * Flat button-style control whose content area holds a borderless TextBox for typing a value.
 * Until the TextBox is created in OnCreateControl, Text reads and writes a pending string that
 * CrateControl copies into the box. Typing either raises ControlTextChanged or, when a style
 * property is being edited, reports a style change instead.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Resources;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiEditCtrl : UiButtonCtrl
	{
		public UiEditCtrl()
		{
			base.ButtonStyle = UiButtonCtrl.ButtonMode.Flat;
			m_bTextLock = false;
			m_strText = null;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		[Browsable(false)]
		public string Text
		{
			get
			{
				if(m_editCtrl == null)
				{
					return (m_strText != null) ? m_strText : "";
				}
				else
				{
					return m_editCtrl.Text;
				}
			}
			set
			{
				// The lock marks this change as coming from code, so edit_TextChanged does not
				// raise ControlTextChanged for it.
				m_bTextLock = true;
				if(m_editCtrl != null)
				{
					m_editCtrl.Text = value;
				}
				else
				{
					m_strText = value;			
				}
				m_bTextLock = false;
			}
		}
	
		public event EventHandler ControlTextChanged;

		protected virtual void OnControlTextChanged(EventArgs e)
		{
            if (ControlTextChanged != null)
				ControlTextChanged(this, e);
		}

		private void RaiseControlTextChanged()
		{
			OnControlTextChanged( EventArgs.Empty );
		}

		protected override void OnCreateControl()
		{
			base.OnCreateControl ();
			// The box is created here, so until then the Text getter returns the pending m_strText.
			System.Windows.Forms.Control ctrl = CrateControl();
			Controls.Add(ctrl);
		}

		protected virtual System.Windows.Forms.Control CrateControl()
		{
            m_editCtrl = new TextBox();
			if(m_strText != null)
			{
				m_editCtrl.Text = m_strText;
			}
			m_editCtrl.BorderStyle = System.Windows.Forms.BorderStyle.None;
			m_editCtrl.TextChanged += new EventHandler(edit_TextChanged);
			return m_editCtrl;
		
		}

		protected override void OnEditedStyleChanged()
		{
			Invalidate();
			if(m_editCtrl != null)
			{
				m_editCtrl.Invalidate();
			}
		}

		protected override void OnUpdateLayout()
		{
			if(m_editCtrl != null)
			{
				int x = ContentRect.X;
				// Centers the box vertically in the content area; for example Top 2, Bottom 22 and
				// a box height of 14 give y = (2 + 22 - 14) / 2 = 5.
				int y = ( ContentRect.Top + ContentRect.Bottom - m_editCtrl.Height ) / 2;
				m_editCtrl.Location = new Point( x,  y );
				m_editCtrl.Width = ContentRect.Width;
			}
		}

        /// <summary>
        /// Left empty: the content area shows the TextBox placed by OnUpdateLayout rather than
        /// drawn text.
        /// </summary>
        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
		}

		private void edit_TextChanged( object sender, EventArgs e )
		{
			// With no style property set, only user edits raise ControlTextChanged; with one,
			// every edit, from code or not, goes to NotifyStyleChanged.
			if(EditedProperty == StyleProperties.None)
			{
				if(!m_bTextLock)
				{
					RaiseControlTextChanged();
				}
			}
			else
			{
				NotifyStyleChanged();
			}
		}

		private System.ComponentModel.Container components = null;
		private string m_strText;
		private TextBox m_editCtrl;
		private bool m_bTextLock;
	}
}
