/*
 * Lists the names of the readable static SystemColors properties in the inherited list box,
 * filling it on the first Show while the list is still empty.
 */
using System;
using System.Reflection;
using System.Drawing;

namespace DataDynamics.SharpUI.Input
{
	internal class SystemColorListBox : ColorListPanel
	{
		public SystemColorListBox()
		{
			
		}

		public override void Show()
		{
			if( this.ListBox.Items.Count == 0 )
			{
				Fill();
			}

			base.Show ();
		}

		private void Fill()
		{
			Type type = typeof( SystemColors );
			PropertyInfo[] props = type.GetProperties();
			foreach( PropertyInfo prop in props )
			{
				if( prop.CanRead == true && prop.GetGetMethod().IsStatic == true )
				{
					this.ListBox.Items.Add( prop.Name );
				}
			}
		}
	}
}
