/*
 * PaneSplits is a value type that records how one pane was split: its size, its own id, the id of
 * the pane it was split against, its state, its split method and two arrays of related pane ids
 * and relative locations. It can be written to and read back from a binary stream
 * (WriteToBinary/ReadFromBinary) and an XML element (SaveToXml/LoadFromXml). Each pair must keep
 * the same field order or attribute names to round-trip. PaneSplitsConverter exposes the same nine
 * values to a property grid, rebuilds the struct from edited values, and describes it as a call to
 * the nine-argument constructor so designer code can recreate it.
 */
using System;
using System.ComponentModel;

namespace DataDynamics.SharpUI.Toolbars
{
	#region class PaneSplitsConverter

	/// <summary>
	/// Type converter for pane split information.
	/// </summary>
	internal class PaneSplitsConverter : ExpandableObjectConverter
	{
		#region CanConvertTo (override)

		/// <summary>
		/// CanConvertTo override.
		/// </summary>
		public override bool CanConvertTo(ITypeDescriptorContext Desc, Type sourceType)
		{
			// Accepting InstanceDescriptor lets designer serialization turn a PaneSplits value
			// into a constructor call through ConvertTo below.
			if (sourceType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
				return true;

			return base.CanConvertTo (Desc, sourceType);
		}

		#endregion

		#region ConvertTo (override)

		/// <summary>
		/// ConvertTo override.
		/// </summary>
		public override object ConvertTo(
			ITypeDescriptorContext context,
			System.Globalization.CultureInfo culture,
			object value, 
			Type destinationType)
		{
			if
				(
				(destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor)) &&
				(value is PaneSplits)
				)
			{
				PaneSplits splits = (PaneSplits)value;

				Type typeConstructor = typeof(PaneSplits);
				// The type array must match the struct's constructor parameters exactly and in
				// order; if that signature changes, GetConstructor returns null and conversion
				// falls through to the base converter.
				System.Reflection.ConstructorInfo info = typeConstructor.GetConstructor(new Type[]{typeof(int), typeof(int), typeof(int[]), typeof(ToolbarGripStyle[]), typeof(PaneStates), typeof(bool), typeof(int), typeof(ToolDragState), typeof(int)});
				if (info != null)
				{
					// Arguments follow the constructor's parameter order, so IdentityId is passed
					// last as paneId even though the property grid lists it first.
					return new System.ComponentModel.Design.Serialization.InstanceDescriptor(
						info,
						new object[]{splits.Height, splits.Width, splits.PaneIDsRelative, splits.PaneRelativeLocations , 
										splits.PaneState , splits.RelativeAdd , splits.SplitPaneID, splits.SplitMethod , splits.IdentityId});
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}

		#endregion

		#region GetProperties (override)

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			if (value is PaneSplits)
			{
				PropertyDescriptorCollection pdc;
				{
					// Each name must match a public property of PaneSplits, because the same names
					// become the dictionary keys that CreateInstance reads back.
					PropertyDescriptor[] props = new PropertyDescriptor[] {
																				TypeDescriptor.GetProperties(value)["Height"],
																				TypeDescriptor.GetProperties(value)["Width"],
																				TypeDescriptor.GetProperties(value)["PaneIDsRelative"],
																				TypeDescriptor.GetProperties(value)["PaneRelativeLocations"],
																				TypeDescriptor.GetProperties(value)["PaneState"],
																				TypeDescriptor.GetProperties(value)["RelativeAdd"],
																				TypeDescriptor.GetProperties(value)["SplitPaneID"],
																				TypeDescriptor.GetProperties(value)["SplitMethod"],
																				TypeDescriptor.GetProperties(value)["IdentityId"]
																				,};
					
					pdc = new PropertyDescriptorCollection(props);
				}
				// IdentityId, Height and Width are placed first in that order; the remaining six
				// follow in the collection's default sorted order.
				PropertyDescriptorCollection sortedCollection = pdc.Sort(new string[] {"IdentityId","Height","Width"});
				return sortedCollection;
			}
			else
			{
				return base.GetProperties(context, value, attributes);
			}
		}
		#endregion

		#region GetPropertiesSupported (override)
		/// <summary>
		/// Returning true makes the property grid show PaneSplits as an expandable node with the
		/// nine sub-properties.
		/// </summary>
		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}
		#endregion

