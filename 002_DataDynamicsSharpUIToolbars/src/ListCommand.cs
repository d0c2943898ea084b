/*
 * Defines a Command that holds display settings and an item list for a ListTool. Create copies
 * those settings onto a new or reused ListTool. LoadXml and SaveXml store the settings as XML
 * attributes, with the items in a ListItems child element. Load and Save use a binary stream of
 * short tags and values that ends with TSERL_EOF. Each of these four methods handles the base
 * class data first.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Xml;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel.Design;
using System.Drawing.Design;

namespace DataDynamics.SharpUI.Toolbars
{
	#region Class ListCommand

	/// <summary>
	/// Use this <see cref="Command"/> to design a <see cref="ListTool"/> which is a MRU
	/// tool array which causes the most recent command to be invoked again.
	/// </summary>
	[DefaultProperty("Items")]
	public class ListCommand:Command
	{
		/// <summary>
		/// Sentinel tag in the binary format that ends each item, the item list and the whole tag
		/// stream.
		/// </summary>
		private const short TSERL_EOF = 4095;

		private ListToolDisplayTypes displayAs;
		private ListItemCollection items;
		private bool displayItemNumbers=true;
		private int maxDisplayItems=4;
		private bool grouped=false;
		private bool showMruTool=false;
		private bool isCreating=false;

		#region Constructors

		/// <summary>
		/// Default constructor;
		/// </summary>
		public ListCommand()
		{
			items = new ListItemCollection();
		}

		#endregion

		#region Methods

		protected internal override Tool Create(Tool tool)
		{
			// Setting tool.Command below may call back into Create. While the flag is set, that
			// reentrant call just returns the tool it was given.
			if(isCreating)
			{
				// prevent StackOverflowException - prevent infinite recursion
				return tool;
			}
			isCreating=true;
			// The given tool is reused only if it is already a ListTool. A null tool or one of
			// another type is replaced by a new ListTool, so callers must use the returned value.
			ListTool lt=(tool==null) || !(tool is ListTool) ? new ListTool() : (ListTool) tool;
			// The tool's items are cleared and not refilled, because Create copies only settings
			// and not this command's Items.
			lt.Items.Clear();
			lt.DisplayItemNumbers=DisplayItemNumbers;
			lt.Grouped=Grouped;
			lt.ShowMruTool=ShowMruTool;
			lt.DisplayAs=DisplayAs;
			lt.MaxDisplayItems=MaxDisplayItems;
			tool=lt;
			tool.Command=this;
			isCreating=false;
			return tool;
		}

		#endregion

		#region Properties


		/// <summary>
		/// Gets or sets whether to display a number next to each item. Default is <b>true</b>.
		/// </summary>
		[Localizable(true)]
		[DefaultValue(true)]
		[Description("Gets or sets whether to display a number next to each item.")]
		public bool DisplayItemNumbers
		{
			set
			{
				displayItemNumbers=value;
			}
			get
			{
				return displayItemNumbers;
			}
		}

		/// <summary>
		/// Gets the items associated to this ListCommand.
		/// </summary>
		[Localizable(true)]
		[Description("Gets the items associated to this ListCommand.")]
		[Editor(typeof(CollectionEditor),typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ListItemCollection Items
		{
			get
			{
				return items;
			}
		}

		/// <summary>
		/// Gets or sets the maximum number of ListItems to display.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets the maximum number of ListItems to display.")]
		[DefaultValue(4)]
		public int MaxDisplayItems
		{
			set
			{
				maxDisplayItems=value;
			}
			get
			{
				return maxDisplayItems;
			}
		}

		/// <summary>
		/// Gets or sets how the <see cref="ListTool"/> is displayed.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets how the ListTool is displayed")]
		[DefaultValue(ListToolDisplayTypes.Inline)]
		public ListToolDisplayTypes DisplayAs
		{
			set
			{
				displayAs=value;
			}
			get
			{
				return displayAs;
			}
		}

		/// <summary>
		/// Gets or sets whether the most recent tool array item is to be checked.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets whether the most recent tool array item is to be checked.")]
		[DefaultValue(false)]
		public bool Grouped
		{
			set
			{
				grouped=value;
			}
			get
			{
				return grouped;
			}
		}

		/// <summary>
		/// Gets or sets whether the most recent tool properties are displayed on the ListTool.
		/// </summary>
		[Localizable(true)]
		[Description("Gets or sets whether the most recent tool properties are displayed on the ListTool.")]
		[DefaultValue(false)]
		public bool ShowMruTool
		{
			set
			{
				showMruTool=value;
			}
			get
			{
				return showMruTool;
			}
		}

		#endregion

		#region OperationalTool Implementations
		
		
		internal override void LoadXml( XmlElement elm)
		{
			int n;
			XmlNode node;
			XmlNode node1;
			ListItem li;

			base.LoadXml ( elm );

			// Each missing attribute falls back to the same default as its field initializer
			// rather than keeping the current value.
			if ( !ImageSerializer.XmlAttributeHelper.TryGetBool ( elm, "DisplayItemNumbers", ref displayItemNumbers ) )
				displayItemNumbers = true;

			if ( !ImageSerializer.XmlAttributeHelper.TryGetBool ( elm, "Grouped", ref grouped ) )
				grouped = false;

			if ( !ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "ShowMruTool", ref showMruTool ))
				showMruTool = false;

			if ( !ImageSerializer.XmlAttributeHelper.TryGetInt ( elm, "MaxDisplayItems", ref maxDisplayItems ) )
				maxDisplayItems = 4;

			// DisplayType has no fallback, so when it is absent displayAs keeps whatever value it
			// already had.
			int displayType = 0;
			if ( ImageSerializer.XmlAttributeHelper.TryGetInt ( elm, "DisplayType", ref displayType) )
				displayAs = (ListToolDisplayTypes) displayType;

			// Read list items
			items.Clear();
			n = elm.ChildNodes.Count;
			for ( int i=0;i<n;i++ )
			{
				node = elm.ChildNodes[i];
				if ( node.NodeType != XmlNodeType.Element )
					continue;

				// Only element children named ListItems are read. Each element inside becomes one
				// ListItem, added in document order, while text and comment nodes are skipped.
				if ( node.Name == "ListItems" )
				{
					int s = node.ChildNodes.Count;
					for ( int j=0;j<s;j++ )
					{
						node1 = node.ChildNodes[j];
						if ( node1 == null || node1.NodeType != XmlNodeType.Element )
							continue;
						li = new ListItem();
						li.LoadXml ( (XmlElement) node1 );
						items.Add ( li );
					}
				}
				
			}
		}

		/// <summary>
		/// The binary layout is the base data followed by tag/value pairs up to TSERL_EOF. Tag
		/// 0xA19 opens the item list, in which each item is a run of member tags ended by
		/// TSERL_EOF, and one more TSERL_EOF closes the list. For example, two text-only items are
		/// written as A19 901 "a" EOF 901 "b" EOF EOF, and a final EOF then ends this loop.
		/// </summary>
		internal override void Load( BinaryReader brIn)
		{
			short tag;
			int n;
			base.Load ( brIn );

			// Clearing first means a load replaces the items instead of appending to them.
			items.Clear();
			while ((tag=brIn.ReadInt16() ) != TSERL_EOF )
			{
				ListItem li;
				BinaryFormatter bf;
				switch(tag)
				{
				case 0x114:
					displayItemNumbers=brIn.ReadBoolean();
					break;
				
				case 0x10E:
					maxDisplayItems=brIn.ReadInt32();
					break;

				case 0x113:
					grouped=brIn.ReadBoolean();
					break;

				case 0x614:
					showMruTool=brIn.ReadBoolean();
					break;

				case 0x115:
					displayAs = (ListToolDisplayTypes) brIn.ReadInt32();
					break;

					// Read Items
				case 0xA19:
					
					// n now holds the first member tag of the next item, or TSERL_EOF if the list
					// is empty.
					n=brIn.ReadInt16();
					bf = new BinaryFormatter();
					// The binder limits image deserialization to Bitmap and Metafile and throws
					// for any other type.
					bf.Binder = new ImageOnlyBinder();
					while ( n != TSERL_EOF )
					{
						li = new ListItem();
						
						// read text and bitmap members
						while ( n != TSERL_EOF )
						{
							switch ( n )
							{
								case 0x901:
									li.Text = brIn.ReadString();
									break;

								case 0x902:
									li.Image=(Image) bf.Deserialize(brIn.BaseStream);									
									break;
							}
							// The next member tag is read after every member, and TSERL_EOF ends
							// the current item.
							n=brIn.ReadInt16();
						}
						items.Add(li);
						// After an item ends, this tag either starts another item or is the EOF
						// that closes the list.
						n=brIn.ReadInt16();
					}
					bf=null;
					break;
			}
		}
		}

		/// <summary>
		/// Mirrors LoadXml by using the same attribute names and writing one ListItem child per
		/// item inside ListItems.
		/// </summary>
		internal override void SaveXml( XmlElement elm, XmlDocument layoutDoc )
		{
			base.SaveXml ( elm, layoutDoc );

			ImageSerializer.XmlAttributeHelper.SetBoolAttribute ( elm, "DisplayItemNumbers", displayItemNumbers );
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute ( elm, "Grouped",grouped );
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute ( elm, "ShowMruTool",showMruTool );
			ImageSerializer.XmlAttributeHelper.SetIntAttribute ( elm, "MaxDisplayItems",maxDisplayItems );
			ImageSerializer.XmlAttributeHelper.SetIntAttribute ( elm, "DisplayType", (int) displayAs );

			int n = items.Count;
			XmlElement lviElm,itemElm;

			// With no items, no ListItems element is written, and LoadXml then leaves the item
			// list empty.
			if ( n > 0 )
			{
				lviElm = layoutDoc.CreateElement ( "ListItems" );
				elm.AppendChild(lviElm);
				for( int i=0;i<n;i++ )
				{
					itemElm = layoutDoc.CreateElement ( "ListItem" );
					items[i].SaveXml ( itemElm, layoutDoc );
					lviElm.AppendChild ( itemElm );
				}
			}
		}

		/// <summary>
		/// Writes tags in a fixed order that Load reads by tag value, so the order of the settings
		/// does not matter to Load.
		/// </summary>
		internal override void Save( BinaryWriter bwOut )
		{
			base.Save ( bwOut );

			bwOut.Write((short)0x114);
			bwOut.Write(displayItemNumbers);
			bwOut.Write((short)0x10E);
			bwOut.Write(maxDisplayItems);
			bwOut.Write((short)0x113);
			bwOut.Write(grouped);
			bwOut.Write((short)0x614);
			bwOut.Write(showMruTool);
			bwOut.Write((short)0x115);
			bwOut.Write((int)displayAs);

			int n = items.Count;
			int i=0;
			BinaryFormatter bf = new BinaryFormatter();
			// With no items, the whole 0xA19 block is left out and only the final EOF follows the
			// settings.
			if ( n > 0 )
			{
				bwOut.Write((short)0xA19);
				for( i=0;i<n;i++ )
				{
					// Text is always written, but tag 0x902 is written only when there is an
					// image, so Load leaves Image unset for items without one.
					bwOut.Write((short)0x901);
					bwOut.Write(items[i].Text);

					Image img = items[i].Image;
					if ( img != null )
					{
						bwOut.Write((short)0x902);
					
						bf.Serialize ( bwOut.BaseStream, img );
					}

					bwOut.Write(TSERL_EOF);
				}
				
				// Closes the item list, one level above the per-item EOF.
				bwOut.Write (TSERL_EOF);
			}
			bf=null;

			// Ends the tag stream read by Load's outer loop.
			bwOut.Write( TSERL_EOF );
		}

		#endregion

		private sealed class ImageOnlyBinder : SerializationBinder
		{
			public override Type BindToType( string assemblyName, string typeName )
			{
				// Types are matched by full name only, and assemblyName is ignored.
				if ( typeName == typeof(Bitmap).FullName )
					return typeof(Bitmap);
				if ( typeName == typeof(Metafile).FullName )
					return typeof(Metafile);
				throw new SerializationException( "Unexpected type in list item image: " + typeName );
			}
		}
		
	}

	#endregion
}
