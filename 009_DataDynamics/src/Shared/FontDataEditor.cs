/*
 * Provides a modal design-time editor for FontData. It opens a FontDialog seeded from the object's
 * name, size, style flags and character set, and on OK copies the chosen font back into that same
 * object in place. It does not paint a value preview.
 */
using System.Drawing.Design;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D; 
using System.Security.Permissions;
using DataDynamics.Shared.Design;

namespace DataDynamics.Shared
{
	internal class FontDataEditor : UITypeEditor
	{
		#region Fields
		/// <summary>
		/// Set by EditValue to the object currently being edited.
		/// </summary>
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
		/// Shows the font dialog on the current font settings and writes the chosen font back
		/// into the FontData, which belongs to the style; the same FontData is returned.
		/// </summary>
		public override object EditValue(ITypeDescriptorContext context, System.IServiceProvider provider, object value)
		{
			// A null value or a non-FontData value is returned unchanged, and no dialog is shown.
			FontData fontData = value as FontData;
			if (fontData != null)
			{
				FontDataValue = fontData;
				using (FontDialog dialog = new FontDialog())
				{
					// Builds the style bitmask from the flags; for example, Bold and Italic give
					// Bold | Italic.
					System.Drawing.FontStyle style = System.Drawing.FontStyle.Regular;
					if (fontData.Bold) style |= System.Drawing.FontStyle.Bold;
					if (fontData.Italic) style |= System.Drawing.FontStyle.Italic;
					if (fontData.Underline) style |= System.Drawing.FontStyle.Underline;
					if (fontData.Strikeout) style |= System.Drawing.FontStyle.Strikeout;
					// The dialog is seeded only when there is a name and a positive size;
					// otherwise it opens with its own default font.
					if (fontData.Name != null && fontData.Name.Length > 0 && fontData.SizeInPoints > 0)
						dialog.Font = new System.Drawing.Font(fontData.Name, fontData.SizeInPoints, style, System.Drawing.GraphicsUnit.Point, fontData.GdiCharSet);

					// On Cancel the object is left untouched.
					if (dialog.ShowDialog() == DialogResult.OK)
					{
						System.Drawing.Font font = dialog.Font;
						fontData.Name = font.Name;
						fontData.SizeInPoints = font.SizeInPoints;
						fontData.Bold = font.Bold;
						fontData.Italic = font.Italic;
						fontData.Underline = font.Underline;
						fontData.Strikeout = font.Strikeout;
						fontData.GdiCharSet = font.GdiCharSet;
					}
				}
			}
			return value;
		}

		/// <summary>
		/// Returning false means the property grid never calls PaintValue, so no preview swatch is
		/// drawn.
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
