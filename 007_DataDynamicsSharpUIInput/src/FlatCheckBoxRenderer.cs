/*
 * Paints a flat 11x11 check box aligned inside the given rectangle. Checked and unchecked states
 * fill the box from the caller's style and draw a check mark in its fore color when checked. The
 * indeterminate state instead builds a derived style with a 2x2 checkered texture brush and always
 * draws a mark in SystemColors.ControlDark. DrawBackground passes the caption to
 * DrawingHelpers.DrawItemText.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
	internal class FlatCheckBoxRenderer : ICheckBoxRenderer
	{
        #region Private Memebers
		    private UiControlBase m_Control;
            private GDIObjectCache m_GDICache;
        #endregion;

		public FlatCheckBoxRenderer()
		{
            m_GDICache = ButtonPainter.DefaultGdiCache;
		}

		public FlatCheckBoxRenderer( UiControlBase control )
		{
			m_Control = control;
            m_GDICache = control.GDICache;
		}

        #region Private Memeber Functions

		/// <summary>
		/// Copies parentStyle into a new style, then overrides its brush and fore color. The brush
		/// tiles a 2x2 pattern: one colour on one diagonal and SystemColors.Control on the other.
		/// That colour is light grey (229,229,229) when Hot and white otherwise.
		/// </summary>
		private UiStyle GetFakeControlStyle( DrawState drawState, UiStyle parentStyle )
		{
            Bitmap bm = new Bitmap(2, 2);

            UiStyle style = new UiStyle();
            style.Apply(parentStyle);

            if (drawState == DrawState.Hot)
            {
                bm.SetPixel(0, 0, Color.FromArgb(229, 229, 229));
                bm.SetPixel(1, 1, Color.FromArgb(229, 229, 229));
                bm.SetPixel(1, 0, SystemColors.Control);
                bm.SetPixel(0, 1, SystemColors.Control);
                style.BackOptions.Brush = new TextureBrush(bm);
                style.ForeColor = SystemColors.ControlDark;
            }
            else
            {
                bm.SetPixel(0, 0, Color.White);
                bm.SetPixel(1, 1, Color.White);
                bm.SetPixel(1, 0, SystemColors.Control);
                bm.SetPixel(0, 1, SystemColors.Control);
                style.BackOptions.Brush = new TextureBrush(bm);
                style.ForeColor = SystemColors.ControlDark;
            }
            
			bm.Dispose();

			return style;
        }

        #endregion;

		#region ICheckBoxRenderer Members
        
        public void DrawBackground(
			Graphics g,
			Rectangle rc,
			string s,
			UiStyle style,
			DrawState drawState
			)
        {
			DrawingHelpers.DrawItemText( g, rc, s, style, drawState, m_Control );
        }

        public void DrawCheckBox(
			Graphics g,
			Rectangle rc,
			UiStyle style,
			Color backColor,
			CheckState checkState,
            DrawState drawState
			)
		{
			ImageAlignment alignment = DrawingHelpers.GetImageAlignment( m_Control );

			// The box is a fixed 11x11 whatever the style's borders, aligned by the control's
			// image alignment.
			Rectangle rcBox = DrawingHelpers.AlignImageRectangle( rc, new Size( 11, 11 ), alignment );

			if ( checkState != CheckState.Indeterminate )
			{
				DrawingHelpers.DrawStyledBackground( 
					g,
					rcBox,
					style.BackColor,
					style.Border.Color,
					style.BackOptions.Brush,
					style
					); 

				if ( checkState != CheckState.Unchecked )
				{
					DrawingHelpers.DrawCheckMark( g, rcBox, style.ForeColor );
				}
			}
			else
			{
				// The indeterminate state always shows a mark, coloured by the derived style,
				// while the caller's style still goes in as the last argument.
				UiStyle theStyle = GetFakeControlStyle( drawState, style );

				DrawingHelpers.DrawStyledBackground( 
					g,
					rcBox,
					theStyle.BackColor,
					theStyle.Border.Color,
					theStyle.BackOptions.Brush,
					style
					); 

				DrawingHelpers.DrawCheckMark( g, rcBox, theStyle.ForeColor );
			}
		}

		#endregion
	}
}
