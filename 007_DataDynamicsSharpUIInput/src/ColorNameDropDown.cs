using System;
using System.Drawing;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// The Web panel of the color drop-down: the named colors that are not system colors, listed
	/// by name.
	/// </summary>
	internal class ColorNameDropDown : ColorListPanel
	{
		/// <summary>
		/// The list is filled on the first Show, as the System panel's is.
		/// </summary>
		public override void Show()
		{
			if (this.ListBox.Items.Count == 0)
			{
				Fill();
			}

			base.Show();
		}

		private void Fill()
		{
			foreach (KnownColor known in Enum.GetValues(typeof(KnownColor)))
			{
				Color color = Color.FromKnownColor(known);
				if (!color.IsSystemColor && color.A == 255)
				{
					this.ListBox.Items.Add(color.Name);
				}
			}
		}
	}
}
