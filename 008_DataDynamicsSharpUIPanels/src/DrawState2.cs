using System.Runtime.Serialization.Formatters;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// describes the state of the panel that is drawed
	/// </summary>
	internal enum DrawState2
	{
		/// <summary>
		/// normal
		/// </summary>
		Normal = 0,
			
		/// <summary>
		/// hot
		/// </summary>
		Hot = 1,

		/// <summary>
		/// pressed
		/// </summary>
		Pressed = 2,
			
		/// <summary>
		/// selected
		/// </summary>
		Selected = 3
	}
}
