using System.Drawing.Design;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D; 
using System.Security.Permissions;
using DataDynamics.Shared.Design;

namespace DataDynamics.Shared
{
	/// <summary>
	/// Property editor that opens a modal dialog for font settings; no value preview is painted in
	/// the grid.
	/// </summary>
	internal class FontDataEditor : UITypeEditor
	{
		#region Fields
		private FontData _fontData;
		#endregion

		public FontDataEditor()
		{ }

		public FontData FontDataValue
		{
			get{return _fontData;}
			set{_fontData=value;}
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		/// <summary>
		/// False here means PaintValue is not called, which is why it is empty.
		/// </summary>
		public override bool GetPaintValueSupported(ITypeDescriptorContext context)
		{
			return false;
		}

		public override void PaintValue(PaintValueEventArgs e)
		{
        }
    }
}
