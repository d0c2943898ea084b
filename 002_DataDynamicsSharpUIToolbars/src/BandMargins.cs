/*
 * Stores four margins (top, bottom, left, right) as a value type and keeps each one at zero or
 * above. The constructor and every setter clamp negative input to zero. The attached converter
 * turns values to and from "top, bottom, left, right" text. That order is used everywhere here, so
 * Bottom comes second.
 */
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;

namespace DataDynamics.SharpUI.Toolbars
{
	[TypeConverter(typeof(BandMarginsConverter))]
	public struct BandMargins
	{
		#region Public Static Members

		/// <summary>
		/// Default struct initialization skips the constructor, so Empty has all four fields at
		/// zero.
		/// </summary>
		public static readonly BandMargins Empty = new BandMargins();

		#endregion

		#region Constructors

		public BandMargins(BandMargins margins)
			: this(margins.Top, margins.Bottom, margins.Left, margins.Right)
		{
		}

		/// <summary>
		/// Arguments come in top, bottom, left, right order. For example, (-3, 5, 2, 0) gives Top
		/// 0, Bottom 5, Left 2, Right 0.
		/// </summary>
		public BandMargins(int top, int bottom, int left, int right)
		{			
			if ( top >= 0 )
				m_top = top;
			else
				m_top = 0;
	 		if ( right >= 0 )
				m_right = right;
			else
				m_right = 0;	
			if ( left >= 0 )
				m_left = left;
			else
				m_left = 0;
			if ( bottom >= 0 )
				m_bottom = bottom;
			else
				m_bottom = 0;
		}

		#endregion

		#region Public Properties

		[DefaultValue(0)]
		public int Top
		{
			get
			{
				return m_top;
			}
			set
			{
				if ( value < 0 )
					m_top = 0;
				else
					m_top = value;
			}
		}

		[DefaultValue(0)]
		public int Left
		{
			get
			{
				return m_left;
			}
			set
			{
				if ( value < 0 )
					m_left = 0;
				else
					m_left = value;
			}
		}

		[DefaultValue(0)]
		public int Right
		{
			get
			{
				return m_right;
			}
			set
			{
				if ( value < 0 )
					m_right = 0;
				else
					m_right = value;
			}
		}

		[DefaultValue(0)]
		public int Bottom
		{
			get
			{
				return m_bottom;
			}
			set
			{
				if ( value < 0 )
					m_bottom = 0;
				else
					m_bottom = value;
			}
		}


		#endregion

		#region Public Methods

		/// <summary>
		/// Produces the same order that the converter parses, e.g. "1, 2, 3, 4".
		/// </summary>
		public override string ToString()
		{
			return Top + ", " + Bottom + ", " + Left + ", " + Right;
		}

		#endregion

		#region Private Fields

		private int m_top;	
		private int m_right;	
		private int m_left;	
		private int m_bottom;	

		#endregion
	}
}
