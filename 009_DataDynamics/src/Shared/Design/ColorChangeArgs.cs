/*
 * Event data that carries one Color, fixed when the instance is constructed.
 */
using System;
using System.Drawing;

namespace DataDynamics.Shared.Design
{
	public class ColorChangeArgs : EventArgs
	{
		public ColorChangeArgs(Color newColor)
		{
			_newColor = newColor;
		}

		Color _newColor;

		public Color NewColor 
		{
			get
			{
				return _newColor;
			}
		}
	}
}
