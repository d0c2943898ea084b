/*
 * Implements a toggle-mode button that keeps a pushed flag in step with the inherited button state
 * and draws an image, text, or the base content. The Pushed setter moves the base state to Toggled
 * or Idle and repaints without raising an event. OnToggleButton reads the state back into the flag
 * and raises PushedChanged through NotifyPushedChanged. OnUpdateLayout computes the image
 * rectangle that DrawContent later draws into, so layout has to run before an image can be placed
 * correctly.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiToggleButtonCtrl : UiButtonCtrl
	{
		#region Fields

		/// <summary>
		/// Mirrors whether the state is Toggled; OnToggleButton writes it directly so that the
		/// Pushed setter does not set the state a second time.
		/// </summary>
		private bool _pushed = false;

		public event EventHandler PushedChanged;

		/// <summary>
		/// Pure green pixels in the image are keyed out as transparent by SetColorKey.
		/// </summary>
		private Color _transparentColor;
		/// <summary>
		/// Set in OnUpdateLayout; DrawContent shifts it temporarily and always shifts it back, so
		/// it does not drift between paints.
		/// </summary>
		private Rectangle m_RectImage;

		#endregion

		#region Constructors

		public UiToggleButtonCtrl()
		{
			ButtonStyle = ButtonMode.Toggle;
			_transparentColor = Color.FromArgb(0,255,0);
		}

		#endregion

		#region Properties

		public bool Pushed
		{
			get
			{
				return _pushed;
			}
			set
			{
				_pushed = value;

				// Programmatic changes go through here and raise no PushedChanged; only the toggle
				// path raises it.
				if( _pushed )
					SetState(ButtonState2.Toggled);
				else
					SetState(ButtonState2.Idle);

				Invalidate();
			}
		}

		#endregion

		protected virtual void OnPushedChanged(EventArgs e) 
		{
			if (null != PushedChanged)
				PushedChanged(this,e);
		}

		/// <summary>
		/// Order: the style notification goes first, then the event, then the repaint.
		/// </summary>
		protected void NotifyPushedChanged()
		{
			NotifyStyleChanged();
			OnPushedChanged(EventArgs.Empty);
			Invalidate();
		}

		/// <summary>
		/// Resetting clears the flag through the setter, so the state also returns to Idle.
		/// </summary>
		protected override void ResetValue()
		{
			Pushed = false;
		}

		protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
		{
			if( Image != null )
			{
				ImageAttributes attr = new ImageAttributes();
				attr.SetColorKey( _transparentColor,_transparentColor,
					ColorAdjustType.Bitmap );

				// On hover the image is first drawn at 20% opacity (Matrix33 = 0.2) as a shadow,
				// then drawn at full opacity one pixel up and left, which gives a raised look.
				if( State == ButtonState2.Hover )
				{

					ColorMatrix cm = new ColorMatrix();
					cm.Matrix33=0.2f;
					attr.SetColorMatrix( cm,ColorMatrixFlag.Default,
						ColorAdjustType.Bitmap );

					m_RectImage.Offset(0,0);
					gr.DrawImage(Image,m_RectImage, 0, 0,Image.Width,
						Image.Height,GraphicsUnit.Pixel,attr);
					
					attr.ClearColorMatrix(ColorAdjustType.Bitmap);

					m_RectImage.Offset(-1,-1);
					gr.DrawImage(Image,m_RectImage, 0, 0,Image.Width,
						Image.Height,GraphicsUnit.Pixel,attr);

					m_RectImage.Offset(1,1);
				}
				else
					if( State == ButtonState2.Toggled )
				{
					// When toggled, the image is drawn one pixel down and right for a pressed
					// look; the next offset undoes the shift.
					m_RectImage.Offset(1,1);
					gr.DrawImage(Image,m_RectImage, 0, 0,Image.Width,
						Image.Height,GraphicsUnit.Pixel,attr);
					m_RectImage.Offset(-1,-1);
				}
					else if( State == ButtonState2.Idle )
					{
						// States other than Hover, Toggled and Idle draw no image.
						gr.DrawImage(Image,m_RectImage, 0, 0,Image.Width,
							Image.Height,GraphicsUnit.Pixel,attr);
					}

			}
			else
				if( Text != null )
			{
				// Text is inset 2 pixels on each side and drawn centred on a single line.
				Rectangle contextRect = rcContent;
				contextRect.Inflate(-2,-2);

				StringFormat format = new StringFormat(StringFormatFlags.NoWrap);
				format.Alignment=StringAlignment.Center;
				format.LineAlignment=StringAlignment.Center;

				// The hover text uses the same shadow trick as the image: a ControlDark copy in
				// place, then ControlText one pixel up and left.
				if( State == ButtonState2.Hover )
				{
					using(Brush brush = new SolidBrush(SystemColors.ControlDark))
					{
						gr.DrawString(Text,Font,brush,contextRect,format);
					}

					contextRect.Offset(-1,-1);
					gr.DrawString(Text,Font,SystemBrushes.ControlText,contextRect,format);

					contextRect.Offset(1,1);
				}
				else
					if( State == ButtonState2.Toggled )
				{
					gr.DrawString(Text,Font,SystemBrushes.ControlText,contextRect,format);
				}
					else if( State == ButtonState2.Idle )
					{
						gr.DrawString(Text,Font,SystemBrushes.ControlText,contextRect,format);
					}
			}
			else
			{
				// Neither an image nor text is present, so the base drawing is used.
				base.DrawContent (gr, dr, rcContent, style);
			}
		}

		protected override void OnUpdateLayout()
		{
			if( Image != null )
			{
				Rectangle rcBounds = ContentRect;
				// The image is centred with integer division; for example, content from 0 to 40
				// and an image 16 wide give X = (0+40-16)/2 = 12.
				m_RectImage.X = (rcBounds.Left+rcBounds.Right-Image.Width)/2;
				m_RectImage.Y = (rcBounds.Top+rcBounds.Bottom-Image.Height)/2;
				m_RectImage.Width = Image.Width;
				m_RectImage.Height = Image.Height;
			}
			else
				m_RectImage=ContentRect;
		}

		protected override void OnToggleButton()
		{
			if( State == ButtonState2.Toggled )
				_pushed = true;
			else
				_pushed = false;

			NotifyPushedChanged();
		}
	}
}