		#region	GetCreateInstanceSupported (override)
		/// <summary>
		/// Because PaneSplits is a struct, editing one sub-property cannot change the boxed value
		/// in place, so the grid must build a new value through CreateInstance.
		/// </summary>
		public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
		{
			return true;
		}
		#endregion

		#region CreateInstance (override)
		public override object CreateInstance(ITypeDescriptorContext context, System.Collections.IDictionary propertyValues)
		{
			// Every one of the nine keys must be present with a value of the exact type, since
			// each entry is unboxed by cast; a missing or mistyped entry makes the cast fail.
			return new PaneSplits(
				(int)propertyValues["Height"],
				(int)propertyValues["Width"],
				(int[])propertyValues["PaneIDsRelative"],
				(ToolbarGripStyle[])propertyValues["PaneRelativeLocations"],
				(PaneStates)propertyValues["PaneState"],
				(bool)propertyValues["RelativeAdd"],
				(int)propertyValues["SplitPaneID"],
				(ToolDragState)propertyValues["SplitMethod"],
				(int)propertyValues["IdentityId"]	);
		}
		#endregion
	}

	#endregion

	/// <summary>
	/// This struct holds information for how Panes have been split.
	/// </summary>
	[TypeConverter(typeof(PaneSplitsConverter))] 
	internal struct PaneSplits
	{
		/// <summary>
		/// The height of the pane, if applicable.
		/// </summary>
		private int			mnHeight;

		/// <summary>
		/// The state of the pane.
		/// </summary>
		private PaneStates	mPaneState;

		/// <summary>
		/// The method how the specified pane is splitted.
		/// </summary>
		private ToolDragState mSplitMethod;

		/// <summary>
		/// Is this a relative add of a Pane.
		/// </summary>
		private bool		mbRelativeAdd;

		/// <summary>
		/// A list of pane ids related to this pane.
		/// </summary>
		private int[]		maAutoHideIDs;

		/// <summary>
		/// The width of the pane, if applicable.
		/// </summary>
		private int			mnWidth;

		/// <summary>
		/// The id of the split pane.
		/// </summary>
		private int			mnAttachedPaneID;

		/// <summary>
		/// List of relative locations related to this pane.
		/// </summary>
		private ToolbarGripStyle[] maRelativeLocations;
		
		/// <summary>
		/// Exposed as IdentityId and stored under the "PaneID" attribute in XML; binary order puts
		/// it third, after width.
		/// </summary>
		private int mnIdentity;

		/// <summary>
		/// Constructor.
		/// </summary>
		public PaneSplits(
			int height, 
			int width,
			int[] paneIds, 
			ToolbarGripStyle[] relativeLoc,
			PaneStates paneState, 
			bool bRelative, 
			int splitPaneId, 
			ToolDragState splitMethod, 
			int paneId
			)
		{
			mnHeight = height;
			mnWidth = width;
			// Both arrays are kept by reference, so the caller and this struct share the same
			// array instances; either may be null.
			maAutoHideIDs = paneIds;
			maRelativeLocations = relativeLoc;
			mPaneState = paneState;
			mbRelativeAdd = bRelative;
			mnAttachedPaneID = splitPaneId;
			mSplitMethod = splitMethod;
			mnIdentity = paneId;    
		}

		#region Properties

		public int Height 
		{ 
			get 
			{
				return mnHeight; 
			}
			set 
			{
				mnHeight = value;
			}
		} // Height


		public int Width 
		{ 
			get 
			{
				return mnWidth; 
			}
			set 
			{
				mnWidth = value;
			}
		} // Width


		public int IdentityId  
		{
			get 
			{
				return mnIdentity; 
			}
			set 
			{
				mnIdentity = value;
			}
		} // IdentityId


		/// <summary>
		/// The Panes ids relative to this pane.
		/// </summary>
		public int[] PaneIDsRelative 
		{ 
			get 
			{
				return maAutoHideIDs; 
			}
			set 
			{
				maAutoHideIDs = value;
			}
		} // PaneIDsRelative


		/// <summary>
		/// Locations of the related panes.
		/// </summary>
		public ToolbarGripStyle[] PaneRelativeLocations 
		{
			get 
			{
				return maRelativeLocations; 
			}
			set 
			{
				maRelativeLocations = value;
			}
		}
				

		public PaneStates PaneState 
		{
			get 
			{
				return mPaneState; 
			}
			set 
			{
				mPaneState = value;
			}
		}

		public bool RelativeAdd 
		{ 
			get 
			{
				return mbRelativeAdd; 
			}
			set 
			{
				mbRelativeAdd = value;
			}
		} // RelativeAdd


