/*
 * Holds the settings of an edit or combo box toolbar command and the strings of its drop-down
 * list. Create copies those settings onto an EditTool, and the command can be read and written
 * either as XML attributes or as a tagged binary stream. Each of the four serializers calls the
 * base class first, so these fields come after whatever the base reads or writes, and Save and
 * Load must keep the same order. The property setters only store values, so a tool picks them up
 * only when Create runs.
 */
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

namespace DataDynamics.SharpUI.Toolbars
{
    [DefaultProperty("Items")]
    public class EditCommand : Command
    {
        /// <summary>
        /// Tags that come before each value in the binary stream. Load switches on them, so each
        /// one must stay distinct and match what Save writes.
        /// </summary>
        private const short SelectedIndexId = 272;
        private const short MaxItemsId = 270;
        private const short ListWidthId = 274;
        private const short SortedId = 273;
        private const short ShowDropdownArrowId = 271;
        private const short ReadOnlyId = 269;
        private const short ItemsId = 2584;
        private const short TextId = 2049;
        /// <summary>
        /// Closes a tag table. One item's fields, the item list and the whole command's table each
        /// end with it.
        /// </summary>
        private const short TableEnd = 4095;

        private bool _showDropdownArrow=true;
        private ComboListCollection _items = new ComboListCollection();
        private int _listWidth = -1;
        private int _maxDisplayItems = 10;
        private int _selectedIndex=-1;
        private bool _readOnly = false;
        private bool _sorted = false;
        
        /// <summary>
        /// Guards Create against a nested call. While it is set, Create returns the tool it was
        /// given without changing it.
        /// </summary>
        private bool m_EditCommandCreating = false;  

        public EditCommand()
        {   
        }

        /// <summary>
        /// Builds or updates the tool shown for this command and copies the stored settings onto
        /// it.
        /// </summary>
        protected internal override Tool Create(Tool tool)
        {
          if(m_EditCommandCreating)
            return tool;
          
            m_EditCommandCreating = true;
            
            EditTool t = null;
            // The given tool is reused only when it is already an EditTool. A null tool or any
            // other tool type is replaced by a new EditTool, so callers must use the returned
            // tool.
            if(tool == null || !(tool is EditTool))
                t = new EditTool();
            else
                t = tool as EditTool;

            t.DropDownWidth = _listWidth;
            t.MaxDropDownItems = _maxDisplayItems;
            t.ReadOnly = _readOnly;
            t.SelectedIndex = _selectedIndex;
            t.ShowDropdownArrow = _showDropdownArrow;
            t.Sorted = _sorted;
            
            tool = t;
            // The guard is still set at this point, so if assigning Command leads back into
            // Create, that call returns without rebuilding the tool.
            tool.Command = this;

            m_EditCommandCreating = false;
            return tool;
        }


		/// <summary>
		/// Gets or sets whether the dropdown arrow is shown(Combobox) or not (Textbox).
		/// </summary>
		[LocalizableAttribute(true),
			DescriptionAttribute("Gets or sets whether the dropdown arrow is shown(Combobox) or not (Textbox)."),
            DefaultValue(true)]
		public bool ShowDropdownArrow
		{
			get
			{
				return _showDropdownArrow;
			}
			set
			{
				_showDropdownArrow = value;
			}
		}


		[LocalizableAttribute(true),
			DescriptionAttribute("Gets or sets if the text in the textbox can be modified."),
            DefaultValue(false)]
        public bool ReadOnly
        {
            get
            {
                return _readOnly;
            }
            set
            {
                _readOnly = value;
            }
        }


		[LocalizableAttribute(true),
			DescriptionAttribute("Gets or sets if the Items is sorted alphabetically."),
            DefaultValue(false)]
        public bool Sorted
        {
            get
            {
                return _sorted;
            }
            set
            {
                _sorted = value;
            }
        }

