using System.Runtime.Serialization.Formatters;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// describes the state of the panel that is drawed
	/// </summary>
	internal enum DrawState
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
		Selected = 3,

		/// <summary>
		/// disabled
		/// </summary>
		Disabled = 4,

		// The same states under the names the painters and controls use for them.
		Focused = Pressed,
		NORMAL = Normal, Default = Normal, StateNone = Normal,
		HOT = Hot, Hover = Hot, Hovered = Hot, HotTrack = Hot, Highlight = Hot, Popup = Hot, StateNormal = Hot,
		PRESSED = Pressed, Pushed = Pressed, Down = Pressed, StateSelected = Pressed,
		Active = Selected,
		DISABLED = Disabled, Disable = Disabled, StateDisabled = Disabled
	}
}
