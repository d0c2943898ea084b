/*
 * Holds two renderers for the progress bar. The segmented renderer draws a border, the background
 * and then the filled part as a row of blocks: DrawProgressBar keeps the styles, the content
 * rectangle, the orientation and any image in fields, then calls DrawProgress. DrawProgress
 * computes each block's rectangle and hands it to a SegmentPainter callback that reads those
 * fields, so DrawProgress and the callbacks work only after DrawProgressBar has set them. The
 * theme renderer asks XPThemes to draw and falls back to a light segmented renderer when that call
 * returns a nonzero result. Neither renderer draws text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.InternalClasses;
using DataDynamics.Shared.Native;

namespace DataDynamics.SharpUI.Input
{
	#region SegmentedProgressRenderer
	/// <summary>
	/// Draws the progress bar as a row of separate segments.
	/// </summary>
	internal class SegmentedProgressRenderer : IProgressBarRenderer
	{
		/// <summary>
		/// Gap in pixels between blocks; each loop step advances by PortionLength plus this gap.
		/// </summary>
		private const int sm_segmentSpacing = 2;
		private GDIObjectCache m_objectCache;

		/// <summary>
		/// When light is true the bar gets the focused border, otherwise the sunken border.
		/// </summary>
		public SegmentedProgressRenderer(bool light)
		{
			m_light = light;
			m_objectCache = ButtonPainter.DefaultGdiCache;
		}

		#region private members
		/// <summary>
		/// These fields are set by DrawProgressBar and read later by the segment callbacks and
		/// PortionLength.
		/// </summary>
		private UiStyle m_progressStyle = null;
		private UiStyle m_backStyle = null;
		private Rectangle m_rcProgressSegment = Rectangle.Empty;
		private int m_segmentCount=0;
		private Orientation m_orientation = Orientation.Horizontal;
		private bool m_light = false;
		
		public delegate void SegmentPainter(Graphics g, Rectangle segmentRect);

		/// <summary>
		/// Draws progress bar.
		/// </summary>
		private void DrawProgress(SegmentPainter processSegment, Graphics g, int percent, Orientation orientation)
		{
			// At zero percent no blocks are drawn, and the callback is never called.
			if (percent == 0)
			{
				return;
			}
			
			Rectangle progressRc = ProgressBarPainter.ScaleRectByPercent(percent,m_rcProgressSegment,orientation);
			
			int portionLength = this.PortionLength;
			// Horizontal blocks run from the left of the scaled rectangle. The last block is cut
			// at the content edge: with portion 8, gap 2 and a right edge of 25, blocks start at
			// 0, 10 and 20, and the last is 8-(28-25)=5 wide.
			if (m_orientation == Orientation.Horizontal)
			{
				for (int i = progressRc.Left; i <= progressRc.Right; i += portionLength + sm_segmentSpacing)
				{

					int width = portionLength;
					if (m_rcProgressSegment.Right < (i + portionLength))
						width = portionLength - ((i+portionLength)-m_rcProgressSegment.Right);
						

					Rectangle segmentRect = new Rectangle(i, progressRc.Top, width , progressRc.Height);
					processSegment(g, segmentRect);
				}
			}
			else
			{
				// Vertical blocks run from the bottom upward. A block above the content top is
				// shortened and moved down to start at that top: with portion 8, top 3 and i=-1,
				// the height becomes 8-(3+1)=4 and y becomes -1+4=3.
				for (int i = (progressRc.Bottom - portionLength); i >= ((progressRc.Top - portionLength) - sm_segmentSpacing); i -= portionLength + sm_segmentSpacing)
				{
					int height = portionLength;
					if (m_rcProgressSegment.Top > i)
						height = portionLength - (m_rcProgressSegment.Top - i);
						
					Rectangle segmentRect = new Rectangle(progressRc.Left, i + (portionLength-height), progressRc.Width, height);
					processSegment(g, segmentRect);
				}
			}						
		}

		/// <summary>
		/// Counts blocks by running the block layout with a counting callback and no Graphics. The
		/// counter is reset first so the count starts at zero on every call.
		/// </summary>
		private int BlockCount(int percent,Orientation orientation)
		{
			m_segmentCount=0;
			DrawProgress(new SegmentPainter(ProcessBlockCount),null,percent,orientation);
			return m_segmentCount;
		}

		private void ProcessBlockCount(Graphics g, Rectangle progressBar)
		{
			m_segmentCount++;
		}

		private void DrawProgressBlockWithoutImage(Graphics g, Rectangle segmentRect)
		{
			Drawing drawing = new Drawing(m_objectCache);
						
			drawing.DrawBorders(g,m_progressStyle,segmentRect);

			drawing.DrawBackground(g,m_progressStyle,segmentRect);
		}
		
		private Image m_progressImage = null;
		
		/// <summary>
		/// Borders and background come first, then the image is stretched over the block.
		/// </summary>
		private void DrawProgressBlockWithImage(Graphics g, Rectangle segmentRect)
		{
			DrawProgressBlockWithoutImage(g,segmentRect);
			g.DrawImage(m_progressImage,segmentRect);
		}

		/// <summary>
		/// Each block is clipped to itself, but the whole content rectangle is filled, so a
		/// gradient runs unbroken across the bar instead of restarting in each block.
		/// </summary>
		private void DrawProgressBlockSlidingImage(Graphics g, Rectangle segmentRect)
		{
			Region origClip = g.Clip;
			
			//apply new clipping region then draw
			g.Clip = new Region(segmentRect);
			Drawing drawing = new Drawing(m_objectCache);
			drawing.DrawBackground(g,m_progressStyle,m_rcProgressSegment);

			//set it back to the original clipping region
			g.Clip = origClip;			
		}

		// define portion length
		private int PortionLength
		{
			// Block length is the image size along the bar if an image is set, else half the cross
			// size: a content height of 16 gives 8-pixel blocks.
			get 
			{
				if ( m_progressStyle.Image != null )
				{
					if ( m_orientation == Orientation.Horizontal )
						return m_progressStyle.Image.Width;
					else
						return m_progressStyle.Image.Height;
				}
				if ( m_orientation == Orientation.Horizontal )
					return m_rcProgressSegment.Height/2;
				else
					return m_rcProgressSegment.Width/2;
			}
		}
		#endregion

		#region IProgressBarRenderer members
		void IProgressBarRenderer.DrawProgressBar(Graphics g, UiStyle backStyle, UiStyle progressStyle, Rectangle rc, Orientation orientation,int percent)
		{
			Drawing drawing = new Drawing(m_objectCache);
			// remember styles
			m_progressStyle = progressStyle;
			m_backStyle = backStyle;
			// An empty back color is written back into the passed style as Control before any
			// border is drawn.
			if ( m_backStyle.BackColor.IsEmpty )
			{
				m_backStyle.BackColor = SystemColors.Control;
			}

			if ( m_light )
				rc = ButtonPainter.DrawFocusedBorder( g, rc , m_backStyle, m_objectCache, m_backStyle.BackColor);
			else
				rc = ButtonPainter.DrawSunkenBorder( g, rc , m_backStyle, m_objectCache, m_backStyle.BackColor);
			// Shrinks the rectangle one more pixel inside the border.
			rc.Inflate(-1,-1);

			UiStyleInfo info = new UiStyleInfo(m_backStyle);

			// draws background
			if ( backStyle.Image == null )
			{
				if ( orientation == Orientation.Vertical && m_backStyle.BackOptions.Style == FillStyle.Gradient )
				{
					// For vertical bars the gradient is toggled so it follows the vertical axis.
					m_backStyle = ButtonPainter.ToggleGradientStyle(m_backStyle);
				}
				drawing.DrawBackground(g,m_backStyle,rc);
			}
			else if ( orientation != Orientation.Horizontal )
			{
				// vertically oriented image
				Bitmap image = new Bitmap(backStyle.Image);
				// A rotated copy is drawn so the style's own image stays unchanged; the copy is
				// disposed right after.
				image.RotateFlip(RotateFlipType.Rotate270FlipNone);
				ButtonPainter.DrawAlignedImage(g,image,backStyle.BackOptions.ImageAlignment,rc);
				image.Dispose();
			}
			else
			{
				// hortizontally oriented image
				ButtonPainter.DrawAlignedImage(g,backStyle.Image,backStyle.ImageAlignment,rc);
			}
			
			// now rc is client rectangle of the progress bar
			info = new UiStyleInfo(m_progressStyle);
			// Blocks are laid out inside the progress style's content area within the bordered
			// rectangle.
			this.m_rcProgressSegment = info.GetContentRectangle(rc);
			m_orientation = orientation;

			// draws progress

			if ( m_progressStyle.Image == null )
			{
				// no image drawing
				if ( m_progressStyle.BackOptions.Style == FillStyle.Gradient )
				{
					if ( orientation == Orientation.Vertical )
					{
						m_progressStyle = ButtonPainter.ToggleGradientStyle(m_progressStyle);
					}

					DrawProgress(new SegmentPainter(DrawProgressBlockSlidingImage),g,percent,orientation);
					return;
				}
			
				DrawProgress(new SegmentPainter(DrawProgressBlockWithoutImage),g,percent,orientation);
				return;
			}
			
			// The copy stays in a field so DrawProgressBlockWithImage can reach it, and is
			// disposed once every block is drawn.
			m_progressImage = new Bitmap(m_progressStyle.Image);
			
			if ( orientation == Orientation.Vertical ) 
			{
				m_progressImage.RotateFlip(RotateFlipType.Rotate270FlipNone);
			}

			DrawProgress(new SegmentPainter(DrawProgressBlockWithImage),g,percent,orientation);
			m_progressImage.Dispose();
		}
		
		void IProgressBarRenderer.DrawText(Graphics g, Rectangle rc, UiStyle progressStyle, UiStyle backStyle, Orientation orientation, int percent)
		{
		}
		#endregion
	}
	#endregion

	#region XpThemeProgressRenderer
	/// <summary>
	/// Draws the progress bar with the visual styles of the operating system.
	/// </summary>
	internal class XpThemeProgressRenderer : IProgressBarRenderer
	{
		private IntPtr m_hWnd = IntPtr.Zero;
		private XPThemes m_theme = new XPThemes();
		
		public XpThemeProgressRenderer(IntPtr hWnd)
		{
			m_hWnd = hWnd;

		}
		
		public delegate void SegmentCounter(Graphics g, Rectangle progressBar);
		
		#region IProgressBarRenderer members
		void IProgressBarRenderer.DrawProgressBar(Graphics g, UiStyle backStyle, UiStyle progressStyle, Rectangle rc, Orientation orientation,int percent)
		{
			// The window handle comes from the constructor. A nonzero result means theme drawing
			// failed, so a light segmented renderer draws instead.
			int hr = m_theme.DrawProgressBar(m_hWnd,g,rc,orientation,true,percent);
			if ( (hr != 0) )
			{
				IProgressBarRenderer render = new SegmentedProgressRenderer(true);
				render.DrawProgressBar(g,backStyle,progressStyle,rc,orientation,percent);
			}		
		}
		
		void IProgressBarRenderer.DrawText(Graphics g, Rectangle rc, UiStyle progressStyle, UiStyle backStyle, Orientation orientation, int percent)
		{
		}

		#endregion
	}
	#endregion
}