        /// <summary>
        /// Gets the list of items that are associated to the EditCommand.
        /// </summary>
        [LocalizableAttribute(true),
        DescriptionAttribute("Gets the list of items that are associated to the EditCommand."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")]
        public ComboListCollection Items
        {
            // There is no setter. Load and LoadXml clear this same collection in place instead of
            // replacing it, so references to it held elsewhere still see the loaded items.
            get
            {
                return _items;
            }
        }

        /// <summary>
		/// Gets or sets the width of the dropdown.  A width of -1 will size the dropdown to the size of the textbox.
		/// </summary>
		[LocalizableAttribute(true),
			DescriptionAttribute("Gets or sets the width of the dropdown.  A width of -1 will size the dropdown to the size of the textbox."),
		DefaultValue(-1)]
		public int ListWidth
		{
			get
			{
				return _listWidth;
			}
			set
			{
				_listWidth = value;
			}
		}

		/// <summary>
		/// Gets or sets the maximum number of items that are to be displayed in the dropdown.
		/// </summary>
		[LocalizableAttribute(true),
			DescriptionAttribute("Gets or sets the maximum number of items that are to be displayed in the dropdown."),
            DefaultValue(10)]
		public int MaxDisplayItems
		{
			get
			{
				return _maxDisplayItems;
			}
			set
			{
				_maxDisplayItems = value;
			}
		}

		/// <summary>
		/// Gets or sets what the index of the selected item.
		/// </summary>
		[LocalizableAttribute(true),
			DescriptionAttribute("Gets or sets what the index of the selected item."),
		DefaultValue(-1)]
		public int SelectedIndex
		{
			get
			{
				return _selectedIndex;
			}
			set
			{
				_selectedIndex = value;
			}
		}


        #region LoadXML/SaveXML

        internal override void LoadXml(XmlElement elm)
        {
            // Reads the settings from attributes on the command's element and the items from a
            // ComboItems child.
            base.LoadXml(elm);

            // Each TryGet call writes the field only when the attribute is found. When it is
            // missing, the fallback on the next line applies. A missing Sorted attribute gives
            // true and a missing ListWidth gives 200.
            if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Sorted", ref _sorted))
                _sorted = true;

            if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "ShowDropdownArrow", ref _showDropdownArrow))
                _showDropdownArrow = true;
            
            if(!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "ReadOnly", ref _readOnly))
                _readOnly = false;

