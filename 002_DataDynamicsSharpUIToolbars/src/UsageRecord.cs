/*
 * Holds one saved toolbar customisation, such as a property setting, a tool placement, or a band
 * or tool to create. It moves that customisation between memory, XML attributes and a tagged
 * binary stream, then replays it onto a live manager. ToolbarSizeMode picks what the record
 * targets and which identifying fields are stored. ToolbarFeature picks how the value is typed and
 * encoded. Both writers emit the identifying fields before the value. The readers depend on that
 * order, because decoding the value, resolving enums and finding tool windows all use fields read
 * earlier.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Reflection;

using System.Xml;
using System.IO;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	internal class UsageRecord
	{
		/// <summary>
		/// Creates an empty record to be filled by LoadFromXml or ReadBinary. The manager is kept
		/// so tool-window values can be found by name while loading and saving.
		/// </summary>
		internal UsageRecord(UiToolbarManager tbm)
		{
			this.toolbarManager = tbm;
		}

		/// <summary>
		/// Builds a complete record in memory. For some record kinds the strings hold other
		/// meanings, as ApplyTo shows: in StringCollection records className is a tool name.
		/// </summary>
		internal UsageRecord(string name, string property, ToolbarSizeMode record, ToolbarFeature propertyType, object value, string className, UiToolbarManager tbm)
		{
			this.objectName = name;
			this.propertyName = property;
			this.propertyValue = value;
			this.recordType = record;
			this.propertyType = propertyType;
			this.className = className;
			this.toolbarManager = tbm;
		}

		/// <summary>
		/// Identity ignores the value, property type and class name. Two ToolProperty records for
		/// the same tool and property are equal even with different values. Any other argument,
		/// null included, falls back to object.Equals, which compares references.
		/// </summary>
		public override bool Equals(object obj)
		{
			if ((obj != null) && (obj is UsageRecord))
			{
				UsageRecord other = obj as UsageRecord;
				return ((other.propertyName == this.propertyName) && (other.recordType == this.recordType) && (other.objectName == this.objectName));
			}
			return base.Equals(obj);
		}


		/// <summary>
		/// Hashes the same three fields Equals compares, so equal records hash alike.
		/// </summary>
		public override int GetHashCode()
		{
			// Throws when propertyName is null. OwnerBarProperty records never set objectName,
			// so a null objectName hashes as 0.
			return ((((this.objectName != null) ? this.objectName.GetHashCode() : 0) ^ this.propertyName.GetHashCode()) ^ this.recordType.GetHashCode());
		}


		/// <summary>
		/// Reads the identifying attributes first, so the value switch can use propertyType,
		/// recordType, className, propertyName and objectName. The value's attribute layout depends
		/// on propertyType. Kinds with no case leave propertyValue as it was.
		/// </summary>
		internal void LoadFromXml(XmlElement element)
		{
			int temp = 0;
			ImageSerializer.XmlAttributeHelper.TryGetInt(element, "RecordType", ref temp);
			this.recordType = (ToolbarSizeMode) temp;
			// Reset so the second read starts from 0 rather than from the record type just read.
			temp = 0;
			ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyType", ref temp);
			this.propertyType = (ToolbarFeature) temp;
			ImageSerializer.XmlAttributeHelper.TryGetString(element, "ObjectName", ref this.objectName);
			ImageSerializer.XmlAttributeHelper.TryGetString(element, "PropertyName", ref this.propertyName);
			ImageSerializer.XmlAttributeHelper.TryGetString(element, "ClassName", ref this.className);
			switch (this.propertyType)
			{
				case ToolbarFeature.generic:
				case ToolbarFeature.text:
				case ToolbarFeature.key:
				{
					string text = string.Empty;
					ImageSerializer.XmlAttributeHelper.TryGetString(element, "PropertyValue", ref text);
					this.propertyValue = text;
					return;
				}
				case ToolbarFeature.logical:
				{
					bool boolValue = false;
					ImageSerializer.XmlAttributeHelper.TryGetBool(element, "PropertyValue", ref boolValue);
					this.propertyValue = boolValue;
					return;
				}
				case ToolbarFeature.dot_net_object:
				{
					temp = 0;
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValue", ref temp);
					// Colour is stored as one signed ARGB integer, for example -16777216 for
					// opaque black. FromArgb returns an unnamed colour, so it does not compare
					// equal to the named Color.Black.
					this.propertyValue = Color.FromArgb(temp);
					return;
				}
				case ToolbarFeature.font:
				{
					Font font = null;
					// Font details are read from several attributes on the element itself, the
					// counterpart of SetFontAttributes in SaveToXml.
					ImageSerializer.XmlAttributeHelper.TryGetFont(element, ref font);
					this.propertyValue = font;
					return;
				}
				case ToolbarFeature.image:
				{
					string imageText = string.Empty;
					ImageSerializer.XmlAttributeHelper.TryGetString(element, "PropertyValue", ref imageText);
					// Turns the text written by EncodeImageHex in SaveToXml back into an image.
					this.propertyValue = ImageSerializer.LoadTransparentImage(imageText);
					return;
				}
				case ToolbarFeature.size:
				{
					int width = 0;
					int height = 0;
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValueWidth", ref width);
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValueHeight", ref height);
					// Width and height live in two separate attributes, not in PropertyValue.
					this.propertyValue = new Size(width, height);
					return;
				}
				case ToolbarFeature.point:
				{
					int x = 0;
					int y = 0;
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValueX", ref x);
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValueY", ref y);
					this.propertyValue = new Point(x, y);
					return;
				}
				case ToolbarFeature.numerical:
				{
					temp = 0;
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValue", ref temp);
					this.propertyValue = temp;
					return;
				}
				case ToolbarFeature.toolwindow:
				{
					// The tool window restores its own layout from this same element, so the
					// record keeps no value. A name with no matching window is skipped.
					ToolWindow window = this.toolbarManager.ToolWindows[this.objectName];
					if (window != null)
					{
						window.LoadLayoutXml(element, true);
					}
					return;
				}
				// Enum values are stored as integers. For the four property-record kinds, the
				// integer is formatted to its member name and parsed back as the target property's
				// enum type. For example, a stored 2 becomes the member with value 2. An integer
				// that names no member, or any other record kind, stays a boxed int.
				case ToolbarFeature.enum1:
				{
					temp = 0;
					ImageSerializer.XmlAttributeHelper.TryGetInt(element, "PropertyValue", ref temp);
					this.propertyValue = temp;
					PropertyInfo info = null;
					object formatted = null;
					switch (this.recordType)
					{
						case ToolbarSizeMode.BandProperty:
						case ToolbarSizeMode.ToolProperty:
						case ToolbarSizeMode.ToolWindowProperty:
						case ToolbarSizeMode.OwnerBarProperty:
							// Type.GetType finds types outside the calling assembly and mscorlib
							// only when className is assembly-qualified.
							info = Type.GetType(this.className).GetProperty(this.propertyName);
							break;
					}
					if (info != null)
					{
						if (Enum.IsDefined(info.PropertyType, (int) this.propertyValue))
						{
							formatted = Enum.Format(info.PropertyType, (int) this.propertyValue, "G");
							this.propertyValue = Enum.Parse(info.PropertyType, formatted.ToString(), false);
						}
					}
					return;
				}
				// Collection kinds carry no value in XML.
				case ToolbarFeature.ToolWindowCollection:
				case ToolbarFeature.StringCollection:
					return;
			}
		}


		/// <summary>
		/// Reads 16-bit tags, each followed by its payload, until the 4095 end tag. Tags may come
		/// in any order, but the value tag 2052 is decoded using propertyType, plus className,
		/// propertyName and objectName for enums and tool windows. Those tags must therefore
		/// precede 2052, which is the order WriteBinary uses.
		/// </summary>
		internal void ReadBinary(BinaryReader binReader)
		{
			for (short record = binReader.ReadInt16(); record != 4095; record = binReader.ReadInt16())
			{
				switch (record)
				{
					case 2049:
					{
						this.recordType = (ToolbarSizeMode) binReader.ReadInt32();
						break;
					}
					case 2050:
					{
						this.propertyType = (ToolbarFeature) binReader.ReadInt32();
						break;
					}
					case 2051:
					{
						this.propertyName = binReader.ReadString();
						break;
					}
					case 2052:
					{
						int intValue;
						switch (this.propertyType)
						{
							case ToolbarFeature.generic:
							case ToolbarFeature.text:
							case ToolbarFeature.key:
								// BinaryReader strings carry a 7-bit-encoded length prefix,
								// matching BinaryWriter.Write(string).
								this.propertyValue = binReader.ReadString();
								break;

							case ToolbarFeature.logical:
								this.propertyValue = binReader.ReadBoolean();
								break;

							case ToolbarFeature.dot_net_object:
								intValue = binReader.ReadInt32();
								this.propertyValue = Color.FromArgb(intValue);
								break;

							case ToolbarFeature.font:
							{
								// The name, size, style and unit come in the same order
								// WriteBinary writes them.
								string fontName = binReader.ReadString();
								float fontSize = binReader.ReadSingle();
								FontStyle fontStyle = (FontStyle) binReader.ReadInt32();
								GraphicsUnit fontUnit = (GraphicsUnit) binReader.ReadInt32();
								this.propertyValue = new Font(fontName, fontSize, fontStyle, fontUnit);
								break;
							}
							case ToolbarFeature.image:
							{
								// A byte count precedes the PNG bytes written by WriteBinary. The
								// MemoryStream is not disposed here, because GDI+ needs the stream
								// behind Image.FromStream for the image's lifetime.
								int length = binReader.ReadInt32();
								byte[] data = binReader.ReadBytes(length);
								this.propertyValue = Image.FromStream(new MemoryStream(data));
								break;
							}
							case ToolbarFeature.numerical:
								this.propertyValue = binReader.ReadInt32();
								break;

							case ToolbarFeature.size:
							{
								int width = binReader.ReadInt32();
								int height = binReader.ReadInt32();
								this.propertyValue = new Size(width, height);
								break;
							}
							case ToolbarFeature.point:
							{
								int x = binReader.ReadInt32();
								int y = binReader.ReadInt32();
								this.propertyValue = new Point(x, y);
								break;
							}
							case ToolbarFeature.toolwindow:
							{
								// The lookup uses objectName, which tag 2053 delivers before 2052.
								// The window then reads its own layout data straight from the
								// stream.
								ToolWindow window = this.toolbarManager.ToolWindows[this.objectName];
								if (window != null)
								{
									window.LoadLayoutBinary(binReader, true);
								}
								break;
							}
							case ToolbarFeature.enum1:
							{
								// Same integer-to-enum conversion as in LoadFromXml, using the
								// className and propertyName already read.
								intValue = binReader.ReadInt32();
								this.propertyValue = intValue;
								PropertyInfo info = null;
								object formatted = null;
								switch (this.recordType)
								{
									case ToolbarSizeMode.BandProperty:
									case ToolbarSizeMode.ToolProperty:
									case ToolbarSizeMode.ToolWindowProperty:
									case ToolbarSizeMode.OwnerBarProperty:
										info = Type.GetType(this.className).GetProperty(this.propertyName);
										break;
								}
								if ((info != null) && Enum.IsDefined(info.PropertyType, (int) this.propertyValue))
								{
									formatted = Enum.Format(info.PropertyType, (int) this.propertyValue, "G");
									this.propertyValue = Enum.Parse(info.PropertyType, formatted.ToString(), false);
								}
								break;
							}
						}
						break;
					}
					case 2053:
					{
						this.objectName = binReader.ReadString();
						break;
					}
					case 2054:
					{
						this.className = binReader.ReadString();
						break;
					}
				}
			}
		}


		/// <summary>
		/// Writes the identifying attributes for this record kind, then the value attributes for
		/// its property type. OwnerBarProperty omits ObjectName. StringCollection omits
		/// PropertyName. ToolWindowItem, ToolCollection and BandCollection omit ClassName. Record
		/// kinds without a case write no identifying attributes.
		/// </summary>
		internal void SaveToXml(XmlElement element, XmlDocument layoutDoc)
		{
			switch (this.recordType)
			{
				case ToolbarSizeMode.OwnerBarProperty:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ClassName", this.className);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.BandProperty:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ClassName", this.className);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.StringCollection:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ClassName", this.className);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolWindowItem:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolCollection:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolProperty:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ClassName", this.className);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.BandCollection:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolWindowProperty:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ClassName", this.className);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolWindowCollection:
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ObjectName", this.objectName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyName", this.propertyName);
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "ClassName", this.className);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "RecordType", (int) this.recordType);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyType", (int) this.propertyType);
					break;
			}

			// When the value's runtime type does not match propertyType, break leaves the switch
			// and no PropertyValue attribute is written.
			switch (this.propertyType)
			{
				case ToolbarFeature.generic:
				case ToolbarFeature.text:
				case ToolbarFeature.key:
					if (!(this.propertyValue is string))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyValue", this.propertyValue as string);
					return;

				case ToolbarFeature.logical:
					if (!(this.propertyValue is bool))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetBoolAttribute(element, "PropertyValue", (bool) this.propertyValue);
					return;

				case ToolbarFeature.dot_net_object:
					if (!(this.propertyValue is Color))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetColorAttribute(element, "PropertyValue", (Color) this.propertyValue);
					return;

				case ToolbarFeature.font:
					if (!(this.propertyValue is Font))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetFontAttributes(element, (Font) this.propertyValue);
					return;

				case ToolbarFeature.image:
					if (!(this.propertyValue is Image))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetStringAttribute(element, "PropertyValue", ImageSerializer.EncodeImageHex((Image) this.propertyValue));
					return;

				case ToolbarFeature.size:
					if (!(this.propertyValue is Size))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyValueWidth", ((Size) this.propertyValue).Width);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyValueHeight", ((Size) this.propertyValue).Height);
					return;

				case ToolbarFeature.point:
					if (!(this.propertyValue is Point))
					{
						break;
					}
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyValueX", ((Point) this.propertyValue).X);
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyValueY", ((Point) this.propertyValue).Y);
					return;

				case ToolbarFeature.numerical:
				case ToolbarFeature.enum1:
					// Numbers and enum values are unboxed straight to int. A boxed enum unboxes
					// this way only when its underlying type is int.
					ImageSerializer.XmlAttributeHelper.SetIntAttribute(element, "PropertyValue", (int) this.propertyValue);
					return;

				case ToolbarFeature.toolwindow:
					// The window's dock layout is resolved before it writes its own layout into
					// the element.
					this.toolbarManager.ToolWindows[this.objectName].ResolveDockLayout();
					this.toolbarManager.ToolWindows[this.objectName].SaveLayoutXml(element, layoutDoc, true);
					return;

				case ToolbarFeature.ToolWindowCollection:
				case ToolbarFeature.StringCollection:
					return;
			}
		}


		/// <summary>
		/// Writes tag-and-payload pairs with the identifying fields first: 2053 object name, 2051
		/// property name, 2054 class name, 2049 record kind and 2050 property type, chosen per kind
		/// as in SaveToXml. The value follows under 2052. The caller writes the 4095 end tag after
		/// this method.
		/// </summary>
		internal void WriteBinary(BinaryWriter binWriter)
		{
			switch (this.recordType)
			{
				case ToolbarSizeMode.OwnerBarProperty:
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2054);
					binWriter.Write(this.className);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.BandProperty:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2054);
					binWriter.Write(this.className);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.StringCollection:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2054);
					binWriter.Write(this.className);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolWindowItem:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolCollection:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolProperty:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2054);
					binWriter.Write(this.className);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.BandCollection:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;

				case ToolbarSizeMode.ToolWindowProperty:
				// Both tool-window kinds write the same full set of fields.
				case ToolbarSizeMode.ToolWindowCollection:
					binWriter.Write((short) 2053);
					binWriter.Write(this.objectName);
					binWriter.Write((short) 2051);
					binWriter.Write(this.propertyName);
					binWriter.Write((short) 2054);
					binWriter.Write(this.className);
					binWriter.Write((short) 2049);
					binWriter.Write((int) this.recordType);
					binWriter.Write((short) 2050);
					binWriter.Write((int) this.propertyType);
					break;
			}

			switch (this.propertyType)
			{
				case ToolbarFeature.generic:
				case ToolbarFeature.text:
				case ToolbarFeature.key:
					// A mismatched value type writes no 2052 tag, so ReadBinary leaves
					// propertyValue null on the new record.
					if (!(this.propertyValue is string))
					{
						break;
					}
					binWriter.Write((short) 2052);
					binWriter.Write(this.propertyValue as string);
					return;

				case ToolbarFeature.logical:
					if (!(this.propertyValue is bool))
					{
						break;
					}
					binWriter.Write((short) 2052);
					binWriter.Write((bool) this.propertyValue);
					return;

				case ToolbarFeature.dot_net_object:
					if (!(this.propertyValue is Color))
					{
						break;
					}
					binWriter.Write((short) 2052);
					// Colour travels as the 32-bit ARGB integer from ToArgb.
					binWriter.Write(((Color) this.propertyValue).ToArgb());
					return;

				case ToolbarFeature.font:
				{
					if (!(this.propertyValue is Font))
					{
						break;
					}
					binWriter.Write((short) 2052);
					Font font = (Font) this.propertyValue;
					// The size is in the font's own unit, which is written next, so ReadBinary
					// rebuilds the same font.
					binWriter.Write(font.Name);
					binWriter.Write(font.Size);
					binWriter.Write((int) font.Style);
					binWriter.Write((int) font.Unit);
					return;
				}
				case ToolbarFeature.image:
				{
					if (!(this.propertyValue is Image))
					{
						break;
					}
					binWriter.Write((short) 2052);
					using (MemoryStream stream = new MemoryStream())
					{
						((Image) this.propertyValue).Save(stream, ImageFormat.Png);
						byte[] data = stream.ToArray();
						binWriter.Write(data.Length);
						binWriter.Write(data);
					}
					return;
				}
				case ToolbarFeature.numerical:
				case ToolbarFeature.enum1:
					binWriter.Write((short) 2052);
					binWriter.Write((int) this.propertyValue);
					return;

				case ToolbarFeature.size:
					binWriter.Write((short) 2052);
					// Width then height, read back in that order.
					binWriter.Write(((Size) this.propertyValue).Width);
					binWriter.Write(((Size) this.propertyValue).Height);
					return;

				case ToolbarFeature.point:
					binWriter.Write((short) 2052);
					binWriter.Write(((Point) this.propertyValue).X);
					binWriter.Write(((Point) this.propertyValue).Y);
					return;

				case ToolbarFeature.toolwindow:
					// Layout is resolved before the tag. The window then writes its layout
					// directly after 2052, where ReadBinary hands the stream to LoadLayoutBinary.
					this.toolbarManager.ToolWindows[this.objectName].ResolveDockLayout();
					binWriter.Write((short) 2052);
					this.toolbarManager.ToolWindows[this.objectName].SaveLayoutBinary(binWriter, true);
					return;

				case ToolbarFeature.ToolWindowCollection:
				case ToolbarFeature.StringCollection:
					return;
			}
		}


		/// <summary>
		/// Replays the record onto the given manager by record kind. Property records set a named
		/// property by reflection on the manager, a tool, a band or a tool window. Collection
		/// records move or create tools and bands. A null manager ends the call at once, and so do
		/// most lookups by name that find nothing.
		/// </summary>
		internal void ApplyTo(UiToolbarManager activeBar)
		{
			switch (this.recordType)
			{
				case ToolbarSizeMode.OwnerBarProperty:
					if (activeBar != null)
					{
						// propertyName names a property of the manager itself.
						activeBar.GetType().GetProperty(this.propertyName).SetValue(activeBar, this.propertyValue, null);
					}
					return;

				case ToolbarSizeMode.ToolProperty:
				{
					if (activeBar == null)
					{
						return;
					}
					Tool tool = activeBar.Bands.FindTool(this.objectName);
					if (tool == null)
					{
						return;
					}
					if (this.propertyType == ToolbarFeature.key)
					{
						// For key records the value is a command name. The tool gets the command
						// registered under that name in Commands, and no property is set by
						// reflection.
						tool.Command = activeBar.Commands[(string) this.propertyValue];
						return;
					}
					tool.GetType().GetProperty(this.propertyName).SetValue(tool, this.propertyValue, null);
					return;
				}
				case ToolbarSizeMode.BandProperty:
				{
					if (activeBar == null)
					{
						return;
					}
					Band band = activeBar.Bands.FindBandByName(this.objectName);
					if (band == null)
					{
						return;
					}
					// Bands and tool windows skip a property their type lacks. The tool and
					// manager branches do not check first.
					PropertyInfo info = band.GetType().GetProperty(this.propertyName);
					if (info != null)
					{
						info.SetValue(band, this.propertyValue, null);
					}
					return;
				}
				case ToolbarSizeMode.ToolWindowProperty:
				{
					if (activeBar == null)
					{
						return;
					}
					ToolWindow toolWindow = activeBar.ToolWindows[this.objectName];
					if (toolWindow == null)
					{
						return;
					}
					PropertyInfo windowInfo = toolWindow.GetType().GetProperty(this.propertyName);
					if (windowInfo != null)
					{
						windowInfo.SetValue(toolWindow, this.propertyValue, null);
					}
					return;
				}
				case ToolbarSizeMode.ToolWindowCollection:
				{
					if (activeBar == null)
					{
						return;
					}
					ToolWindow collectionWindow = activeBar.ToolWindows[this.objectName];
					if (collectionWindow == null)
					{
						return;
					}
					// This kind carries no value. The window is only marked for a new layout and
					// redrawn.
					collectionWindow.MarkLayoutDirty();
					collectionWindow.Refresh();
					return;
				}
				case ToolbarSizeMode.ToolCollection:
				{
					if (activeBar == null)
					{
						return;
					}
					Tool tool = activeBar.Bands.FindTool(this.objectName);
					if (tool == null)
					{
						return;
					}
					// Removing the tool first means the insert leaves it in one band only. If no
					// band matches propertyName, the tool ends up in none.
					if (((tool.ParentBand != null) && tool.ParentBand.Tools.Contains(tool)))
					{
						tool.ParentBand.Tools.Remove(tool);
					}
					Band targetBand = activeBar.Bands.FindBandByName(this.propertyName);
					if (targetBand == null)
					{
						return;
					}
					// propertyValue is the position in the target band's Tools list, so 0 puts the
					// tool first.
					int index = (int) this.propertyValue;
					targetBand.Tools.Insert(index, tool);
					return;
				}
				case ToolbarSizeMode.StringCollection:
				{
					if (activeBar == null)
					{
						return;
					}
					// objectName is a band name, and propertyValue is the type name used to create
					// the band when it is missing. className names a tool whose sub-band takes
					// this band.
					Band band = activeBar.Bands.FindBandByName(this.objectName);
					if (band == null)
					{
						Type type = Type.GetType(this.propertyValue.ToString());
						if (type == null)
						{
							return;
						}
						ConstructorInfo constructor = type.GetConstructor(new Type[0]);
						if (constructor == null)
						{
							return;
						}
						object instance = constructor.Invoke(new object[0]);
						if (!(instance is Band))
						{
							return;
						}
						band = instance as Band;
						activeBar.Bands.Add(band);
						// The name is set after the band joins Bands.
						band.Name = this.objectName;
					}
					if (((this.className != null) && (this.className.Length > 0)))
					{
						Tool ownerTool = activeBar.Bands.FindTool(this.className);
						if (((ownerTool != null) && (ownerTool.SubBand != null)))
						{
							// The as-cast gives null for a band that is not a DockableBand, and
							// that null is assigned as the clone.
							ownerTool.SubBand.ClonedBand = band as DockableBand;
							ownerTool.SubBand.Detach();
						}
					}
					return;
				}
				case ToolbarSizeMode.ToolWindowItem:
				{
					if (activeBar == null)
					{
						return;
					}
					// objectName names the tool, propertyValue its type name for creation, and
					// propertyName the band it joins.
					Tool tool = activeBar.Bands.FindTool(this.objectName);
					if (tool == null)
					{
						Type toolType = Type.GetType(this.propertyValue.ToString());
						if (toolType == null)
						{
							return;
						}
						ConstructorInfo toolConstructor = toolType.GetConstructor(new Type[0]);
						if (toolConstructor == null)
						{
							return;
						}
						object toolInstance = toolConstructor.Invoke(new object[0]);
						if (!(toolInstance is Tool))
						{
							return;
						}
						tool = toolInstance as Tool;
						Band targetBand = activeBar.Bands.FindBandByName(this.propertyName);
						if (targetBand != null)
						{
							targetBand.Tools.Add(tool);
						}
						// If no band matched, the new tool is named but belongs to no band.
						tool.Name = this.objectName;
					}
					return;
				}
			}
		}


		/// <summary>
		/// Chooses the stored fields in both writers and the branch taken in ApplyTo.
		/// </summary>
		private ToolbarSizeMode recordType;
		/// <summary>
		/// Chooses how propertyValue is typed, encoded and decoded.
		/// </summary>
		private ToolbarFeature propertyType;
		private string propertyName;
		/// <summary>
		/// Boxed value. Its runtime type must match propertyType for either writer to store it.
		/// </summary>
		private object propertyValue;
		/// <summary>
		/// Type name used to resolve enum properties. StringCollection records store a tool name
		/// here instead.
		/// </summary>
		private string className;
		private string objectName;
		/// <summary>
		/// Used only for tool-window lookups while loading and saving. ApplyTo works on its
		/// argument instead.
		/// </summary>
		private UiToolbarManager toolbarManager;
	}
}