		public int SplitPaneID 
		{ 
			get 
			{
				return mnAttachedPaneID; 
			}
			set 
			{
				mnAttachedPaneID = value;
			}
		}


		public ToolDragState SplitMethod 
		{ 
			get 
			{
				return mSplitMethod; 
			}
			set 
			{
				mSplitMethod = value;
			}
		}

		/// <summary>
		/// Reads a split information from specified binary reader.
		/// </summary>
		/// <param name="brIn">A System.IO.BinaryReader to use.</param>
		internal void ReadFromBinary(System.IO.BinaryReader brIn)
		{
			// Reads in exactly the order WriteToBinary writes: height, width, identity,
			// relative-add flag, attached pane id, state, split method, then a count and items for
			// each of the two arrays.
			mnHeight= brIn.ReadInt32();
			mnWidth = brIn.ReadInt32();
			mnIdentity = brIn.ReadInt32();
			mbRelativeAdd = brIn.ReadBoolean();
			mnAttachedPaneID = brIn.ReadInt32();
			mPaneState=(PaneStates) brIn.ReadInt32();
			mSplitMethod=(ToolDragState) brIn.ReadInt32();
			int nAuto;
			nAuto= brIn.ReadInt32();
			// A null array is written as count 0, so after a round trip it comes back as an empty
			// array rather than null.
			maAutoHideIDs = new int[nAuto];
			for (int i=0; i<nAuto; i++)
			{
				maAutoHideIDs[i]= brIn.ReadInt32();
			}

			int nLen;
			nLen = brIn.ReadInt32();
			// Each location is stored as its int value and cast back to the enum without a range
			// check.
			maRelativeLocations = new ToolbarGripStyle[nLen];
			for (int i=0; i<nLen; i++)
			{
				maRelativeLocations[i]=(ToolbarGripStyle) brIn.ReadInt32();
			}


		} // ReadFromBinary