            if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "SelectedIndex", ref _selectedIndex))
                _selectedIndex = -1;
            
			if(!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "MaxItems", ref _maxDisplayItems))
                _maxDisplayItems = 10;
            
			if(!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "ListWidth", ref _listWidth))
                _listWidth = 200;

            // The list is cleared first, so loading into an existing command replaces its items
            // rather than adding to them.
            _items.Clear();

            int nTotalNodes = elm.ChildNodes.Count;
            for(int i = 0; i < nTotalNodes; i++)
            {
                XmlNode node = elm.ChildNodes[i];
                
                if(node.NodeType != XmlNodeType.Element)
                    continue;

                // Items come only from children named ComboItems. Inside that element, each
                // element child that has a ComboText attribute adds one string, in document order.
                if(((XmlElement)node).Name == "ComboItems")
                {                   
                    int nTotalItems = node.ChildNodes.Count;
                    for(int j = 0; j < nTotalItems; j++)
                    {
                        XmlNode objNode = node.ChildNodes[j];

                        if(objNode == null || objNode.NodeType != XmlNodeType.Element)
                            continue;

                        string sData = string.Empty;
                        if(ImageSerializer.XmlAttributeHelper.TryGetString(objNode, "ComboText", ref sData))
                            _items.Add(sData);
                    }
                }
            }
        }


        /// <summary>
        /// Reads tag and value pairs after the base class's data until a TableEnd tag. The tags may
        /// come in any order, and a tag that is absent leaves its field unchanged, apart from the
        /// item list, which is always cleared.
        /// </summary>
        internal override void Load(BinaryReader brIn)
        {
            base.Load(brIn);
            _items.Clear();
            short nObjId = 0;

            for(;;)
            {
                nObjId = brIn.ReadInt16();
                if(nObjId == TableEnd)
                    break;

                switch(nObjId)
                {
                    case SelectedIndexId:
                        {
                            _selectedIndex = brIn.ReadInt32();
                        }
                        break;
                    case MaxItemsId:
                        {
                            _maxDisplayItems = brIn.ReadInt32();
                        }
                        break;
                    case ListWidthId:
                        {
                            _listWidth = brIn.ReadInt32();
                            break;
                        }
                    case SortedId:
                        {
                            _sorted = brIn.ReadBoolean();
                            break;
                        }
                    case ShowDropdownArrowId:
                        {
                            _showDropdownArrow = brIn.ReadBoolean();
                            break;
                        }
                    case ReadOnlyId:
                        {
                            _readOnly = brIn.ReadBoolean();
                            break;
                        }
                    case ItemsId:
                        {
                            // The first item's first tag is read before the loop. For two items
                            // "a" and "b", Save writes 2584, 2049 "a" 4095, 2049 "b" 4095, 4095,
                            // 4095. Here the 2049 starts the item loop, "a" is read and its 4095
                            // ends the inner loop. The next 2049 starts "b", and the 4095 after
                            // "b"'s table ends the outer loop. The final 4095 then stops the table
                            // loop above.
                            nObjId = brIn.ReadInt16();
                            while(nObjId != TableEnd)
                            {
                                // Each item's table may hold several tagged fields, but only
                                // TextId is read. An item whose table has no TextId is added as an
                                // empty string.
                                string sData = string.Empty;                                
                                while(nObjId != TableEnd)
                                {
                                    switch(nObjId)
                                    {
                                        case TextId:
                                            {
                                                sData = brIn.ReadString();
                                            }
                                            break;

                                    }
                                    nObjId = brIn.ReadInt16();
                                }
                                _items.Add(sData);
                                // Reads the tag after an item's TableEnd. Another TableEnd means
                                // the list is finished; anything else starts the next item's
                                // table.
                                nObjId = brIn.ReadInt16();
                            }
                        }
                        break;
                }
            }
        }


        /// <summary>
        /// Writes the settings as attributes on the command's element. The items go into ComboItem
        /// children of a ComboItems element, in list order.
        /// </summary>
        internal override void SaveXml(XmlElement elm, XmlDocument layoutDoc)
        {
            base.SaveXml(elm, layoutDoc);

            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Sorted", _sorted);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "ShowDropdownArrow", _showDropdownArrow);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "ReadOnly", _readOnly);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "SelectedIndex", _selectedIndex);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "MaxItems", _maxDisplayItems);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "ListWidth", _listWidth);

            int nTotalItems = _items.Count;
            // The ComboItems element is added only when there is at least one item. On load, its
            // absence leaves the cleared list empty.
            if(nTotalItems > 0)
            {
                XmlElement items = layoutDoc.CreateElement("ComboItems");
                elm.AppendChild(items);
                for(int i = 0; i < nTotalItems; i++)
                {
                    XmlElement item = layoutDoc.CreateElement("ComboItem");
                    ImageSerializer.XmlAttributeHelper.SetStringAttribute(item, "ComboText", _items[i]);
                    items.AppendChild(item);
                }
            }

        }


        /// <summary>
        /// Writes each setting as a tag followed by its value, in a fixed order after the base
        /// class's data. Load accepts the tags in any order but expects this same nesting of
        /// TableEnd markers.
        /// </summary>
        internal override void Save(BinaryWriter bwOut)
        {
            base.Save(bwOut);

            bwOut.Write(SelectedIndexId);
            bwOut.Write(_selectedIndex);

            bwOut.Write(MaxItemsId);
            bwOut.Write(_maxDisplayItems);

            bwOut.Write(ListWidthId);
            bwOut.Write(_listWidth);

            bwOut.Write(SortedId);
            bwOut.Write(_sorted);

            bwOut.Write(ShowDropdownArrowId);
            bwOut.Write(_showDropdownArrow);

            bwOut.Write(ReadOnlyId);
            bwOut.Write(_readOnly);

            int nTotalItems = _items.Count;
            int i = 0;
            // The item block is written only when there are items. Each item is one TextId field
            // closed by its own TableEnd, and a second TableEnd closes the list. With no items,
            // only the final TableEnd follows ReadOnly.
            if(nTotalItems > 0)
            {
                bwOut.Write(ItemsId);
                for(i = 0; i < nTotalItems; i++)
                {
                    bwOut.Write(TextId);
                    bwOut.Write(_items[i]);                    
                    bwOut.Write(TableEnd);
                }              
                bwOut.Write(TableEnd);
            }
            // Ends the command's table, which stops the read loop in Load.
            bwOut.Write(TableEnd);
        }

        #endregion
        
    }
}
