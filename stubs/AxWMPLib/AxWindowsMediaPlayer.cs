// Stand-in for the media player control the Indexer names under AxWMPLib, a device this program
// can't drive here. A plain stand-in control: an empty black area where the player would be.
namespace AxWMPLib
{
	using System.Drawing;
	using System.Windows.Forms;

	public class AxWindowsMediaPlayer : Control
	{
		public AxWindowsMediaPlayer()
		{
			BackColor = Color.Black;
		}
	}
}
