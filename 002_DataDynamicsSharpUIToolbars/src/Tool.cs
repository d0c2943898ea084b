namespace DataDynamics.SharpUI.Toolbars
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Xml;
	using System.IO;

	/// <summary>
	/// The tool objects are contained by Band objects.
	/// </summary>
	[RefreshProperties(RefreshProperties.All)]
	[System.ComponentModel.ToolboxItem(false)]
	[System.ComponentModel.DesignTimeVisible(false)]
	abstract public class Tool : System.ComponentModel.Component
	{
		#region Instance variables

		// Protected member
		protected PopupBand			subBandPopup				= null;

		// Private members
		private bool				useCommandText				= false;

		private string				textValue					= string.Empty;
		private string				currentText					= string.Empty;
		private string				toolName					= string.Empty;

		/// <summary>Size of this tool</summary>
		protected Size					cachedSize				= Size.Empty;

		// Constants used to draw separator and control width
		internal const int				TextPadding				= 6;
		internal const int				ItemHeight				= 22;
		internal const int				ItemHeightWithSeparator	= 23;

		// Tags used in the binary layout stream
		private const short				NameTag					= 262;
		private const short				TextTag					= 264;
		private const short				ImageTag				= 268;
		private const short				VisibleTag				= 517;
		private const short				FloatWrapRowTag			= 1538;
		private const short				DockWrapRowTag			= 1539;
		private const short				AdaptiveUICounterTag	= 1540;
		private const short				BeginGroupTag			= 1541;
		private const short				CaptionStyleTag			= 1542;
		private const short				MergeOrderTag			= 1543;
		private const short				MergeTypeTag			= 1544;
		private const short				SubBandTag				= 1545;
		private const short				CommandTag				= 1546;
		private const short				EndTag					= 4095;

		// Desired tool button image size
		protected Size					imageSizeCache			= Size.Empty;

		// Save off the tool's position
		/// <summary>Location of the left upper corner of this tool</summary>
		protected Point					locationPoint			= Point.Empty;
		/// <summary>Wrap row where the tool starts when it is floating</summary>
		protected int					floatWrapRowIndex		= 0;
		/// <summary>Wrap row where the tool starts when it is docked</summary>
		protected int					dockWrapRowIndex		= 0;
		/// <summary>Value indicating whether this tool is showing</summary>
		protected bool					isVisible				= true;
		/// <summary>Value indicating whether this tool is internally visible</summary>
		protected bool					internalVisibleFlag		= true;
		/// <summary>true if the sub band of this tool is displayed</summary>
		protected bool					subBandShown			= false;
		/// <summary>value indicating whether this tool begin a group</summary>
		protected bool					beginsGroup				= false;
		/// <summary>Value indicating whether this tool has been modified, but not repainted</summary>
		protected bool					dirtyFlag				= false;
		/// <summary>Value indicating whether this tool needs to recalculate its size</summary>
		protected bool					needsSizeCalc			= true;
		/// <summary>Value indicating whether this tool is invalidated</summary>
		protected bool					needsRepaint			= true;

		/// <summary>Value indicating whether CleanUp is skipped for this tool</summary>
		internal bool					preserveOnCleanUp		= false;
		/// <summary></summary>
		internal Band					pendingBand				= null;
		/// <summary></summary>
		internal int					pendingIndex			= 0;

		/// <summary>Value used to determine which caption display type</summary>
		protected ToolCaptionStyles		captionStyleValue		= ToolCaptionStyles.Default;
		// Save off whether tool is selected or not
		/// <summary>state of this tool</summary>
		protected ToolState				stateValue				= ToolState.Normal;

		/// <summary>Relative position of the tool when menus are merged</summary>
		private int						mergeOrder				= 0;
		/// <summary></summary>
		private MergeTypes				mergeType				= MergeTypes.Add;
		/// <summary></summary>
		private ToolAlignTypes			textAlign				= ToolAlignTypes.Near;

		/// <summary>initialized to -1, calculated to be non -1 -inx the accelerator's offset</summary>
		protected int					acceleratorIndex		= -1;
		/// <summary>a text with the accerator shorcut character stripped out</summary>
		protected string				textWithoutAccelerator	= "";

		/// <summary>Start point of the line drawn under the text</summary>
		protected Point					separatorStart			= Point.Empty;
		/// <summary>End point of the line drawn under the text</summary>
		protected Point					separatorEnd			= Point.Empty;

		/// <summary></summary>
		protected Rectangle				imageAreaRect			= Rectangle.Empty;
		/// <summary></summary>
		protected Rectangle				extraArea				= Rectangle.Empty;

		/// <summary></summary>
		protected Rectangle				borderAreaRect			= Rectangle.Empty;
		/// <summary></summary>
		protected Rectangle				textAreaRect			= Rectangle.Empty;
		#endregion

		#region Constructor

		internal Tool()
		{
			// New tools start with the manager's shared threshold for both the live and the
			// design-time adaptive counter.
			adaptiveUICounter = UiToolbarManager.adaptiveThresholdShared;
			designTimeAdaptiveUICounter = UiToolbarManager.adaptiveThresholdShared;
		}

		/// <summary>
		/// Constructor. Prepares the tool to paint itself.
		/// Sets up the draw bound rectangles, brushes, as well as
		/// some other needed data.
		/// </summary>
		/// <param name="tl">Tool object to be cloned.</param>
		/// <param name="bndOwner">Band object that this tool is contained by.</param>
		/// <param name="name">String to identify this tool.</param>
		internal Tool(Tool tl, Band bndOwner, string name)
		{
			// The owner is set first so a generated name can be made unique within that band.
			ownerBand				= bndOwner;
			if (name == null || name.Length == 0)
			{
				// Generate a tool name. These names can be used to
				// identify the tools in the design view.
				if (bndOwner != null && bndOwner.Tools != null)
					toolName = bndOwner.Tools.GenerateUniqueName("tool");
			}
			else
			{
				toolName				= name;
			}

			// Clone image
			ImageClone(tl);
			// Command is copied before Text so that an empty source caption falls back to the new
			// command's text.
			Command						= tl.Command;
			captionStyleValue			= tl.CaptionStyle;
			// The popup is shared by assigning the field directly, so its RefCount is not
			// incremented for the copy.
			subBandPopup				= tl.SubBand;
			Text						= tl.Text;
			isVisible					= tl.Visible;
			dockWrapRowIndex			= tl.DockedWrapRow;
			floatWrapRowIndex			= tl.FloatWrapRow;
			beginsGroup					= tl.BeginGroup;
			adaptiveUICounter			= tl.AdaptiveUICounter;
			tag							= tl.Tag;
			cachedSize					= tl.Size;
			mergeType					= tl.MergeType;
			mergeOrder					= tl.MergeOrder;

			// Copy events
			clickHandler				= tl.clickHandler;
			dblClickHandler				= tl.dblClickHandler;
			gotFocusHandler				= tl.gotFocusHandler;
			lostFocusHandler			= tl.lostFocusHandler;
			mouseDownHandler			= tl.mouseDownHandler;
			mouseEnterHandler			= tl.mouseEnterHandler;
			mouseLeaveHandler			= tl.mouseLeaveHandler;
			mouseMoveHandler			= tl.mouseMoveHandler;
			mouseUpHandler				= tl.mouseUpHandler;
			resetHandler				= tl.resetHandler;
			shownDropDownHandler		= tl.shownDropDownHandler;
		}

		internal void LoadBinary(System.IO.BinaryReader brIn)
		{
			Load(brIn);
		}
		protected virtual void Load(System.IO.BinaryReader brIn)
		{
			// The tags are written as Int16 because the constants are short, which matches this
			// ReadInt16. Load starts at the first tag, so the band index and band name that Save
			// writes first must already be consumed before Load is called.
			int b = brIn.ReadInt16();
			// The loop ends only at EndTag. The default case reads no payload, so every tag that
			// Save writes needs a case here; otherwise its payload would be read as the next Int16
			// tag.
			while (b != EndTag)
			{
				switch (b)
				{
					case FloatWrapRowTag:
						floatWrapRowIndex = brIn.ReadInt32();
						break;
					case DockWrapRowTag:
						dockWrapRowIndex = brIn.ReadInt32();
						break;
					case AdaptiveUICounterTag:
						adaptiveUICounter = brIn.ReadInt32();
						break;
					case VisibleTag:
						isVisible = brIn.ReadBoolean();
						break;
					case BeginGroupTag:
						beginsGroup = brIn.ReadBoolean();
						break;
					case CaptionStyleTag:
						captionStyleValue = (ToolCaptionStyles)brIn.ReadInt32();
						break;
					case MergeOrderTag:
						mergeOrder = brIn.ReadInt32();
						break;
					case MergeTypeTag:
						mergeType = (MergeTypes)brIn.ReadInt32();
						break;
					case CommandTag:
						{
							string name = brIn.ReadString();
							if (name != null && name.Length > 0)
							{
								// Set the command object
								if (ParentBand != null)
								{
									if (ParentBand.UiToolbarManager != null)
									{
										if (ParentBand.UiToolbarManager.Commands != null)
										{
											Command = ParentBand.UiToolbarManager.Commands[name];
											// This break leaves the switch and skips the fallback
											// below. The command is cleared when the name is
											// empty, the band or manager is missing, or there is
											// no command collection.
											break;
										}
									}
								}
								Command					= null;
							}
							else
							{
								Command					= null;
							}
						}
						break;
					case SubBandTag:
						{
							string name = brIn.ReadString();
							if (name != null && name.Length > 0)
							{
								// Set the SubBand property
								if (ParentBand != null)
								{
									if (ParentBand.UiToolbarManager != null)
									{
										if (ParentBand.UiToolbarManager.Bands != null)
										{
											// The field is set directly rather than through
											// SubBand, so the popup's RefCount is not incremented
											// here, unlike in LoadXml. A name that is unknown or
											// resolves to a non-PopupBand leaves no sub band.
											Band bnd = ParentBand.UiToolbarManager.Bands.FindBandByName(name);
											if (bnd != null)
											{
												if (bnd is PopupBand)
												{
													subBandPopup = bnd as PopupBand;
													break;
												}
											}
										}
									}
								}
								subBandPopup = null;
							}
							else
							{
								subBandPopup = null;
							}
						}
						break;
					case TextTag:
						Text = brIn.ReadString();
						break;
					case NameTag:
						toolName = brIn.ReadString();
						break;
					case ImageTag:
						{
							// The image is a length-prefixed PNG block, as written by Save.
							int imageLength				= brIn.ReadInt32();
							byte[] imageBytes			= brIn.ReadBytes(imageLength);
							using (MemoryStream imageStream = new MemoryStream(imageBytes))
							using (Image storedImage = Image.FromStream(imageStream))
							{
								// The stream-backed image is copied into a new Bitmap because an
								// image from Image.FromStream needs its stream kept open; the copy
								// lets both the stream and the decoded image be disposed.
								Image					= new Bitmap(storedImage);
							}
						}
						break;
					default:
						break;
				}
				b = brIn.ReadInt16();
			}
		}

		internal void LoadFromXml(System.Xml.XmlElement elm)
		{
			LoadXml(elm);
		}
		protected virtual void LoadXml(System.Xml.XmlElement elm)
		{
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Visible", ref isVisible);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "BeginGroup", ref beginsGroup);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "FloatWrapRow", ref floatWrapRowIndex);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DockWrapRow", ref dockWrapRowIndex);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "AdaptiveUICounter", ref adaptiveUICounter);
			ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "MenuMergeOrder", ref mergeOrder);
			// enumValue is reused for both enum attributes. Each enum is assigned only when its own
			// attribute parses.
			int enumValue = 0;
			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "DisplayStyle", ref enumValue))
				captionStyleValue = (ToolCaptionStyles)enumValue;

			if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "MenuMergeType", ref enumValue))
				mergeType = (MergeTypes)enumValue;

			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Name", ref toolName);

			// Get the Text value if there is one
			string	strTextValue = string.Empty;
			// A missing Text attribute clears the text, and the Text setter then falls back to the
			// command's text when a command is set.
			if (ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Text", ref strTextValue))
				Text = strTextValue;
			else
				Text = string.Empty;

			// Get the Command object if there is one
			strTextValue = string.Empty;
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "CommandName", ref strTextValue);
			if (strTextValue != null && strTextValue.Length > 0)
				Command = ownerBand.UiToolbarManager.Commands[strTextValue];

			// Set the SubBand property
			strTextValue = string.Empty;
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "SubBandName", ref strTextValue);
			if (strTextValue != null && strTextValue.Length > 0)
			{
				Band bnd = ownerBand.UiToolbarManager.Bands.FindBandByName(strTextValue);
				if (bnd != null)
				{
					if (bnd is PopupBand)
					{
						// Unlike the binary load, this goes through the SubBand setter, so the
						// reference counts of the old and new popups are adjusted.
						SubBand			= bnd as PopupBand;
					}
					else
					{
						SubBand			= null;
					}
				}
				else
				{
					SubBand				= null;
				}
			}

			// Get the image if one exists
			int			b = elm.ChildNodes.Count;
			XmlNode		xmlNd;
			// Only the first child element named Image is used; the loop breaks after it even when
			// its text is empty.
			for (int i=0; i<b; i++)
			{
				xmlNd					= elm.ChildNodes[i];
				if (xmlNd.NodeType == XmlNodeType.Element)
				{
					if ((xmlNd as XmlElement).Name == "Image")
					{
						// Xml is there
						string		strImg			= xmlNd.InnerText;
						if (strImg.Length > 0)
						{
							// Convert the value into an image
							Bitmap	bmpImage		= (Bitmap)ImageSerializer.HexImageCodec.StringToImage(strImg);
							// Bisque is the transparency key; SaveXml paints the same colour back
							// in before encoding.
							bmpImage.MakeTransparent(Color.Bisque);
							Image					= bmpImage;
						}
						break;
					}
				}
			}
		}

		internal void SaveBinary(System.IO.BinaryWriter bwOut)
		{
			Save(bwOut);
		}
		protected virtual void Save(System.IO.BinaryWriter bwOut)
		{
			// The layout record begins with the tool's index in its band and the band name, or -1
			// and an empty string when there is no band. These two values come before the tag list
			// that Load reads.
			if (ownerBand != null)
			{
				bwOut.Write(ownerBand.Tools.IndexOf(this));
				bwOut.Write(ownerBand.Name);
			}
			else
			{
				bwOut.Write(-1);		// Band index
				bwOut.Write(new string(new char[0]));
			}

			bwOut.Write(FloatWrapRowTag);
			bwOut.Write(floatWrapRowIndex);
			bwOut.Write(DockWrapRowTag);
			bwOut.Write(dockWrapRowIndex);
			bwOut.Write(AdaptiveUICounterTag);
			bwOut.Write(adaptiveUICounter);
			bwOut.Write(VisibleTag);
			bwOut.Write(isVisible);
			bwOut.Write(BeginGroupTag);
			bwOut.Write(beginsGroup);
			bwOut.Write(CaptionStyleTag);
			bwOut.Write((int)captionStyleValue);
			bwOut.Write(MergeOrderTag);
			bwOut.Write(mergeOrder);
			bwOut.Write(MergeTypeTag);
			bwOut.Write((int)mergeType);
			// A null text or name writes no tag at all, so on load the field keeps its previous
			// value.
			if (textValue != null)
			{
				// Output text value
				bwOut.Write(TextTag);
				bwOut.Write(textValue);
			}
			if (toolName != null)
			{
				// Output name
				bwOut.Write(NameTag);
				bwOut.Write(toolName);
			}

			// Write the image if there is one and the size filled in
			Image		imgToSave		= Image;
			// The image block is written only when a subclass opts in through ShouldSerializeImage
			// and the image has a non-empty size.
			if (ShouldSerializeImage() && imgToSave != null)
			{
				if (!imgToSave.Size.IsEmpty)
				{
					bwOut.Write(ImageTag);
					using (MemoryStream imageStream = new MemoryStream())
					{
						imgToSave.Save(imageStream, System.Drawing.Imaging.ImageFormat.Png);
						byte[] imageBytes		= imageStream.ToArray();
						bwOut.Write(imageBytes.Length);
						bwOut.Write(imageBytes);
					}
				}
			}

			if (command != null)
			{
				bwOut.Write(CommandTag);
				bwOut.Write(command.Name);
			}
			if (subBandPopup != null)
			{
				bwOut.Write(SubBandTag);
				bwOut.Write(subBandPopup.Name);
			}
			// EndTag must be last; Load stops only when it reads this value.
			bwOut.Write(EndTag);
		}

		internal void SaveToXml(System.Xml.XmlElement elm, System.Xml.XmlDocument layoutDoc)
		{
			SaveXml(elm, layoutDoc);
		}
		protected virtual void SaveXml(System.Xml.XmlElement elm, System.Xml.XmlDocument layoutDoc)
		{
			ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Name", toolName);
			// Write the text property if there is one
			if (textValue != null && textValue.Length > 0)
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Text", textValue);

			// Write the band host object if one is present
			if (ownerBand != null && ownerBand.Name != null && ownerBand.Name.Length > 0)
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "BandHost", ownerBand.Name);

			// Write the command object if one is present
			if (command != null && command.Name != null && command.Name.Length > 0)
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "CommandName", command.Name);

			// Write the SubBand if one is present
			if (subBandPopup != null && subBandPopup.Name != null && subBandPopup.Name.Length > 0)
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "SubBandName", subBandPopup.Name);

			// Save off the tool information
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Visible", isVisible);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "BeginGroup", beginsGroup);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "FloatWrapRow", floatWrapRowIndex);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DockWrapRow", dockWrapRowIndex);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "AdaptiveUICounter", adaptiveUICounter);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "MenuMergeOrder", mergeOrder);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "DisplayStyle", (int)captionStyleValue);
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "MenuMergeType", (int)mergeType);
			// ownerBand is dereferenced here, so saving XML requires the tool to belong to a band.
			ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "LocationIndex", ownerBand.Tools.IndexOf(this));

			// Write the image if there is one
			if (ShouldSerializeImage() && Image != null)
			{
				// Create the xml node container
				XmlElement		imageNd			= layoutDoc.CreateElement("Image");
				elm.AppendChild(imageNd);

				// Write the image
				System.IO.MemoryStream	ms		= new System.IO.MemoryStream();
				Bitmap			bmp				= new Bitmap(Image);
				ImageSerializer.BitmapEffects.MakeColorTransparent(ref bmp, Color.Bisque);
				bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
				bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
				ms.Seek(0, System.IO.SeekOrigin.Begin);

				// The encoded characters are stored after a fixed header string, and LoadXml's
				// decoder reads that format back.
				char []		charValues		= ImageSerializer.HexImageCodec.StreamToHexChars(ms, -1L);
				string		strHead			= "03000000";
				string		strFull			= strHead + new string(charValues);

				// Write into the img container
				imageNd.InnerText			= strFull;
				ms.Dispose();
			}
		}

		#endregion

		#region Custom data exposed

		[DefaultValue(false)]
		[System.ComponentModel.Description("Gets or sets whether a tool begins a group (has a separator to the left or above).")]
		[System.ComponentModel.Localizable(true)]
		public bool BeginGroup
		{
			get
			{
				return beginsGroup;
			}
			set
			{
				if (beginsGroup != value)
				{
					beginsGroup				= value;
					NeedsCalcSize			= true;
					// Changing the group flag changes the separator, so the tool is resized,
					// repainted and recorded as a layout change.
					NeedsInvalidate			= true;
					dirtyFlag				= true;

					Refresh();

					if (ParentBand != null)
					{
						if (ParentBand.UiToolbarManager != null)
						{
							ParentBand.UiToolbarManager.RecordToolPropertyChange(this, "BeginGroup", value, ToolbarFeature.Layout);
						}
					}
				}
			}
		}

		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.Description("Gets whether the tool is hidden because it has not been recently used.")]
		public bool AdaptiveUIHidden
		{
			get
			{
				// A tool counts as hidden by the adaptive UI only when it is internally hidden and
				// its counter has reached zero.
				return !InternalVisible && (AdaptiveUICounter <= 0);
			}
		}

		/// <summary>
		/// Specifies the size of the image drawn on the tool.
		/// </summary>
		internal Size ImageSize
		{
			get
			{
				return imageSizeCache;
			}
			set
			{
				imageSizeCache		= value;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the control is enabled
		/// </summary>
		internal virtual bool Enabled
		{
			get
			{
				// A tool without a command is always enabled; otherwise the command decides.
				if (command == null)
					return true;
				return command.Enabled;
			}
		}

		/// <summary>
		/// Returns true if this tool has input focus.
		/// </summary>
		internal bool HasInputFocusTool
		{
			get
			{
				return HasInputFocus;
			}
		}
		protected virtual bool HasInputFocus
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Assign the focus to this tool.
		/// </summary>
		internal void SetInputFocusTool()
		{
			SetInputFocus();
		}
		protected virtual void SetInputFocus()
		{
		}

		/// <summary>
		/// Returns true if this tool can get input focus.
		/// </summary>
		internal bool CanFocusTool
		{
			get
			{
				return CanFocus;
			}
		}
		protected virtual bool CanFocus
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a valu indicating whether the control is checked
		/// </summary>
		internal bool Checked
		{
			get
			{
				// Only a linked command can make the tool checked.
				if (command == null)
					return false;
				return command.Checked;
			}
		}

		[System.ComponentModel.Description("Gets or sets the command object associated with this tool.")]
		[System.ComponentModel.TypeConverter("DataDynamics.SharpUI.Toolbars.Design.CommandConverter, SharpUI.Toolbars.Design")]
		[System.ComponentModel.Localizable(true)]
		[DefaultValue(null)]
		public virtual Command Command
		{
			get
			{
				return command;
			}
			set
			{
				if (command != value)
				{
					command				= value;
					// Linking a command switches the caption to the command's text. Unlinking, or
					// a command without text, returns to the tool's own text.
					if (command != null && command.Text != null)
					{
						useCommandText		= true;
						currentText			= command.Text;

						// Setup the accelerator if one is supplied
						ParseAccelerator(currentText);
					}
					else
					{
						useCommandText		= false;
						currentText			= Text;
					}
					NeedsCalcSize			= true;
					NeedsInvalidate			= true;
					dirtyFlag				= true;

					Refresh();
				}
			}
		}

		protected virtual void ResetText()
		{
			Text							= "";
		}

		protected virtual bool ShouldSerializeText()
		{
			// Text taken from a command is not serialized, so it keeps following the command.
			return !useCommandText;
		}

		public void ResetTool()
		{
			if (command != null)
			{
				// The reset takes the image from the command and switches the caption back to
				// command text.
				useCommandText				= true;
				Image						= command.Image;
			}
		}

		#endregion

		#region Custom methods

		/// <summary>
		/// Displays the image edit dialog.
		/// </summary>
		public void EditIcon()
		{
			ImageEditForm			frmEditor			= new ImageEditForm();
			UiToolbarManager		uiToolbarMgr		= ownerBand.UiToolbarManager;
			frmEditor.RightToLeft						= uiToolbarMgr.RightToLeft;
			Image					imgCurrent			= Image;
			// Without a current image, the editor starts on a blank 16x16 bitmap.
			if (imgCurrent != null)
				frmEditor.DrawingBitmap					= imgCurrent as Bitmap;
			else
				frmEditor.DrawingBitmap					= new Bitmap(16, 16);
			if (uiToolbarMgr.LastImagePath != null && uiToolbarMgr.LastImagePath.Length > 0)
				frmEditor.LastImagePath					= uiToolbarMgr.LastImagePath;
			if (!uiToolbarMgr.LastImageEditorBounds.IsEmpty)
				frmEditor.LastImageEditorBounds			= uiToolbarMgr.LastImageEditorBounds;
			if (frmEditor.ShowDialog() == DialogResult.OK)
			{
				// Copy the editor bitmap
				Bitmap			bmpDraw				= new Bitmap(frmEditor.DrawingBitmap);

				// Set the value
				Image								= bmpDraw;

				// Save off the path the user chose
				if (frmEditor.LastImagePath != null && frmEditor.LastImagePath.Length > 0)
					uiToolbarMgr.LastImagePath			= frmEditor.LastImagePath;
				// The editor's position and size are remembered on the manager for the next
				// editing session.
				Rectangle			recBounds		= Rectangle.Empty;
				recBounds.Location						= frmEditor.Location;
				recBounds.Size							= frmEditor.Bounds.Size;
				uiToolbarMgr.LastImageEditorBounds		= recBounds;
			}
			frmEditor.Dispose();
		}

		/// <summary>
		/// Copies the image of this tool.
		/// </summary>
		public void CopyIcon()
		{
			Image			imgCurrent		= Image;
			if (imgCurrent != null)
				Clipboard.SetDataObject(imgCurrent as Bitmap, true);
		}

		/// <summary>
		/// Pastes a new image to this tool.
		/// </summary>
		public void PasteIcon()
		{
			// Only bitmap clipboard data is accepted; other formats leave the image unchanged.
			if (Clipboard.GetDataObject().GetDataPresent(typeof(Bitmap)))
			{
				Image			imgFromClipboard			= (Bitmap)Clipboard.GetDataObject().GetData(typeof(Bitmap));
				if (imgFromClipboard != null)
					Image								= imgFromClipboard;
			}
		}

		internal Point Location
		{
			get
			{
				return locationPoint;
			}
		}

		[System.ComponentModel.Description("Gets or sets whether the tool is showing.")]
		[System.ComponentModel.Localizable(true)]
		[DefaultValue(true)]
		public virtual bool Visible
		{
			get
			{
				return isVisible;
			}
			set
			{
				if (isVisible != value)
				{
					isVisible				= value;
					NeedsCalcSize			= true;
					NeedsInvalidate			= true;
					dirtyFlag				= true;
					Refresh();

					if (ParentBand != null)
					{
						if (ParentBand.UiToolbarManager != null)
						{
							ParentBand.UiToolbarManager.RecordToolPropertyChange(this, "Visible", value, ToolbarFeature.Layout);
						}
					}
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether this tool contains a dropdown
		/// </summary>
		internal bool ToolHasSubBand
		{
			get
			{
				return HasSubBand;
			}
		}
		protected virtual bool HasSubBand
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Returns whether this tool's sub band is displayed.
		/// </summary>
		internal bool ToolSubBandDisplayed
		{
			get
			{
				return SubBandDisplayed;
			}
		}
		protected virtual bool SubBandDisplayed
		{
			get
			{
				return subBandShown;
			}
		}

		[System.ComponentModel.TypeConverter("DataDynamics.SharpUI.Toolbars.Design.SubBandConverter, SharpUI.Toolbars.Design")]
		[System.ComponentModel.DefaultValue(null)]
		[System.ComponentModel.Description("The sub band (popup) of the tool.")]
		[System.ComponentModel.Localizable(true)]
		public virtual PopupBand SubBand
		{
			get
			{
				return subBandPopup;
			}
			set
			{
				if (subBandPopup == value)
					return;

				if (subBandPopup != null)
				{
					subBandPopup.RefCount--;
					if (subBandPopup.AutoGenerated)
					{
						if (subBandPopup.RefCount <= 0)
						{
							if (subBandPopup.UiToolbarManager != null)
							{
								if (subBandPopup.UiToolbarManager.Bands.Contains(subBandPopup))
								{
									if (subBandPopup.UiToolbarManager.DesignTimeMode)
									{
										subBandPopup.UiToolbarManager.Bands.Remove(subBandPopup);
										subBandPopup.UiToolbarManager.DestroyDesignComponent(subBandPopup);
									}
								}
							}
						}
					}
				}
				subBandPopup			= value;
				// The new popup gains a reference only after the old one has been released, so
				// reassigning the same popup returns early above and leaves the count unchanged.
				if (subBandPopup != null)
					subBandPopup.RefCount++;
			}
		}

		/// <summary>
		/// Returns or sets whether this tool is visible
		/// </summary>
		internal bool InternalVisibleTool
		{
			get
			{
				return InternalVisible;
			}
			set
			{
				InternalVisible			= value;
			}
		}
		protected virtual bool InternalVisible
		{
			get
			{
				return internalVisibleFlag;
			}
			set
			{
				internalVisibleFlag		= value;
			}
		}

		/// <summary>
		/// Gets a value indicating if this tool is in the “More Tools” menu.
		/// </summary>
		[System.ComponentModel.Description("Gets if this tool is hidden in the More tools menu.")]
		[System.ComponentModel.Browsable(false)]
		public bool  InMoreTools
		{
			get
			{
				// A tool counts as in the More Tools menu only when its band overflows into More
				// Tools and layout has hidden it.
				return ((ownerBand != null)
					&& (ownerBand.ToolsOverflow == ToolOverflowTypes.DisplayMoreTools)
					&& !(internalVisibleFlag));
			}
		}

		// Gets or sets a value indicating whether a tool has been modified, but not repainted
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Description("Gets or sets if this tool has been modified, but not repainted.")]
		[System.ComponentModel.Browsable(false)]
		public bool IsDirty
		{
			get
			{
				return dirtyFlag;
			}
			set
			{
				// Setting IsDirty sets or clears all three flags together. Clearing it is the way
				// to mark a tool as fully processed.
				dirtyFlag				= value;
				NeedsCalcSize			= value;
				NeedsInvalidate			= value;
			}
		}
		/// <summary>
		/// Sets a value of the tool collection for the internal use of Tool object.
		/// </summary>
		internal ToolCollection Tools
		{
			get
			{
				return toolCollection;
			}
			set
			{
				// Null is ignored here; ClearTools is the only way to drop the collection.
				if (value != null)
				{
					toolCollection			= value;			// Store off the tool collection
				}
			}
		}
		internal void ClearTools()
		{
			toolCollection					= null;				// Remove the reference to the tool collection
		}

		/// <summary>
		/// Gets the accelerator key on this tool.
		/// </summary>
		internal string ToolAccelerator
		{
			get
			{
				return Accelerator;
			}
		}
		protected virtual string Accelerator
		{
			get
			{
				if (textWithoutAccelerator != null && acceleratorIndex > -1 && acceleratorIndex < textWithoutAccelerator.Length)
				{
					return textWithoutAccelerator[acceleratorIndex].ToString();
				}
				return string.Empty;
			}
		}

		[System.ComponentModel.Localizable(true)]
		[System.ComponentModel.Description("Gets or sets a string to display for the tool.")]
		public virtual string Text
		{
			get
			{
				// Command text wins while useCommandText is set. A change in the command's text is
				// noticed here and re-parsed on the next read.
				if (useCommandText && command != null && command.Text != null)
				{
					if (currentText != command.Text)
					{
						currentText				= command.Text;
						ParseAccelerator(currentText);
					}
					return command.Text;
				}

				if (currentText != textValue)
				{
					currentText				= textValue;
					ParseAccelerator(textValue);
				}
				return textValue;
			}
			set
			{
				if (textValue != value)
				{
					textValue					= value;
					// Setting null or empty hands the caption back to the command's text when the
					// command has one; otherwise the empty text is kept.
					if (textValue == null || textValue.Length == 0)
					{
						if (command != null && command.Text != null)
						{
							useCommandText		= true;
							currentText			= command.Text;
							ParseAccelerator(currentText);
							return;
						}
					}
					useCommandText				= false;
					currentText					= textValue;
					ParseAccelerator(value);
				}
			}
		}
		private void SetTextFromName(string text)
		{
			// The name never overrides command text or a caption that was set; an empty name is
			// ignored.
			if (useCommandText || text == null || text.Length == 0)
				return;
			// The field is written directly so the Text setter's command fallback does not run.
			textValue				= text;		// Set the Text property directly
			useCommandText			= false;
			currentText				= textValue;
			ParseAccelerator(textValue);
		}

		/// <summary>
		/// Get the text ready for processing
		/// </summary>
		internal void ResetCommandText()
		{
			if (command != null && command.Text != null)
			{
				useCommandText		= true;
				currentText			= command.Text;
				ParseAccelerator(currentText);
			}
			else
			{
				useCommandText		= false;
				currentText			= Text;
			}
		}

		/// <summary>
		/// Scans passed string for the accelerator.
		/// </summary>
		/// <param name="strCaption">String to scan.</param>
		private void ParseAccelerator(string strCaption)
		{
			if (strCaption != null && strCaption.Length > 0)
			{
				// Check for accelerator character
				int			n			= strCaption.IndexOf("&");
				// Only the first '&' is examined. "&File" gives index 0 and "File"; "Save &As"
				// gives index 5 and "Save As". A trailing '&', no '&', or "&&" at the first '&'
				// gives -1 and the caption is kept unchanged, so in "A&&B&C" the later "&C" is
				// never found.
				if (n == strCaption.Length - 1 || n == -1 || strCaption[n+1] == '&')
				{
					acceleratorIndex		= -1;
				}
				else
				{
					acceleratorIndex		= n;
				}
			}
			else
			{
				acceleratorIndex			= -1;
			}

			// Store off a string without the accelerator chars
			if (acceleratorIndex == -1)					// No accelerator
			{
				// A null or empty caption is stored as is, so textWithoutAccelerator can become
				// null here.
				textWithoutAccelerator		= strCaption;
			}
			else
			{
				// The index now points at the accelerator character inside the stripped text: for
				// "Save &As", textWithoutAccelerator[5] is 'A'.
				textWithoutAccelerator		= strCaption.Substring(0, acceleratorIndex);
				textWithoutAccelerator		+= strCaption.Substring(acceleratorIndex+1);
			}

			// Make sure that the tool knows about it's new name
			NeedsCalcSize							= true;
			NeedsInvalidate							= true;
			dirtyFlag								= true;
			Refresh();

			// Record the property change
			if (ParentBand != null)
			{
				if (ParentBand.UiToolbarManager != null)
				{
					ParentBand.UiToolbarManager.RecordToolPropertyChange(this, "Text", strCaption, ToolbarFeature.Text);
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating the relative position of the
		/// menu item when it is merged with another.
		/// </summary>
		[DefaultValue(0)]
		[System.ComponentModel.Localizable(true)]
		[System.ComponentModel.Description("Gets or sets a value indicating the relative position of the menu item when it is merged with another.")]
		public int MergeOrder
		{
			get
			{
				return mergeOrder;
			}
			set
			{
				// Negative merge orders are rejected; zero is the default.
				if (value < 0)
					throw new ArgumentOutOfRangeException("value must be at least 0");
				mergeOrder			= value;
			}
		}

		[DefaultValue(MergeTypes.Add)]
		[System.ComponentModel.Description("Gets or sets a value indicating the behavior of this menu item when its menu is merged with another.")]
		[System.ComponentModel.Localizable(true)]
		public MergeTypes MergeType
		{
			get
			{
				return mergeType;
			}
			set
			{
				mergeType				= value;
			}
		}

		[System.ComponentModel.Localizable(true)]
		[DefaultValue(ToolAlignTypes.Far)]
		[System.ComponentModel.Description("Gets or sets how the text of a tool is displayed.")]
		public ToolAlignTypes TextAlign
		{
			get
			{
				return textAlign;
			}
			set
			{
				if (textAlign != value)
				{
					textAlign				= value;
					NeedsCalcSize			= true;
					NeedsInvalidate			= true;
					dirtyFlag				= true;
					Refresh();

					if (ParentBand != null)
					{
						if (ParentBand.UiToolbarManager != null)
						{
							ParentBand.UiToolbarManager.RecordToolPropertyChange(this, "TextAlign", value, ToolbarFeature.Appearance);
						}
					}
				}
			}
		}

		public override System.ComponentModel.ISite Site
		{
			get
			{
				return base.Site;
			}

			set
			{
				base.Site = value;
				componentChangeService = base.GetService(typeof (System.ComponentModel.Design.IComponentChangeService)) as System.ComponentModel.Design.IComponentChangeService;
				if (componentChangeService != null)
				{
					// Add the event handlers
					componentChangeService.ComponentRename += new System.ComponentModel.Design.ComponentRenameEventHandler(OnComponentRename);
					componentChangeService.ComponentAdded += new System.ComponentModel.Design.ComponentEventHandler(OnComponentAdded);
				}
			}
		}

		private void OnComponentRename(object sender, System.ComponentModel.Design.ComponentRenameEventArgs e)
		{
			if (e.Component == this)
			{
				SyncNameWithSite();
			}
		}

		private void OnComponentAdded(object sender, System.ComponentModel.Design.ComponentEventArgs e)
		{
			if (e.Component == this)
			{
				SyncNameWithSite();
			}
		}

		/// <summary>
		/// Expose the stored border area.
		/// </summary>
		internal Rectangle BorderArea
		{
			get
			{
				return borderAreaRect;
			}
			set
			{
				borderAreaRect		= value;
			}
		}

		/// <summary>
		/// Expose the stored image area.
		/// </summary>
		internal Rectangle ImageArea
		{
			get
			{
				return imageAreaRect;
			}
			set
			{
				imageAreaRect		= value;
			}
		}

		/// <summary>
		/// Expose the stored text area.
		/// </summary>
		internal Rectangle TextArea
		{
			get
			{
				return textAreaRect;
			}
			set
			{
				textAreaRect		= value;
			}
		}

		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.Description("Gets or sets a unique string to identify the tool.")]
		public string Name
		{
			get
			{
				return toolName;
			}
			set
			{
				// Null and empty names are rejected before any uniqueness check.
				if (value == null || value.Length <= 0)
					throw new ArgumentException("invalid name");

				if (ownerBand != null && toolCollection != null)
				{
					// Make it unique within the tool collection
					UiToolbarManager			uiToolbarMgr			= ownerBand.UiToolbarManager;
					string			strValue		= value;
					if (strValue != toolName)
					{
						// Determine the default base name
						string				strDefName		= this.GetType().ToString();
						if (strDefName.IndexOf(".") != -1)
							strDefName						= strDefName.Substring(strDefName.LastIndexOf(".") + 1);
						strDefName							= strDefName.Substring(0, 1).ToLower() + strDefName.Substring(1);

						// Make it unique
						toolCollection.EnsureUniqueName(ref strValue, strDefName);

						// The caption is filled from the new name only when both the caption and
						// the previous name were empty.
						if (Text == null || Text.Length == 0)
						{
							if (toolName == null || toolName.Length == 0)
								Text								= strValue;
						}
						toolName				= strValue;		// Set the name
						// In design mode the site name is kept in step so the designer shows the
						// same name.
						if (uiToolbarMgr.DesignTimeMode)	// design mode?
						{
							if (Site != null)
								Site.Name					= strValue;
						}
					}
				}
				else
					toolName					= value;		// Regular tool

				if (Text == null || Text.Length == 0)
					SetTextFromName(toolName);		// Set the text to the name if the text is not set
			}
		}

		/// <summary>
		/// Changes the name of tools whose name has been changed
		/// on the toolbar manager's site.
		/// </summary>
		internal void SyncNameWithSite()
		{
			if (Site != null)
			{
				if (Site.DesignMode)
				{
					// In design mode the site's name wins over the stored name.
					if (toolName == null || !toolName.Equals(Site.Name))
					{
						toolName				= Site.Name;
						return;
					}
				}
			}
			else
			{
				GetUniqueToolName("tool");
			}
		}

		/// <summary>
		/// Returns a unique string for the tool based on strBase.
		/// </summary>
		/// <param name="strBase">Base string to start with.</param>
		/// <returns>A unique name.</returns>
		private string GetUniqueToolName(string strBase)
		{
			string		strName				= null;
			if ((ownerBand != null) && (ownerBand.BandsLocation != null))
			{
				strName										= strBase;
				BandCollection			bands				= ownerBand.BandsLocation;
				int						suffix					= 1;
				// Numbering starts at 1 and takes the first free suffix among all bands: with
				// tool1 and tool2 taken, the result is "tool3". It is null when the band has no
				// band collection.
				while (bands.FindTool(strName + suffix.ToString()) != null)
					suffix++;
				strName										+= suffix.ToString();
			}
			return strName;
		}
		/// <summary>
		/// Saves off the wrap row where the tool starts when it is floating.
		/// </summary>
		[System.ComponentModel.Browsable(false)]
		internal int FloatWrapRow
		{
			get
			{
				return floatWrapRowIndex;
			}
			set
			{
				floatWrapRowIndex		= value;
				dirtyFlag				= true;
			}
		}
		/// <summary>
		/// Saves off the wrap row where the tool starts when it is docked.
		/// </summary>
		[System.ComponentModel.Browsable(false)]
		internal int DockedWrapRow
		{
			get
			{
				return dockWrapRowIndex;
			}
			set
			{
				dockWrapRowIndex		= value;
				dirtyFlag				= true;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.Description("Gets the band that this tool is contained on.")]
		public Band ParentBand
		{
			get
			{
				return ownerBand;
			}
		}

		/// <summary>
		/// Sets the band for this tool for the internal use of Tool object.
		/// </summary>
		internal virtual Band InternalBand
		{
			set
			{
				if (ownerBand == value)
					return;

				// Joining a band adopts that band's tool collection and triggers a relayout;
				// setting null keeps the old collection.
				ownerBand				= value;
				if (ownerBand != null)
				{
					toolCollection			= ownerBand.Tools;
					NeedsCalcSize			= true;
					NeedsInvalidate			= true;
					dirtyFlag				= true;

					Refresh();
				}
			}
		}

		[System.ComponentModel.TypeConverter(typeof(System.ComponentModel.StringConverter))]
		[System.ComponentModel.Localizable(true)]
		[System.ComponentModel.DefaultValue(null)]
		[System.ComponentModel.Description("Gets or sets the object that contains data about the tool.")]
		public object Tag
		{
			get
			{
				return tag;
			}
			set
			{
				tag						= value;
			}
		}
		
		[System.ComponentModel.Description("Gets or sets the way to display the Text.")]
        [System.ComponentModel.DefaultValue(ToolCaptionStyles.Default)]
        [System.ComponentModel.Localizable(true)]
        public virtual ToolCaptionStyles CaptionStyle
		{
			get
			{
				return captionStyleValue;
			}
			set
			{
				if (captionStyleValue != value)
				{
					captionStyleValue		= value;
					NeedsCalcSize			= true;
					NeedsInvalidate			= true;
					dirtyFlag				= true;
					Refresh();

					if (ParentBand != null)
					{
						if (ParentBand.UiToolbarManager != null)
						{
							ParentBand.UiToolbarManager.RecordToolPropertyChange(this, "CaptionStyle", value, ToolbarFeature.Appearance);
						}
					}
				}
			}
		}

		/// <summary>
		/// Allows the internal code to get or set the tool state.
		/// </summary>
		internal ToolState State
		{
			get
			{
				return StateInternal;
			}
			set
			{
				StateInternal			= value;
			}
		}

		internal void NotifyAccessibilityEvent(System.Windows.Forms.AccessibleEvents events)
		{
			if (ownerBand != null)
			{
				if (ownerBand is PopupBand)
				{
					// Popup Bands
					PopupForm				form				= ownerBand.UiToolbarManager.BandDockManager.FindPopupForm(ownerBand);
					if (form != null)
					{
						(form.AccessibilityObject as System.Windows.Forms.Control.ControlAccessibleObject).NotifyClients(events,
							ownerBand.Tools.IndexOf(this));
					}
				}
				else
				{
					// Dockable bands
					DockableBand	band			= ownerBand as DockableBand;
					if (band.DockingArea == DockAreaTypes.Floating)
					{
						FloatingWindow	form				= band.UiToolbarManager.BandDockManager.FindFloatingForm(band);
						if (form != null)
						{
							(form.AccessibilityObject as System.Windows.Forms.Control.ControlAccessibleObject).NotifyClients(events,
								ownerBand.Tools.IndexOf(this));
						}
					}
					else
					{
						// Find out the array index (approximate)
						int			indexOfTool				= 0;
						if (band.RowLocation != null)
						{
							if (band.RowLocation.Owner != null)
							{
								Dock			dock				= band.RowLocation.Owner.DockHost;
								if (dock != null)
								{
									for (int j=0; j<dock.DockedBands.Count; j++)
									{
										if (dock.DockedBands[j] == ownerBand)
											break;
										indexOfTool			+= dock.DockedBands[j].Tools.Count + 1;	// 1 for band element
									}

									(dock.AccessibilityObject as System.Windows.Forms.Control.ControlAccessibleObject).NotifyClients(events,
										indexOfTool + ownerBand.Tools.IndexOf(this));
								}
							}
						}
					}
				}
			}
		}

		protected virtual ToolState StateInternal
		{
			get
			{
				return stateValue;
			}
			set
			{
				if (stateValue == value)
					return;

				stateValue = value;

				// Force a refresh so the tool can display itself correctly
				if (ownerBand != null)
				{
					Rectangle		rec				= Rectangle.Empty;
					rec.Location					= Location;
					rec.Size						= Size;
					// A popup repaints only this tool's rectangle. A floating window repaints
					// fully and at once through Update, and a dock repaints the band's area.
					if (ownerBand is PopupBand)
					{
						PopupForm		popupForm		= ownerBand.UiToolbarManager.BandDockManager.FindPopupForm(ownerBand);
						if (popupForm != null)
						{
							popupForm.Invalidate(rec);
							return;
						}
					}
					else
					{
						DockableBand		band				= ownerBand as DockableBand;
						if (band.DockingArea == DockAreaTypes.Floating)
						{
							FloatingWindow	dockForm			= band.UiToolbarManager.BandDockManager.FindFloatingForm(band);
							if (dockForm != null)
							{
								dockForm.Invalidate();
								dockForm.Update();
							}
						}
						else
						{
							if (band.RowLocation != null)
							{
								if (band.RowLocation.Owner != null)
								{
									Dock		dckArea			= band.RowLocation.Owner.DockHost;
									if (dckArea != null)
									{
										dckArea.Invalidate((ParentBand as DockableBand).BandArea );
										dckArea.Update();
									}
								}
							}
						}
					}
				}
			}
		}
		
		/// <summary>
		/// Gets or sets a count of the number of times remaining that this item should
		/// be shown before it is hidden.  If the item is being shown using adaptive UI and
		/// the value is 0, not showing the tool is more important than showing the tool.  Using
		/// this tool may cause it to be shown.  If the item is not being shown using adaptive
		/// UI, the value of AdaptiveUICounter has no effect.
		/// </summary>
		[System.ComponentModel.Localizable(true)]
		[System.ComponentModel.Description("The number of times remaining that this menu item will appear on the menu without being clicked.")]
		public int AdaptiveUICounter
		{
			get
			{
				return adaptiveUICounter;
			}
			// Negative counts are rejected. Zero is the smallest value, and it means the tool may
			// be hidden.
			set
			{
				if (value < 0)
					throw new ArgumentOutOfRangeException("value must be at least 0");

				adaptiveUICounter		= value;

				// Record the property change
				if (ParentBand != null)
				{
					if (ParentBand.UiToolbarManager != null)
					{
						ParentBand.UiToolbarManager.RecordToolPropertyChange(this, "AdaptiveUICounter", value, ToolbarFeature.AdaptiveUI);
					}
				}
			}
		}
		protected virtual bool ShouldSerializeAdaptiveUICounter()
		{
			// The counter is serialized only when it differs from the shared threshold that Reset
			// restores.
			return (adaptiveUICounter != UiToolbarManager.adaptiveThresholdShared);
		}
		protected virtual void ResetAdaptiveUICounter()
		{
			adaptiveUICounter			= UiToolbarManager.adaptiveThresholdShared;
		}

		internal int DesignTimeAdaptiveUICounter
		{
			get
			{
				return designTimeAdaptiveUICounter;
			}
			set
			{
				designTimeAdaptiveUICounter	= value;
			}
		}

		/// <summary>
		/// Shows the dropdown for this tool if it is supported.
		/// </summary>
		public virtual void ShowDropdown()
		{
			// The dropdown is always animated when opened through the public method, and the dock
			// manager is called afterwards.
			ShowDropdownInternal(true);
			ownerBand.UiToolbarManager.BandDockManager.EnterMenuMode(this, null);
		}
		/// <summary>
		/// Entrypoint for sub classes to display the dropdown.
		/// </summary>
		/// <param name="isAnimated">Value indicating whether a dropdown tool is to be animated.</param>
		internal void ShowDropdownAnimated(bool isAnimated)
		{
			ShowDropdownInternal(isAnimated);
		}
		protected virtual void ShowDropdownInternal(bool bUseAnimation)
		{
			if (subBandPopup != null)
			{
				// Scrolling is reset first so a previous scroll height does not carry over to the
				// new placement.
				if (subBandPopup is PopupMenu)
					(subBandPopup as PopupMenu).ScrollMode			= false;

				// Need to calc sizes?
				if (subBandPopup.NeedsCalcSize)
				{
					subBandPopup.Refresh();
				}

				// Calculate the correct screen position for the sub band
				UiToolbarManager		uiToolbarMgr					= ownerBand.UiToolbarManager;
				// The tool form is laid over the tool only for the OfficeXP and Default styles,
				// and not while customizing or undocking.
				bool					bPopSplitToolState				= (((uiToolbarMgr.ToolbarStyle == ToolbarStyles.OfficeXP)
					|| (uiToolbarMgr.ToolbarStyle == ToolbarStyles.Default))
					&& (State != ToolState.Customize)
					&& (uiToolbarMgr.BandDockManager.DragMode != ToolbarDisplayMode.Undocking));
				// The offset between the tool and the dropdown depends on the toolbar style
				int						nLocationAdjustment				= 0;
				// OfficeXP and Default share the tool's edge with the popup; the other styles push
				// the popup one pixel further out.
				if (uiToolbarMgr.ToolbarStyle == ToolbarStyles.OfficeXP
					|| (uiToolbarMgr.ToolbarStyle == ToolbarStyles.Default))
				{
					nLocationAdjustment			= 0;
				}
				else
				{
					nLocationAdjustment			= 1;
				}

				// Parent control of the toolbar manager
				Control			objParent						= uiToolbarMgr.Parent;

				// Determine where the upper left corner of the tool is first
				Point				ptToolCorner					= Point.Empty;
				Point				ptToolCornerUnAdj				= Point.Empty;
				ToolbarLayoutMode	sharedSidePlacement			= ToolbarLayoutMode.None;
				if (ownerBand is DockableBand)
				{
					// Determine where the floating screen rect is
					DockableBand		dckBandHost					= ownerBand as DockableBand;
					Dock				dckArea						= uiToolbarMgr.BandDockManager.GetDock(dckBandHost.DockingArea);
					if (dckArea != null)
					{
						switch (dckBandHost.DockingArea)
						{
							case DockAreaTypes.Top:
							case DockAreaTypes.Bottom:
							{
								if (uiToolbarMgr.RightToLeftInternal)
								{
									// Position the dropdown
									sharedSidePlacement				= ToolbarLayoutMode.Bottom;
									ptToolCorner					= uiToolbarMgr.BandDockManager.GetDockedBandLocation(Location, dckBandHost);
									ptToolCornerUnAdj				= ptToolCorner;
									// Height-1 overlaps the popup with the tool's bottom border by
									// one pixel; nLocationAdjustment adds one more pixel for
									// styles other than OfficeXP and Default.
									ptToolCorner.Y					+= (Size.Height - 1) + nLocationAdjustment;
									// In right-to-left layouts the popup's right edge is aligned
									// with the tool's right edge: X moves left by popup width
									// minus tool width.
									ptToolCorner.X					-= (subBandPopup.Size.Width - Size.Width);
									// Determine the current screen that the tool is closed at
									Screen			screen			= Screen.FromPoint(ptToolCornerUnAdj);
									Rectangle		recScreen		= screen.WorkingArea;
									// Make sure scrolling is off
									if (subBandPopup is PopupMenu)
										(subBandPopup as PopupMenu).ScrollMode			= false;
									// Make sure the submenu fits vertically
									if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
									{
										// The menu does not fit below the tool, so it is flipped
										// above it. Example: tool Y=100, height 22, adjustment 0
										// gives Y=121 below; with a 300-pixel popup and screen
										// bottom 400, 421>400, so Y = 121-(22+300-2) = -199.
										ptToolCorner.Y				= ptToolCorner.Y - ((Size.Height + subBandPopup.Size.Height) - 2);
										sharedSidePlacement			= ToolbarLayoutMode.Top;
										// if off the top of screen, fix it
										if (subBandPopup is PopupMenu)
										{
											if (ptToolCorner.Y < recScreen.Top)
											{
												int				nHeight			= 0;
												// There is still no room above, so the menu scrolls
												// on whichever side has more space. Example, screen
												// 0..400: above 100, below 400-122=278, so the menu
												// goes below with scroll height 400-121=279.
												if (ptToolCornerUnAdj.Y - recScreen.Top > recScreen.Bottom - (ptToolCornerUnAdj.Y + Size.Height))
												{
													ptToolCorner.Y				= recScreen.Top;
													nHeight						= ptToolCornerUnAdj.Y - recScreen.Top;
												}
												else
												{
													sharedSidePlacement			= ToolbarLayoutMode.Bottom;
													ptToolCorner.Y				= ptToolCornerUnAdj.Y + (Size.Height - 1)
														+ nLocationAdjustment;
													nHeight						= recScreen.Bottom - ptToolCorner.Y;
												}
												(subBandPopup as PopupMenu).EnableScrollMode(nHeight, 0);
											}
										}
									}
									// Make sure the submenu fits horizontally
									if (ptToolCorner.X < recScreen.Left)
										ptToolCorner.X				= recScreen.Left;
									else if ((ptToolCorner.X + subBandPopup.Size.Width) > recScreen.Right)
										ptToolCorner.X				= ptToolCorner.X - ((ptToolCorner.X + subBandPopup.Size.Width) - recScreen.Right);
									break;
								}
								else
								{

									// Position the dropdown
									sharedSidePlacement				= ToolbarLayoutMode.Bottom;
									ptToolCorner					= uiToolbarMgr.BandDockManager.GetDockedBandLocation(Location, dckBandHost);
									ptToolCornerUnAdj				= ptToolCorner;
									ptToolCorner.Y					+= (Size.Height - 1) + nLocationAdjustment;
									// Determine the current screen that the tool is closed at
									Screen				screen			= Screen.FromPoint(ptToolCorner);
									Rectangle			recScreen		= screen.WorkingArea;
									// Make sure scrolling is off
									if (subBandPopup is PopupMenu)
										(subBandPopup as PopupMenu).ScrollMode			= false;
									// Make sure the submenu fits vertically
									if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
									{
										ptToolCorner.Y				= ptToolCorner.Y - ((Size.Height + subBandPopup.Size.Height) - 2);
										sharedSidePlacement			= ToolbarLayoutMode.Top;
										//if off the top of screen, fix it
										if (subBandPopup is PopupMenu)
										{
											if (ptToolCorner.Y < recScreen.Top)
											{
												int			nHeight			= 0;
												if (ptToolCornerUnAdj.Y - recScreen.Top > recScreen.Bottom - (ptToolCornerUnAdj.Y + Size.Height))
												{
													ptToolCorner.Y				= recScreen.Top;
													nHeight						= ptToolCornerUnAdj.Y - recScreen.Top;
												}
												else
												{
													sharedSidePlacement			= ToolbarLayoutMode.Bottom;
													ptToolCorner.Y				= ptToolCornerUnAdj.Y + (Size.Height - 1)
														+ nLocationAdjustment;
													nHeight						= recScreen.Bottom - ptToolCorner.Y;
												}
												(subBandPopup as PopupMenu).EnableScrollMode(nHeight, 0);
											}
										}
									}
									// Make sure the submenu fits horizontally
									if ((ptToolCorner.X + subBandPopup.Size.Width) > recScreen.Right)
										ptToolCorner.X				= ptToolCorner.X - ((ptToolCorner.X + subBandPopup.Size.Width) - recScreen.Right);
									else if (ptToolCorner.X < recScreen.Left)
										ptToolCorner.X				= recScreen.Left;
									break;
								}
							}
							case DockAreaTypes.Right:
							case DockAreaTypes.Left:
							{
								// Position the dropdown
								sharedSidePlacement				= ToolbarLayoutMode.Left;
								ptToolCorner					= uiToolbarMgr.BandDockManager.GetDockedBandLocation(Location, dckBandHost);
								Screen				scrRight		= Screen.FromPoint(ptToolCorner);
								// On vertical dock areas the popup opens to the left of the tool.
								// If that leaves the screen, it flips to the right side,
								// overlapping both edges by one pixel.
								ptToolCorner.X					+= (-(subBandPopup.Size.Width - 1) + nLocationAdjustment);
								Rectangle			recScreen		= scrRight.WorkingArea;
								// Check bounds (left top in screen)
								if (ptToolCorner.X < recScreen.Left)
								{
									ptToolCorner.X				+= (Size.Width + subBandPopup.Size.Width) - 2;
									sharedSidePlacement			= ToolbarLayoutMode.Right;
								}

								// Scroll the menu if it is taller than the screen
								if (subBandPopup is PopupMenu)
								{
									// A popup menu taller than the working area minus 6 pixels is
									// pinned to the top and scrolls within height-5, and no
									// further vertical check runs.
									if (subBandPopup.Size.Height > (recScreen.Height - 6))
									{
										ptToolCorner.Y			= recScreen.Top;
										(subBandPopup as PopupMenu).EnableScrollMode((recScreen.Height - 5), 0);
										break;
									}
								}

								// Make sure scrolling is off
								if (subBandPopup is PopupMenu)
									(subBandPopup as PopupMenu).ScrollMode			= false;
								if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
								{
									ptToolCorner.Y			= ptToolCorner.Y - ((ptToolCorner.Y + subBandPopup.Size.Height) - recScreen.Bottom);
									break;
								}
								else if (ptToolCorner.Y < recScreen.Top)
								{
									ptToolCorner.Y			= recScreen.Top;
									break;
								}
								break;
							}
							default:
								break;
						}
					}
					else if (dckBandHost.DockingArea == DockAreaTypes.Floating)
					{
						FloatingWindow	floatForm				= uiToolbarMgr.BandDockManager.FindFloatingForm(dckBandHost);
						if (floatForm != null)
						{
							// Position the dropdown
							if (uiToolbarMgr.RightToLeftInternal)
							{
								sharedSidePlacement				= ToolbarLayoutMode.Bottom;
								// The band sits in the window at its offset: inside the frame and
								// under the caption the window draws.
								int				nClientOffset			= floatForm.BandOffset.X;
								int				nWindowClientHeight		= floatForm.BandOffset.Y;
								ptToolCornerUnAdj.X					= floatForm.Location.X + (nClientOffset + Location.X);
								ptToolCorner.X						= ptToolCornerUnAdj.X;
								ptToolCornerUnAdj.Y					= floatForm.Location.Y + (nWindowClientHeight + Location.Y);
								ptToolCorner.Y							= ptToolCornerUnAdj.Y + ((Size.Height - 1) + nLocationAdjustment);
								Screen										screen					= Screen.FromPoint(ptToolCorner);
								ptToolCorner.X						= ptToolCorner.X - (subBandPopup.Size.Width - Size.Width);
								Rectangle										recScreen				= screen.WorkingArea;
								// Make sure scrolling is off
								if (subBandPopup is PopupMenu)
									(subBandPopup as PopupMenu).ScrollMode				= false;
								// Make sure the submenu fits vertically
								if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
								{
									ptToolCorner.Y									= ptToolCorner.Y - ((Size.Height + subBandPopup.Size.Height) - 2);
									sharedSidePlacement								= ToolbarLayoutMode.Top;
									// if off the top of screen, fix it
									if (subBandPopup is PopupMenu)
									{
										if (ptToolCorner.Y < recScreen.Top)
										{
											int				nHeight					= 0;
											if (ptToolCornerUnAdj.Y - recScreen.Top > recScreen.Bottom - (ptToolCornerUnAdj.Y + Size.Height))
											{
												ptToolCorner.Y				= recScreen.Top;
												nHeight						= ptToolCornerUnAdj.Y - recScreen.Top;
											}
											else
											{
												sharedSidePlacement			= ToolbarLayoutMode.Bottom;
												ptToolCorner.Y				= (ptToolCornerUnAdj.Y + (Size.Height - 1)) + nLocationAdjustment;
												nHeight						= recScreen.Bottom - ptToolCorner.Y;
											}
											(subBandPopup as PopupMenu).EnableScrollMode(nHeight, 0);
										}
									}
								}
								// Make sure the submenu fits horizontally
								if (ptToolCorner.X < recScreen.Left)
									ptToolCorner.X							= recScreen.Left;
								else if ((ptToolCorner.X + subBandPopup.Size.Width) > recScreen.Right)
									ptToolCorner.X							= ptToolCorner.X - ((ptToolCorner.X + subBandPopup.Size.Width) - recScreen.Right);
							}
							else
							{
								sharedSidePlacement				= ToolbarLayoutMode.Bottom;
								int				nClientOffset			= floatForm.BandOffset.X;
								int				nWindowClientHeight		= floatForm.BandOffset.Y;
								ptToolCornerUnAdj.X					= floatForm.Location.X + (nClientOffset + Location.X);
								ptToolCorner.X						= ptToolCornerUnAdj.X;
								ptToolCornerUnAdj.Y					= floatForm.Location.Y + (nWindowClientHeight + Location.Y);
								ptToolCorner.Y							= ptToolCornerUnAdj.Y + ((Size.Height - 1) + nLocationAdjustment);
								Screen
									screen			= Screen.FromPoint(ptToolCorner);
								Rectangle
									recScreen		= screen.WorkingArea;
								// Make sure scrolling is off
								if (subBandPopup is PopupMenu)
									(subBandPopup as PopupMenu).ScrollMode				= false;
								// Make sure the submenu fits vertically
								if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
								{
									ptToolCorner.Y									= ptToolCorner.Y - ((Size.Height + subBandPopup.Size.Height) - 2);
									sharedSidePlacement								= ToolbarLayoutMode.Top;
									// if off the top of screen, fix it
									if (subBandPopup is PopupMenu)
									{
										if (ptToolCorner.Y < recScreen.Top)
										{
											int				nHeight					= 0;
											if (ptToolCornerUnAdj.Y - recScreen.Top > recScreen.Bottom - (ptToolCornerUnAdj.Y + Size.Height))
											{
												ptToolCorner.Y				= recScreen.Top;
												nHeight						= ptToolCornerUnAdj.Y - recScreen.Top;
											}
											else
											{
												sharedSidePlacement			= ToolbarLayoutMode.Bottom;
												ptToolCorner.Y				= (ptToolCornerUnAdj.Y + (Size.Height - 1)) + nLocationAdjustment;
												nHeight						= recScreen.Bottom - ptToolCorner.Y;
											}
											(subBandPopup as PopupMenu).EnableScrollMode(nHeight, 0);
										}
									}
								}
								// Make sure the submenu fits horizontally
								if ((ptToolCorner.X + subBandPopup.Size.Width) > recScreen.Right)
									ptToolCorner.X							= ptToolCorner.X - ((ptToolCorner.X + subBandPopup.Size.Width) - recScreen.Right);
								else if (ptToolCorner.X < recScreen.Left)
									ptToolCorner.X							= recScreen.Left;
							}
						}
					}
				}
				else
				{
					// Determine where the popup form is
					PopupForm				popupForm				= uiToolbarMgr.BandDockManager.FindPopupForm(ownerBand);
					if (popupForm != null)
					{
						// Get the parent location on screen
						int						nClientOffset				= (popupForm.Width - popupForm.ClientSize.Width) / 2;
						int						nWindowClientHeight			= popupForm.Height - popupForm.ClientSize.Height - nClientOffset;
						// Position the dropdown
						if (ownerBand is PopupMenu)
						{
							if (uiToolbarMgr.RightToLeftInternal)
							{
								// Position the menu dropdown.
								ptToolCorner.X			= popupForm.Location.X - subBandPopup.Size.Width + nClientOffset + 1;
								ptToolCorner.Y			= popupForm.Location.Y + (nWindowClientHeight + Location.Y);
								Screen								screen					= Screen.FromPoint(popupForm.Location);
								Rectangle								recScreen				= screen.WorkingArea;
								// Check bounds (left top in screen)
								if (ptToolCorner.X < recScreen.Left)
								{
									ptToolCorner.X			= popupForm.Location.X + ownerBand.Size.Width + nClientOffset - 1;
								}
								// Scroll the menu if it is taller than the screen
								if (subBandPopup is PopupMenu && subBandPopup.Size.Height > (recScreen.Height - 6))
								{
									ptToolCorner.Y			= recScreen.Top;
									(subBandPopup as PopupMenu).EnableScrollMode((recScreen.Height - 5), 0);
								}
								else
								{
									// Make sure scrolling is off
									if (subBandPopup is PopupMenu)
										(subBandPopup as PopupMenu).ScrollMode			= false;
									if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
									{
										ptToolCorner.Y			= ptToolCorner.Y - ((ptToolCorner.Y + subBandPopup.Size.Height) -
											recScreen.Bottom);
									}
								}
							}
							else
							{
								ptToolCorner.X			= popupForm.Location.X + ownerBand.Size.Width + nClientOffset - 1;
								ptToolCorner.Y			= popupForm.Location.Y + (nWindowClientHeight + Location.Y);
								Screen								screen					= Screen.FromPoint(ptToolCorner);
								Rectangle								recScreen				= screen.WorkingArea;
								// Check bounds (left top in screen)
								if ((ptToolCorner.X + subBandPopup.Size.Width) > recScreen.Right)
								{
									ptToolCorner.X			= ptToolCorner.X -
										((subBandPopup.Size.Width + popupForm.Width) - 2);
								}
								// Scroll the menu if it is taller than the screen
								if (subBandPopup is PopupMenu && subBandPopup.Size.Height > (recScreen.Height - 6))
								{
									ptToolCorner.Y			= recScreen.Top;
									(subBandPopup as PopupMenu).EnableScrollMode((recScreen.Height - 5), 0);
								}
								else
								{
									// Make sure scrolling is off
									if (subBandPopup is PopupMenu)
										(subBandPopup as PopupMenu).ScrollMode			= false;
									if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
									{
										ptToolCorner.Y			= ptToolCorner.Y - ((ptToolCorner.Y + subBandPopup.Size.Height) -
											recScreen.Bottom);
									}
								}
							}
						}
						else
						{
							// Position the tools (menu items)
							if (uiToolbarMgr.RightToLeftInternal)
							{
								// Non-menu popups place the dropdown beside the tool itself, two
								// pixels below the tool's top.
								ptToolCorner.X			= popupForm.Left + Location.X - subBandPopup.Size.Width + 1;
								ptToolCorner.Y			= popupForm.Top + Location.Y + 2;
								Screen			screen			= Screen.FromPoint(popupForm.Location);
								Rectangle		recScreen		= screen.WorkingArea;
								// Check bounds (left top in screen)
								if (ptToolCorner.X < recScreen.Left)
								{
									ptToolCorner.X			= popupForm.Left + Location.X + Size.Width - 1;
								}
								// Check bounds (bottom in screen)
								if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
								{
									ptToolCorner.Y			= ptToolCorner.Y - ((ptToolCorner.Y + subBandPopup.Size.Height) -
										recScreen.Bottom);
								}
							}
							else
							{
								ptToolCorner.X			= popupForm.Left + Location.X + Size.Width - 1;
								ptToolCorner.Y			= popupForm.Top + Location.Y + 2;
								Screen			screen			= Screen.FromPoint(ptToolCorner);
								Rectangle		recScreen		= screen.WorkingArea;
								// Check bounds (right in screen)
								if ((ptToolCorner.X + subBandPopup.Size.Width) > recScreen.Right)
								{
									ptToolCorner.X			= ptToolCorner.X - (subBandPopup.Size.Width + Size.Width - 2);
								}
								// Check bounds (bottom in screen)
								if ((ptToolCorner.Y + subBandPopup.Size.Height) > recScreen.Bottom)
								{
									ptToolCorner.Y			= ptToolCorner.Y - ((ptToolCorner.Y + subBandPopup.Size.Height) -
										recScreen.Bottom);
								}
							}
						}
					}
				}

				// if the position is known for a tool form, position it correctly,
				// so when the sub band pops up, it is clipped to the tool
				if (bPopSplitToolState)
				{
					// Position the tool form over the tool
					if (ownerBand is DockableBand)
					{
						// The tool form is drawn over the tool so the open dropdown looks attached
						// to it on the side given by SharedSide.
						Point		ptFormPos		= uiToolbarMgr.BandDockManager.GetDockedBandLocation(Location, ownerBand as DockableBand);
						ToolPopupForm		frmTool			= uiToolbarMgr.ToolForm;
						frmTool.DisplayTool					= this;
						frmTool.ClientSize					= Size;
						frmTool.Location					= ptFormPos;
						frmTool.SharedSide						= sharedSidePlacement;
						frmTool								= null;
					}
				}

				// Set values
				subBandPopup.FloatLocation								= ptToolCorner;
				subBandPopup.OwnerTool								= this;

				// Display the sub band
				if (sharedSidePlacement == ToolbarLayoutMode.Bottom || sharedSidePlacement == ToolbarLayoutMode.Right)
				{
					State						= ToolState.SubBandDisplayed;
					subBandShown				= true;
					if (bPopSplitToolState && (ownerBand is DockableBand))
					{
						objParent.SuspendLayout();
						uiToolbarMgr.ToolForm.Visible			= true;
						objParent.ResumeLayout();
					}
					subBandPopup.ShowWithAnimation((bUseAnimation));
				}
				else
				{
					subBandPopup.ShowWithAnimation((bUseAnimation));
					State							= ToolState.SubBandDisplayed;
					subBandShown					= true;
					if (bPopSplitToolState && (ownerBand is DockableBand))
					{
						objParent.SuspendLayout();
						uiToolbarMgr.ToolForm.Visible			= true;
						objParent.ResumeLayout();
					}
				}

				// Check the visible state of the band (can be hidden during popup)
				// and inform user code it was shown.
				if (subBandPopup.Visible)
					OnShownDropDown();
				else
					HideDropdown();
			}
		}

		/// <summary>
		/// Hides the dropdown from view (if it was displayed).
		/// </summary>
		public virtual void HideDropdown()
		{
			// ownerBand is dereferenced without a check, so a tool without a band cannot hide a
			// dropdown.
			subBandShown			= false;

			UiToolbarManager			uiToolbarMgr			= ownerBand.UiToolbarManager;

			// take down the dropdown
			if (subBandPopup != null)
			{
				// First unhighlights all the tools.
				int							n				= subBandPopup.Tools.Count;
				Tool						tool;
				for (int i=0; i<n; i++)
				{
					tool							= subBandPopup.Tools[i];

					// Unhighlight each tool first
					if (tool.SubBand != null)
					{
						if (tool.SubBand.Visible)
						{
							tool.HideDropdown();
						}
					}
					tool.State						= ToolState.Normal;
				}

				// Hide the band
				subBandPopup.Visible						= false;

				// Clear the overlapped tool
				subBandPopup.OwnerTool			= null;
			}

			// Stop painting a tool form if it is on
			if (ownerBand is DockableBand)
			{
				if (uiToolbarMgr.ToolForm.Visible)
					uiToolbarMgr.ToolForm.Visible			= false;
				State							= ToolState.Normal;
			}
		}

		/// <summary>
		/// Draws the text of the tool and the line under its accelerator.
		/// </summary>
		internal void DrawText(Point pt, Graphics g, Pen pn, Font fn, bool bHorizontal, bool bShiftDownLeft)
		{
			// A pressed look is drawn by shifting both the text and the accelerator underline one
			// pixel right and down.
			if (bShiftDownLeft)
				pt.Offset(1, 1);

			StringFormat		format			= new StringFormat(StringFormat.GenericTypographic);
			if (!bHorizontal)
				format.FormatFlags				= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.DirectionVertical;
			else
				format.FormatFlags				= StringFormatFlags.MeasureTrailingSpaces;
			// The text is drawn without the '&', and the underline is drawn separately when
			// separatorWidth is positive.
			g.DrawString(textWithoutAccelerator, fn, pn.Brush, pt.X, pt.Y, format);

			if (separatorWidth > 0)
			{
				Point			ptStart			= separatorStart;
				Point			ptEnd			= separatorEnd;
				if (bShiftDownLeft)
				{
					ptStart.Offset(1, 1);
					ptEnd.Offset(1, 1);
				}
				g.DrawLine(pn, ptStart, ptEnd);
			}
		}

		/// <summary>
		/// Counts down the adaptive UI counters of the other tools when this tool is used.
		/// </summary>
		internal void UpdateAdaptiveCounters()
		{
			// Counting is skipped while the band suppresses layout, so clicks during that time do
			// not age other tools.
			if (ParentBand == null || ParentBand.suppressLayout)
				return;

			if (Tools != null)
			{
				// Every tool in the collection, this one included, loses one use, stopping at
				// zero. This tool's own counter is then restored to its design-time value.
				foreach (Tool tool in Tools)
				{
					if (tool.AdaptiveUICounter > 0)
						tool.AdaptiveUICounter		-= 1;
				}
			}
			adaptiveUICounter					= designTimeAdaptiveUICounter;
		}

		internal bool IsMultiHitTestTool
		{
			get
			{
				return MultiHitTestTool;
			}
		}
		protected virtual bool MultiHitTestTool
		{
			get
			{
				return false;
			}
		}

		internal void RefreshTool()
		{
			Refresh();
		}
		protected virtual void Refresh()
		{
			if (ownerBand == null)
				return;

			UiToolbarManager		uiToolbarMgr		= ownerBand.UiToolbarManager;
			if (uiToolbarMgr == null)
				return;

			// Redraw happens only with AutoRedraw. A docked band in a row refreshes through its
			// row instead of through the band.
			if (uiToolbarMgr.AutoRedraw)
			{
				if (ownerBand is DockableBand && (ownerBand as DockableBand).RowLocation != null)
				{
					(ownerBand as DockableBand).RowLocation.SortBands();
					return;
				}
				ownerBand.Refresh();
			}
		}

		internal void InvokeToolDown()
		{
			ToolDown();
		}
		protected virtual void ToolDown()
		{
		}

		internal void InvokeGenerateClick()
		{
			GenerateClick();
		}
		protected virtual void GenerateClick()
		{
			UpdateAdaptiveCounters();
		}

		internal bool InvokeToolMove()
		{
			return ToolMove();
		}
		protected virtual bool ToolMove()
		{
			return false;
		}

		internal ToolHitTestValues InvokeHitTest(Point pt)
		{
			return HitTest(pt);
		}
		protected virtual ToolHitTestValues HitTest(Point pt)
		{
			Rectangle		rec			= Rectangle.Empty;
			rec.Location				= Location;
			rec.Size					= Size;
			// The default hit test is the tool's own rectangle; subclasses with several parts
			// override it.
			if (rec.Contains(pt))
				return ToolHitTestValues.Normal;
			return ToolHitTestValues.None;
		}

		[System.ComponentModel.Localizable(true)]
		[System.ComponentModel.Description("Gets or sets the image associated with this tool.")]
		[System.ComponentModel.Editor(typeof(ImageCapturer), typeof(System.Drawing.Design.UITypeEditor))]
		public virtual Image Image
		{
			get
			{
				// The base tool has no image; subclasses that store one override Image and
				// ShouldSerializeImage.
				return null;
			}
			set
			{
				// Even though the image is discarded here, setting it marks the tool dirty.
				dirtyFlag				= true;
			}
		}
		protected virtual bool ShouldSerializeImage()
		{
			return false;
		}
		protected virtual void ResetImage()
		{
			Image						= null;
		}
		protected virtual void ImageClone(Tool tool)
		{
			Image						= tool.Image;
		}

		internal void CleanUpIfNotKept()
		{
			if (!preserveOnCleanUp)
				CleanUp();
		}
		protected virtual void CleanUp()
		{
			// CleanUp is skipped for tools with preserveOnCleanUp set; see CleanUpIfNotKept.
			currentText					= string.Empty;
			textWithoutAccelerator		= string.Empty;
			textValue					= string.Empty;
			toolName					= string.Empty;
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		/// <summary>
		/// Gets or sets whether the size of this tool has to be recalculated.
		/// </summary>
		internal bool NeedsCalcSize
		{
			get
			{
				// A dirty tool always reports that it needs sizing, even after needsSizeCalc is
				// cleared.
				return needsSizeCalc || IsDirty;
			}
			set
			{
				needsSizeCalc			= value;
				// Requesting a resize also makes the owning band recompute its size and tool
				// locations; clearing the flag does not touch the band.
				if (value && ownerBand != null)
				{
					ownerBand.NeedsCalcSize			= true;
					ownerBand.NeedsLocationSet		= true;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether this tool has to be repainted.
		/// </summary>
		internal bool NeedsInvalidate
		{
			get
			{
				return needsRepaint;
			}
			set
			{
				needsRepaint			= value;
				if (value && ownerBand != null)
					ownerBand.NeedsInvalidate		= true;
			}
		}

		internal void InvokeCalcSize(Graphics graphics)
		{
			CalcSize(graphics);
		}
		protected virtual void CalcSize(Graphics graphics)
		{
		}

		internal void InvokeSetLocation(Point pt)
		{
			SetLocation(pt);
		}
		protected virtual void SetLocation(Point pt)
		{
			if (!locationPoint.Equals(pt))
			{
				locationPoint			= pt;
				NeedsInvalidate			= true;
			}
		}

		internal void InvokeResetImageReload()
		{
			ResetImageReload();
		}
		protected virtual void ResetImageReload()
		{
		}

		internal int InvokeGetTextWidth(Graphics graphics)
		{
			return GetTextWidth(graphics);
		}
		protected virtual int GetTextWidth(Graphics graphics)
		{
			return 0;
		}

		internal void InvokeSetPopupWidth(Graphics graphics, int width)
		{
			SetPopupWidth(graphics, width);
		}
		protected virtual void SetPopupWidth(Graphics graphics, int width)
		{
		}

		protected virtual bool ShouldSerializeSize()
		{
			return false;
		}
		#endregion

		#region Abstract methods, properties or events
		/// <summary>
		/// Gets or sets the size drwan in the tool.
		/// </summary>
		abstract public Size Size
		{
			get; set;
		}

		/// <summary>
		/// Draws the tool at the given point.
		/// </summary>
		internal abstract void Draw(Graphics theGraphics, Point point);

		/// <returns>
		/// A copy of this tool.
		/// </returns>
		abstract public Tool Clone();
		#endregion

		#region Command events

		/// <summary>
		/// Occurs when the mouse is clicked.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the mouse is clicked.")]
		public event System.EventHandler Click
		{
			add
			{
				clickHandler			+= value;
			}
			remove
			{
				clickHandler			-= value;
			}
		}

		/// <summary>
		/// Occurs when the mouse is double clicked.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the mouse is double clicked.")]
		public event System.EventHandler DblClick
		{
			add
			{
				dblClickHandler			+= value;
			}
			remove
			{
				dblClickHandler			-= value;
			}
		}

		/// <summary>
		/// Occurs when the mouse is moved.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the mouse is moved.")]
		public event System.Windows.Forms.MouseEventHandler MouseMove
		{
			add
			{
				mouseMoveHandler		+= value;
			}
			remove
			{
				mouseMoveHandler		-= value;
			}
		}

		/// <summary>
		/// Occurs when a mouse button is released.
		/// </summary>
		[System.ComponentModel.Description("Occurs when a mouse button is released.")]
		public event System.Windows.Forms.MouseEventHandler MouseUp
		{
			add
			{
				mouseUpHandler			+= value;
			}
			remove
			{
				mouseUpHandler			-= value;
			}
		}

		/// <summary>
		/// Occurs when a mouse button is pressed down.
		/// </summary>
		[System.ComponentModel.Description("Occurs when a mouse button is pressed down.")]
		public event System.Windows.Forms.MouseEventHandler MouseDown
		{
			add
			{
				mouseDownHandler		+= value;
			}
			remove
			{
				mouseDownHandler		-= value;
			}
		}

		/// <summary>
		/// Occurs when mouse enters the area of a tool.
		/// </summary>
		[System.ComponentModel.Description("Occurs when mouse enters the area of a tool.")]
		public event System.EventHandler MouseEnter
		{
			add
			{
				mouseEnterHandler		+= value;
			}
			remove
			{
				mouseEnterHandler		-= value;
			}
		}

		/// <summary>
		/// Occurs when the mouse leaves the area of a tool.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the mouse leaves the area of a tool.")]
		public event System.EventHandler MouseLeave
		{
			add
			{
				mouseLeaveHandler		+= value;
			}
			remove
			{
				mouseLeaveHandler		-= value;
			}
		}

		/// <summary>
		/// Occurs when the tool gains focus.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the tool gains focus.")]
		public event System.EventHandler GotFocus
		{
			add
			{
				gotFocusHandler			+= value;
			}
			remove
			{
				gotFocusHandler			-= value;
			}
		}

		/// <summary>
		/// Occurs when the tool loses focus.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the tool loses focus.")]
		public event System.EventHandler LostFocus
		{
			add
			{
				lostFocusHandler		+= value;
			}
			remove
			{
				lostFocusHandler		-= value;
			}
		}

		/// <summary>
		/// Occurs when a tool reset has been requested.
		/// </summary>
		[System.ComponentModel.Description("Occurs when a tool reset has been requested.")]
		public event System.EventHandler Reset
		{
			add
			{
				resetHandler			+= value;
			}
			remove
			{
				resetHandler			-= value;
			}
		}

		/// <summary>
		/// Occurs when the dropdown of the tool has shown.
		/// </summary>
		[System.ComponentModel.Description("Occurs when the dropdown of the tool has shown.")]
		public event ToolbarManagerEventHandler ShownDropDown
		{
			add
			{
				shownDropDownHandler	+= value;
			}
			remove
			{
				shownDropDownHandler	-= value;
			}
		}
		protected virtual void OnClick()
		{
			if (clickHandler != null)
			{
				clickHandler(this, System.EventArgs.Empty);
			}

			// Check to see if this tool has an associated command
			if (Command != null)
			{
				Command.RaiseExecuted();
			}
		}

		protected virtual void OnClick(Tool tl)
		{
			if (clickHandler != null)
			{
				// The sender is the given tool, which can differ from this one.
				clickHandler(tl, System.EventArgs.Empty);
			}

			// Check to see if this tool has an associated command
			if (Command != null)
			{
				Command.RaiseExecuted();
			}
		}

		internal void InvokeDblClick()
		{
			OnDblClick();
		}
		protected virtual void OnDblClick()
		{
			if (dblClickHandler != null)
			{
				dblClickHandler(this, System.EventArgs.Empty);
			}
		}

		internal void InvokeMouseMove(System.Windows.Forms.MouseButtons mb, int clicks, int x, int y, int delta)
		{
			OnMouseMove(mb, clicks, x, y, delta);
		}
		protected virtual void OnMouseMove(System.Windows.Forms.MouseButtons mb, int clicks, int x, int y, int delta)
		{
			if (mouseMoveHandler != null)
			{
				mouseMoveHandler(this, new MouseEventArgs(mb, clicks, x, y, delta));
			}
		}

		internal void InvokeMouseUp(System.Windows.Forms.MouseButtons mb, int clicks, int x, int y, int delta)
		{
			OnMouseUp(mb, clicks, x, y, delta);
		}
		protected virtual void OnMouseUp(System.Windows.Forms.MouseButtons mb, int clicks, int x, int y, int delta)
		{
			if (mouseUpHandler != null)
			{
				mouseUpHandler(this, new MouseEventArgs(mb, clicks, x, y, delta));
			}
		}

		internal void InvokeMouseDown(System.Windows.Forms.MouseButtons mb, int clicks, int x, int y, int delta)
		{
			OnMouseDown(mb, clicks, x, y, delta);
		}
		protected virtual void OnMouseDown(System.Windows.Forms.MouseButtons mb, int clicks, int x, int y, int delta)
		{
			if (mouseDownHandler != null)
			{
				mouseDownHandler(this, new MouseEventArgs(mb, clicks, x, y, delta));
			}
		}

		internal void InvokeMouseEnter()
		{
			OnMouseEnter();
		}
		protected virtual void OnMouseEnter()
		{
			if (mouseEnterHandler != null)
			{
				mouseEnterHandler(this, System.EventArgs.Empty);
			}
		}

		internal void InvokeMouseLeave()
		{
			OnMouseLeave();
		}
		protected virtual void OnMouseLeave()
		{
			if (mouseLeaveHandler != null)
			{
				mouseLeaveHandler(this, System.EventArgs.Empty);
			}
		}

		internal void InvokeGotFocus()
		{
			OnGotFocus();
		}
		protected virtual void OnGotFocus()
		{
			if (gotFocusHandler != null)
			{
				gotFocusHandler(this, System.EventArgs.Empty);
			}
		}

		internal void InvokeLostFocus()
		{
			OnLostFocus();
		}
		protected virtual void OnLostFocus()
		{
			if (lostFocusHandler != null)
			{
				lostFocusHandler(this, System.EventArgs.Empty);
			}
		}

		internal void InvokeReset()
		{
			OnReset();
		}
		protected virtual void OnReset()
		{
			if (resetHandler != null)
			{
				resetHandler(this, System.EventArgs.Empty);
			}
		}

		internal void InvokeShownDropDown()
		{
			OnShownDropDown();
		}
		protected virtual void OnShownDropDown()
		{
			if (shownDropDownHandler != null)
				shownDropDownHandler(this, new ToolbarManagerEventArgs());
		}

		private System.EventHandler												clickHandler;
		private System.EventHandler												dblClickHandler;
		private System.Windows.Forms.MouseEventHandler							mouseMoveHandler;
		private System.Windows.Forms.MouseEventHandler							mouseUpHandler;
		private System.Windows.Forms.MouseEventHandler							mouseDownHandler;
		private System.EventHandler												mouseEnterHandler;
		private System.EventHandler												mouseLeaveHandler;
		private System.EventHandler												gotFocusHandler;
		private System.EventHandler												lostFocusHandler;
		private System.EventHandler												resetHandler;

		#region ShownDropDown

		/// <summary>
		/// Event that indicates the dropdown of a tool has shown.
		/// </summary>
		private ToolbarManagerEventHandler																shownDropDownHandler;

		#endregion

		#endregion

		#region Internal members

		private Command																			command						= null;
		/// <summary>
		/// Band object that this tool is contained by
		/// </summary>
		protected Band																ownerBand						= null;

		private ToolCollection															toolCollection						= null;

		#endregion

		#region Private members

		/// <summary>
		/// Number of times remaining that this tool is shown before it is hidden by the adaptive UI
		/// </summary>
		private int												adaptiveUICounter								= 0;
		/// <summary>
		/// Internal value that takes precedence for designtime adaptive ui features.
		/// </summary>
		private int												designTimeAdaptiveUICounter						= 0;

		/// <summary>
		/// Object that contains data about the tool
		/// </summary>
		private object											tag									= null;

		/// <summary>
		/// Saves off the design time ui change service when on the Site property
		/// </summary>
		private System.ComponentModel.Design.IComponentChangeService		componentChangeService				= null;
		#endregion

		#region Location and size of the tools

		/// <summary>
		/// Extra spacing of the tool.
		/// </summary>
		protected int											extraSpacing;

		/// <summary>
		/// Width of the line drawn under the text.
		/// </summary>
		protected int											separatorWidth;
		#endregion

		// Used for accessibility
		private System.Windows.Forms.AccessibleObject							accessibilityObject						= null;

		private class PopupToolAccessibility : System.Windows.Forms.AccessibleObject
		{
			private Tool tool;

			public PopupToolAccessibility(Tool tool)
			{
				this.tool					= tool;
			}

			public override System.Windows.Forms.AccessibleRole Role
			{
				get
				{
					// In popups, edit tools report ComboBox and all others except static text
					// report MenuItem.
					if (tool is EditTool)
						return System.Windows.Forms.AccessibleRole.ComboBox;
					else if (tool is StaticTool)
						return System.Windows.Forms.AccessibleRole.StaticText;
					return System.Windows.Forms.AccessibleRole.MenuItem;
				}
			}

			public override string Name
			{
				get
				{
					// An edit tool's accessible name is the current content of its text box, not
					// its caption.
					if (tool is EditTool)
						return (tool as EditTool).TextBoxControl.Text;
					return tool.Text;
				}
			}

			public override System.Drawing.Rectangle Bounds
			{
				get
				{
					Rectangle				recFloating			= Rectangle.Empty;
					recFloating.Location						= tool.Location;
					recFloating.Size							= tool.Size;
					// Bounds are in screen coordinates: the tool offset plus the band's location
					// plus the popup form's location.
					PopupForm				form				= tool.ParentBand.UiToolbarManager.BandDockManager.FindPopupForm(tool.ParentBand);
					recFloating.Offset(tool.ParentBand.Location.X + form.Location.X,
							tool.ParentBand.Location.Y + form.Location.Y);
					return recFloating;
				}
			}

			public override System.Windows.Forms.AccessibleStates State
			{
				get
				{
					// Selected and Focused are always reported. Enabled state chooses between
					// HotTracked and Unavailable.
					return (tool.Enabled)
						?
						(base.State | AccessibleStates.HotTracked | AccessibleStates.Selected | AccessibleStates.Focused)
						:
						(base.State | AccessibleStates.Unavailable | AccessibleStates.Selected | AccessibleStates.Focused);
				}
			}
		}

		private class DockedToolAccessibility : System.Windows.Forms.AccessibleObject
		{
			private Tool tool;

			public DockedToolAccessibility(Tool tool)
			{
				this.tool					= tool;
			}

			public override System.Windows.Forms.AccessibleRole Role
			{
				get
				{
					if (tool is EditTool)
						return System.Windows.Forms.AccessibleRole.Text;
					else if (tool is StaticTool)
						return System.Windows.Forms.AccessibleRole.StaticText;
					else if (tool.ParentBand != null && tool.ParentBand is Menubar)
						return System.Windows.Forms.AccessibleRole.MenuItem;
					return System.Windows.Forms.AccessibleRole.PushButton;
				}
			}

			public override string Name
			{
				get
				{
					if (tool is EditTool)
						return (tool as EditTool).TextBoxControl.Text;
					return tool.Text;
				}
			}

			public override System.Drawing.Rectangle Bounds
			{
				get
				{
					Rectangle				recFloating			= Rectangle.Empty;
					recFloating.Location						= tool.Location;
					recFloating.Size							= tool.Size;

					// Docked tools are mapped through the dock manager; floating tools are offset
					// by the band and window location.
					if ((tool.ParentBand as DockableBand).DockingArea != DockAreaTypes.Floating)
					{
						Dock			dckArea					= tool.ParentBand.UiToolbarManager.BandDockManager.GetDock((tool.ParentBand as DockableBand).DockingArea);
						recFloating.Location					= tool.ParentBand.UiToolbarManager.BandDockManager.GetDockedBandLocation(
							recFloating.Location, tool.ParentBand as DockableBand);
					}
					else
					{
						FloatingWindow	form				= tool.ParentBand.UiToolbarManager.BandDockManager.FindFloatingForm(tool.ParentBand);
						recFloating.Offset(tool.ParentBand.Location.X + form.Location.X,
							tool.ParentBand.Location.Y + form.Location.Y);
					}

					return recFloating;
				}
			}

			public override System.Windows.Forms.AccessibleStates State
			{
				get
				{
					return (tool.Enabled)
						?
						(base.State | AccessibleStates.HotTracked | AccessibleStates.Selected | AccessibleStates.Focused)
						:
						(base.State | AccessibleStates.Unavailable | AccessibleStates.Selected | AccessibleStates.Focused);
				}
			}
		}

		internal System.Windows.Forms.AccessibleObject AccessibilityObject
		{
			get
			{
				if (accessibilityObject == null)
				{
					// The kind of accessible object is fixed on first use by the owner band's type
					// at that moment.
					if (ownerBand is DockableBand)
						accessibilityObject		= new DockedToolAccessibility(this);
					else
						accessibilityObject		= new PopupToolAccessibility(this);
				}
				return accessibilityObject;
			}
		}
	}
}
