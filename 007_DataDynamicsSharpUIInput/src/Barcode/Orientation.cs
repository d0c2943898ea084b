using Drawing2D = System.Drawing.Drawing2D;
using System.Drawing;
using System.Drawing.Text;

namespace Base
{
	#region Quadrant

	/// <summary>
	/// Values start at 1, so a default(Quadrant) of 0 matches no named member.
	/// </summary>
	internal enum Quadrant
	{
		Quadrant1 = 1,
		
		Quadrant2 = 2,

		Quadrant3 = 3,

		Quadrant4 = 4,

		// Units, in the order of BarcodeRenderer.UnitNames.
		mm = Quadrant1, inch = Quadrant2, point = Quadrant3, twip = Quadrant4
	}

	#endregion	// Quadrant

	#region Placement

	internal enum Placement
	{
		Index0 = 0,

		Index1 = 1,

		Index2 = 2,

		Index3 = 3,

		Index4 = 4,

		Center = Index1, Right = Index2, Equal = Index3
	}

	#endregion	// Placement

	#region Level

	/// <summary>
	/// Values start at 1, so 0 is not a named member.
	/// </summary>
	internal enum Level
	{
		Level1 = 1,

		Level2 = 2,

		Level3 = 3
	}

	#endregion	// Level

	#region Rotation

	/// <summary>
	/// Lists rotation angles in degrees.
	/// </summary>
	internal enum Rotation
	{
		/// <summary>
		/// Represents a zero degree angle.
		/// </summary>
		Angle0 = 0,

		/// <summary>
		/// Represents a 90 degree angle.
		/// </summary>
		Angle90 = 90,

		/// <summary>
		/// Represents a 180 degree angle.
		/// </summary>
		Angle180 = 180,

		/// <summary>
		/// Represents a 270 degree angle.
		/// </summary>
		Angle270 = 270,

		Rotate90 = Angle90, Rotate180 = Angle180, Rotate270 = Angle270
	}

	#endregion	// Rotation

	#region ElementKind

	internal enum ElementKind
	{
		Code6 = 6,

		Code7 = 7,

		Code8 = 8,

		Code1 = 1,

		Code4 = 4,

		Code5 = 5,

		Code9 = 9,

		Code10 = 10,

		Code13 = 13,

		Code17 = 17,

		Code18 = 18,

		Code3 = 3,

		Code19 = 19,

		Code20 = 20
	}

	#endregion	// ElementKind
}

namespace Barcode
{
	#region IMetafileSurface

	internal interface IMetafileSurface
	{
		string Text{get; set;}

		System.Drawing.SizeF MetafileSize{get; set;}

		int Dpi{get; set;}

		System.Drawing.Color ForeColor{get; set;}

		System.Drawing.Color BackColor{get; set;}

		bool IsEnabled{get; set;}

		bool IsLocked{get; set;}

		string Caption{get; set;}

		System.Drawing.Font Font{get; set;}

		ISerializableMarker Metadata{get;}

		/// <summary>
		/// Gets the metafile based on the current rendering settings.
		/// </summary>
		/// <returns>A rendered image.</returns>
		System.Drawing.Image CreateMetafile();
		/// <summary>
		/// Creates the metafile at the specified resolution.
		/// </summary>
		/// <param name="dpix">The horizontal resolution, in dots per inch.</param>
		/// <param name="dpiy">The vertical resolution, in dots per inch.</param>
		/// <returns>A rendered image.</returns>
		System.Drawing.Image CreateMetafile(int dpix, int dpiy);
	}

	#endregion	// IMetafileSurface

	#region ISerializableMarker

	internal interface ISerializableMarker : System.Runtime.Serialization.ISerializable
	{
		#region Methods

		/// <summary>
		/// Not used.
		/// </summary>
		void Dummy();

		#endregion
	}

	#endregion	// ISerializableMarker

	#region IPropertyChangeNotifier

	/// <summary>
	/// Transmits notifications about changed values.
	/// </summary>
	internal interface IPropertyChangeNotifier
	{
		/// <summary>
		/// Notifies the target of the change of the value.
		/// </summary>
		/// <param name="propName">The name of the property that has changed.</param>
		/// <param name="sender">The source of the change.</param>
		void ChangeValue(string propName, object sender);
	}

	#endregion
}