		/// <summary>
		/// Reads splits information from specified XML element.
		/// </summary>
		/// <param name="elm">The source element.</param>
		internal void LoadFromXml(System.Xml.XmlElement elm)
		{
			// Scalar attributes are read by the same names SaveToXml writes; "PaneID" maps to the
			// identity field and "SplitPane" to the attached pane id.
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "RelativeAdd", ref mbRelativeAdd);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Width", ref mnWidth);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Height", ref mnHeight);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "PaneID", ref mnIdentity);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "SplitPane", ref mnAttachedPaneID);
			int nNum =-1;
			// nNum is shared between the two enum reads, but each assignment happens only when its
			// own TryGetInt reports success, so a leftover PaneState value is never copied into
			// SplitMethod.
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "PaneState", ref nNum))
				mPaneState = (PaneStates) nNum;
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "SplitMethod", ref nNum))
				mSplitMethod = (ToolDragState) nNum;

			// Only child elements named "PaneIDs" or "RelativeLocations" are used; any other child
			// is skipped, and an array whose section is absent keeps its previous value.
			int nChildCount = elm.ChildNodes.Count;
			System.Xml.XmlNode node;
			for (int i=0; i<nChildCount;i++)
			{
				node = elm.ChildNodes[i];
				if ((node !=null) && (node.NodeType == System.Xml.XmlNodeType.Element))
				{
					int nIndex =0;
					int nTmp=-1;
					int nChildCount2 = node.ChildNodes.Count;
					switch (((System.Xml.XmlElement)node).Name)
					{
						case "PaneIDs":
							// The array is sized from the section's child node count, and entries
							// are filled in document order regardless of each child's element
							// name.
							maAutoHideIDs = new int[nChildCount2];
							nIndex = 0;
							System.Xml.XmlNode node2;
							for (int j=0;j<nChildCount2 ;j++)
							{
								node2 = node.ChildNodes[j];
								if ((node2 != null) && (node2.NodeType == System.Xml.XmlNodeType.Element))
								{
									nTmp =-1;
									if (ImageSerializer.XmlAttributeHelper.TryGetInt(node2, "PaneID", ref nTmp))
									{
										maAutoHideIDs[nIndex] = nTmp;
									}
									// The index advances even when the PaneID attribute is
									// missing, so that slot keeps the default 0 and later ids keep
									// their positions.
									nIndex ++;
								}
							}
							break;
						case "RelativeLocations":
							// Same pattern as PaneIDs: ordered by position, and a child without a
							// RelativeLocation attribute leaves the default enum value in its
							// slot.
							maRelativeLocations = new ToolbarGripStyle[nChildCount2];
							nIndex = 0;
							for (int j=0;j<nChildCount2 ;j++)
							{
								node2 = node.ChildNodes[j];
								if ((node2 != null) && (node2.NodeType == System.Xml.XmlNodeType.Element))
								{
									nTmp =-1;
									if (ImageSerializer.XmlAttributeHelper.TryGetInt(node2, "RelativeLocation", ref nTmp))
									{
										maRelativeLocations[nIndex] = (ToolbarGripStyle) nTmp;
									}
									nIndex ++;
								}
							}
							break;
					}
				}
			}
		} // LoadFromXml

		/// <summary>
		/// Writes the split to specified binary writer.
		/// </summary>
		/// <param name="bwOut">A System.IO.BinaryWriter to use.</param>
		internal void WriteToBinary(System.IO.BinaryWriter bwOut)
		{
			bwOut.Write(mnHeight);
			bwOut.Write(mnWidth);
			bwOut.Write(mnIdentity);
			bwOut.Write(mbRelativeAdd);
			bwOut.Write(mnAttachedPaneID);
			bwOut.Write((int)mPaneState);
			bwOut.Write((int)mSplitMethod);
			int nLen, i;
			// A null array is encoded as count 0 so the reader always finds a count before the
			// next section.
			if (maAutoHideIDs == null)
			{
				bwOut.Write( 0);
			}
			else
			{
				nLen = maAutoHideIDs.Length;
				bwOut.Write( nLen);
				for (i=0; i<nLen; i++)
				{
					bwOut.Write(maAutoHideIDs[i]);
				}
			}
			if (maRelativeLocations == null)
			{
				bwOut.Write(0);
				// Nothing follows the locations section, so an early return after writing count 0
				// leaves the stream in the same layout as the non-null path.
				return;
			} 
			nLen = maRelativeLocations.Length;
			bwOut.Write(nLen);
			for (i=0; i<nLen; i++)
			{
				bwOut.Write((int)maRelativeLocations[i]);
			}


		} // WriteToBinary

		/// <summary>
		/// Writes the split to specified XML element.
		/// </summary>
		/// <param name="elm">The child element.</param>
		/// <param name="layoutDoc">A System.Xml.XmlDocument to use.</param>
		internal void SaveToXml(System.Xml.XmlElement elm, System.Xml.XmlDocument layoutDoc)
		{
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "RelativeAdd", mbRelativeAdd);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Width", mnWidth);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Height", mnHeight);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "PaneID", mnIdentity);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "SplitPane", mnAttachedPaneID);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "PaneState", (int)mPaneState);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "SplitMethod", (int)mSplitMethod);

			// A null array writes no PaneIDs element at all, so LoadFromXml leaves the reading
			// struct's array untouched instead of setting it to null.
			if (maAutoHideIDs != null)
			{
				System.Xml.XmlElement elmIDs = layoutDoc.CreateElement("PaneIDs");
				elm.AppendChild(elmIDs);
				{
					int nLen = maAutoHideIDs.Length;
					for (int nIndex =0; nIndex<nLen; nIndex++)
					{
						// Elements are named PaneId0, PaneId1 and so on; LoadFromXml ignores these
						// names and relies on document order, so the order of appends matters.
						System.Xml.XmlElement elmRel = layoutDoc.CreateElement("PaneId"+nIndex.ToString());
						ImageSerializer.XmlAttributeHelper.SetIntAttribute(elmRel, "PaneID", maAutoHideIDs[nIndex]);
						elmIDs.AppendChild(elmRel);
					}
				}
			}

			if (maRelativeLocations != null)
			{
				System.Xml.XmlElement elmLoc = layoutDoc.CreateElement("RelativeLocations");
				elm.AppendChild(elmLoc);
				int nLen = maRelativeLocations.Length;
				for (int nIndex =0; nIndex<nLen; nIndex++)
				{
					// Elements are named RelativeLocation0, RelativeLocation1 and so on, each
					// holding the enum's int value in a "RelativeLocation" attribute read back by
					// position.
					System.Xml.XmlElement elmRel = layoutDoc.CreateElement("RelativeLocation"+nIndex.ToString());
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(elmRel, "RelativeLocation", (int)maRelativeLocations[nIndex]);
					elmLoc.AppendChild(elmRel);
				}
			}


		} // SaveToXml
		#endregion // Properties 

	}
}
