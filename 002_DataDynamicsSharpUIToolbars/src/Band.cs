/*
 * Band is the abstract base for a strip that holds Tool objects. It keeps the tool collection, the
 * appearance and layout settings, and the events raised when the band opens, closes, gets mouse
 * input, changes focus or is painted. A layout is saved and loaded in binary or XML form. The
 * band's own settings go first (SaveInternal/SaveXml), then the tool names, then each tool's type
 * and data. Loading reads the same order: it removes tools the layout does not name, then moves or
 * creates the named ones. Most property setters mark the band dirty, raise the
 * needsCalcSize/needsLocationSet/needsInvalidate flags and call Refresh, which subclasses override
 * to repaint. Drawing runs DrawBack, DrawBorder, DrawTools and DrawAdornments in that order, then
 * raises CustomDraw.
 */
using System;
using System.IO;
using System.Text;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml;
using System.Reflection;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel.Design;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Abstract component that subclasses turn into real bands. IComparable sorts bands by name,
	/// with PopupBand after DockableBand, and Equals and GetHashCode build on that comparison.
	/// </summary>
	[Designer("DataDynamics.SharpUI.Toolbars.Design.BandDesigner, SharpUI.Toolbars.Design", typeof(IDesigner))]
	[DesignerSerializer("DataDynamics.SharpUI.Toolbars.Design.BandCodeDomSerializer, SharpUI.Toolbars.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design")]
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	[RefreshProperties(RefreshProperties.All)]
	[Description("A base object that contains multiple Tool objects."),
	DefaultProperty("Tools")]
	public abstract class Band : Component, IComparable
    {
        #region band events
        /// <summary>
        /// Raised through OnOpen when Visible is set to true. A handler that sets Cancel on the
        /// event args keeps the band hidden.
        /// </summary>
        [Description("Occurs when a Band is about to be opened.")]
        public event ToolbarManagerEventHandler Open;

		/// <summary>
		/// Raised through OnClose when Visible is set to false. A handler that sets Cancel keeps
		/// the band visible.
		/// </summary>
		[Description("Occurs when a Band is about to be closed.")]
		public event ToolbarManagerEventHandler Close;

		[Description("Occurs when a mouse button is pressed down.")]
		public event MouseEventHandler MouseDown;

		[Description("Occurs when a mouse button is released.")]
		public event MouseEventHandler MouseUp;

		[Description("Occurs when the mouse is moved.")]
		public event MouseEventHandler MouseMove;

		[Description("Occurs when the mouse is clicked.")]
		public event EventHandler Click;

		[Description("Occurs when the mouse is double clicked.")]
		public event EventHandler DblClick;

		[Description("Occurs when a band reset has been requested.")]
		public event EventHandler Reset;

		[Description("Occurs when the band gains focus.")]
		public event EventHandler GotFocus;

		[Description("Occurs when the band loses focus.")]
		public event EventHandler LostFocus;

		[Description("Occurs when a band has been repainted.")]
		public event PaintEventHandler CustomDraw;

		/// <summary>
		/// Raised through OnDockAreaChange. The Cancel flag on its args is not read back; the
		/// method's result is the band's IsDirty value after the handlers run.
		/// </summary>
		[Description("Occurs when a band is about to change Dock locations.")]
        public event ToolbarManagerEventHandler DockAreaChange;

        /// <summary>
        /// Internal entry point, so other classes in the assembly can start the protected virtual
        /// handler. Each Raise* method below follows the same pattern, which lets subclasses
        /// override the On* method without exposing it.
        /// </summary>
        internal bool RaiseDockAreaChange()
        {
            return OnDockAreaChange();
        }

        /// <summary>
        /// Sets IsDirty before raising the event. A handler can clear it again through the public
        /// IsDirty property, and the return value reflects that. With no handler, the result is
        /// always true.
        /// </summary>
        protected virtual bool OnDockAreaChange()
        {
            IsDirty = true;

            if (DockAreaChange != null)
            {
                ToolbarManagerEventArgs e = new ToolbarManagerEventArgs();
                DockAreaChange(this, e);
            }

            return IsDirty;
        }

        internal bool RaiseOpen()
        {
            return OnOpen();
        }

		/// <summary>
		/// Returns false only when a handler set Cancel. With no subscribers it returns true, so
		/// the Visible setter keeps the new value.
		/// </summary>
		protected virtual bool OnOpen()
		{
			if (Open != null)
			{
				ToolbarManagerEventArgs e = new ToolbarManagerEventArgs();
				Open(this, e);
				return ! e.Cancel;
			}
			return true;
			
		}
        
        internal bool RaiseClose()
        {
            return OnClose();
        }

		/// <summary>
		/// Mirrors OnOpen: true unless a Close handler sets Cancel. The Visible setter restores
		/// visibility when this returns false.
		/// </summary>
		protected virtual bool OnClose()
		{
			if (Close != null)
			{
				ToolbarManagerEventArgs e = new ToolbarManagerEventArgs();
                Close(this, e);
				return ! e.Cancel;
			}
			return true;
		}

		/// <summary>
		/// Takes raw mouse values and builds a new MouseEventArgs each time, so callers in the
		/// assembly need not build the args themselves.
		/// </summary>
		internal void RaiseMouseDown(MouseButtons mb, int clicks, int x, int y, int delta)
		{
			OnMouseDown(mb, clicks, x, y, delta);
		}

		protected virtual void OnMouseDown(MouseButtons mb, int clicks, int x, int y, int delta)
		{
			if (MouseDown != null)
			{
				MouseDown(this, new MouseEventArgs(mb, clicks, x, y, delta));
			}
		}

		internal void RaiseMouseUp(MouseButtons mb, int clicks, int x, int y, int delta)
		{
			OnMouseUp(mb, clicks, x, y, delta);
		}

		protected virtual void OnMouseUp(MouseButtons mb, int clicks, int x, int y, int delta)
		{
			if (MouseUp != null)
			{
				MouseUp(this, new MouseEventArgs(mb, clicks, x, y, delta));
			}
		}

		internal void RaiseMouseMove(MouseButtons mb, int clicks, int x, int y, int delta)
		{
			OnMouseMove(mb, clicks, x, y, delta);
		}

		protected virtual void OnMouseMove(MouseButtons mb, int clicks, int x, int y, int delta)
		{
			if (MouseMove != null)
			{
				MouseMove(this, new MouseEventArgs(mb, clicks, x, y, delta));
			}
		}

		internal void RaiseClick()
		{
			OnClick();
		}

		protected virtual void OnClick()
		{
			if (Click != null)
			{
				Click(this, EventArgs.Empty);
			}
		}

		internal void RaiseDblClick()
		{
			OnDblClick();
		}

		protected virtual void OnDblClick()
		{
			if (DblClick != null)
			{
				DblClick(this, EventArgs.Empty);
			}
		}

		internal void RaiseReset()
		{
			OnReset();
		}

		protected virtual void OnReset()
		{
			if (Reset != null)
			{
				Reset(this, EventArgs.Empty);
			}
		}


		internal void RaiseGotFocus()
		{
			OnGotFocus();
		}

		protected virtual void OnGotFocus()
		{
			if (GotFocus != null)
			{
				GotFocus(this, EventArgs.Empty);
			}
		}

		internal void RaiseLostFocus()
		{
			OnLostFocus();
		}

		protected virtual void OnLostFocus()
		{
			if (LostFocus != null)
			{
				LostFocus(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Wraps the graphics and the drawing rectangle in PaintEventArgs. Draw calls this last, so
		/// CustomDraw handlers paint on top of the back, border, tools and adornments.
		/// </summary>
		internal void RaiseCustomDraw(Graphics g, Rectangle rect)
		{
			OnCustomDraw(new PaintEventArgs(g, rect));
		}

		protected virtual void OnCustomDraw(PaintEventArgs e)
		{
			if (CustomDraw != null)
			{
				CustomDraw(this, e);
			}
        }
        #endregion //band events

        #region layout tags
        /// <summary>
        /// Each tag is a short that marks one setting in the binary layout. SaveInternal writes the
        /// tag and then the value, and LoadInternal switches on the tag to know what to read.
        /// Changing a value stops layouts already saved with the old value from loading that
        /// setting.
        /// </summary>
        private const short TagAllowCustomize = 10;
        private const short TagEnabled = 257;
        private const short TagName = 262;
        private const short TagText = 264;
        private const short TagBackImage = 268;
        private const short TagAutoSize = 516;
        private const short TagVisible = 517;
        private const short TagToolsHPadding = 521;
        private const short TagToolsHSpacing = 522;
        private const short TagToolsVPadding = 523;
        private const short TagToolsVSpacing = 524;
        private const short TagCaptionStyle = 529;
        private const short TagCaptionAlignment = 530;
        private const short TagToolsOverflow = 531;
        private const short TagSizeWidth = 535;
        private const short TagSizeHeight = 536;
        private const short TagBandMargins = 543;
        private const short TagAllowQuickCustomize = 544;
        private const short TagAllowReset = 545;
        /// <summary>
        /// Marks the end of the band's settings in the binary stream. LoadInternal loops until it
        /// reads this tag.
        /// </summary>
        private const short TagBandEnd = 4095;
        #endregion

        /// <summary>
        /// Static and mutable, so a change here applies to every band in the process.
        /// </summary>
        internal static int DefaultSpacing = 10;
        internal static int BorderWidth = 6;
        internal static int GrabWidth = 11;
        internal static int SeparatorWidth = 3;

        /// <summary>
        /// Can be null until it is assigned. The UiToolbarManager getter fills it lazily from the
        /// BandsLocation collection when that collection has a manager.
        /// </summary>
        protected UiToolbarManager toolbarManager;
        private Tool m_oOwnerTool;
        /// <summary>
        /// The BandCollection this band belongs to. It is the fallback source for the manager when
        /// toolbarManager is null.
        /// </summary>
        private BandCollection m_oBandsLocation;
        /// <summary>
        /// The live tool collection. SetTools can replace it, and CleanUp disposes it and sets it
        /// to null, so code that runs after CleanUp must expect null.
        /// </summary>
        protected ToolCollection tools;
        /// <summary>
        /// Created on first use by MergedTools, with no manager.
        /// </summary>
        private ToolCollection m_oMergedTools;
        private object m_objTag;
        protected int lengthHorizDisplay;
        protected int lengthVertDisplay;
        protected int lengthHorizFloat;
        protected int lengthVertFloat;
        /// <summary>
        /// Compared with Equals in the Margins setter and written with ToString in both save
        /// formats. The loaders read that text back with BandMarginsConverter.
        /// </summary>
        private BandMargins m_oMargins;

        internal bool isPinned = false;

		internal bool isLocked = false;
		protected int defaultHeight = 20;
		private int m_nGrabBandOffset = 0;

		private bool m_AutoSize = true;

		/// <summary>
		/// Abstract navigation helpers. Each subclass decides how tools are ordered for moving to
		/// the next or previous tool.
		/// </summary>
		internal abstract Tool GetNextTool(Tool tool);
		internal abstract Tool GetPreviousTool(Tool tool);

		/// <summary>
		/// The base State property neither reads nor writes this field; subclasses that override
		/// State may use it.
		/// </summary>
		internal PaneContentKind state = PaneContentKind.None;

		private CaptionStyles m_eCaptionStyle = CaptionStyles.None;

		private CaptionAlignments m_eCaptionAlignment = CaptionAlignments.Near;
		private bool m_bVisible = true;

		private int m_nToolsHPadding = 0;
		private int m_nToolsHSpacing = 0;
		private int m_nToolsVPadding = 0;
		private int m_nToolsVSpacing = 0;

		private bool m_bEnabled = true;

        internal bool hasFocus = false;

        private ToolOverflowTypes m_eToolsOverflow = ToolOverflowTypes.DisplayMoreTools;

        protected bool useAnimation = false;
        private bool m_bBuiltIn = true;
        private bool m_bAllowCustomize = true;
        private bool m_bAllowQuickCustomize = true;
        private bool m_bAllowReset = true;
        /// <summary>
        /// Starts true, so a new band counts as needing size, location and invalidation. The
        /// NeedsCalcSize/NeedsInvalidate/NeedsLocationSet getters OR this flag in. ClearDirtyTools
        /// resets it.
        /// </summary>
        private bool m_bDirty = true;
        /// <summary>
        /// Layout flags that property setters raise. Subclass layout code reads them through the
        /// Needs* properties to decide what to recompute.
        /// </summary>
        protected bool needsCalcSize = true;
        protected bool needsInvalidate = true;
        protected bool needsLocationSet = true;
        internal bool suppressLayout = false;

		// these are all the rectangles for all the different hit test areas.
        protected Rectangle moreToolsArea = Rectangle.Empty;
		protected Rectangle grabHandleArea = Rectangle.Empty;

		protected Rectangle mdiIconArea = Rectangle.Empty;
		protected Rectangle mdiMinArea = Rectangle.Empty;
		protected Rectangle mdiRestoreArea = Rectangle.Empty;
		protected Rectangle mdiCloseArea = Rectangle.Empty;
        protected Rectangle captionArea = Rectangle.Empty;

		/// <summary>
		/// Only its Location is exposed, through the read-only Location property.
		/// </summary>
		protected Rectangle locationRect = new Rectangle();
		protected Size bandSize = new Size();
		private string m_strKey;
		private string m_strText = String.Empty;
		protected Image backgroundPicture;
		protected Bitmap scaledBackground;

        internal Band()
        {
            // At this point toolbarManager and m_oBandsLocation are both null, so the collection
            // starts without a manager. The UiToolbarManager setter pushes the manager into it
            // later.
            this.tools = new ToolCollection(this.UiToolbarManager, this);
            // The handler is removed again in CleanUp. In this class HandleToolsChanged does
            // nothing, so the subscription only matters if that method gains a body.
            this.tools.CollectionChanged += new EventHandler(this.HandleToolsChanged);
        }

        /// <summary>
        /// Copy constructor. CopyFrom takes the settings and event handlers, then each source tool
        /// has its Tools collection pointed at this band's collection before it is added here.
        /// </summary>
        internal Band(Band bnd)
            : this()
        {
            this.CopyFrom(bnd);

            foreach (Tool tool in bnd.Tools)
            {
                tool.Tools = this.Tools;
                this.Tools.Add(tool);
            }
        }

        /// <summary>
        /// Most settings go straight into fields, so no dirty flags are raised, Refresh is not
        /// called and no change is recorded. BackgroundPicture and Size go through their setters.
        /// m_AutoSize is copied first so that the Size setter checks the copied value: a source
        /// with AutoSize false passes its size through, and one with AutoSize true leaves bandSize
        /// unchanged.
        /// </summary>
        internal void CopyFrom(Band band)
        {
            // copy the band proper
            this.toolbarManager = band.UiToolbarManager;
            this.m_AutoSize = band.AutoSize;
            // The cast needs the source picture to be a Bitmap or null. The setter also rebuilds
            // the scaled background and records the change with the manager.
            this.BackgroundPicture = (Bitmap)band.BackgroundPicture;
            this.m_strText = band.Text;                     // ok to assignment
            this.m_eCaptionAlignment = band.CaptionAlignment;   // ok to assignment
            this.m_eCaptionStyle = band.CaptionStyle;           // ok to assignment
            this.m_bEnabled = band.Enabled;                 // ok to assignment 
            this.m_nGrabBandOffset = band.GrabBandOffset;   // ok to assignment
            this.m_oMargins = band.Margins;                 // ok to assignment
            this.m_strKey = band.Name;                      // ok to assignment
            this.Size = band.Size;
            this.m_nToolsHPadding = band.ToolsHPadding;     // ok to assignment
            this.m_nToolsVPadding = band.ToolsVPadding;     // ok to assignment
            this.m_nToolsHSpacing = band.ToolsHSpacing;     // ok to assignment
            this.m_nToolsVSpacing = band.ToolsVSpacing;     // ok to assignment
            this.m_eToolsOverflow = band.ToolsOverflow;     // ok to assignment
            this.m_bVisible = band.Visible;                 // ok to assignment
            // events
            this.MouseDown = band.MouseDown;
            this.MouseMove = band.MouseMove;
            this.MouseUp = band.MouseUp;
            this.Open = band.Open;
            this.Close = band.Close;
            this.CustomDraw = band.CustomDraw;
            this.Click = band.Click;
            this.DblClick = band.DblClick;
            this.DockAreaChange = band.DockAreaChange;
            this.GotFocus = band.GotFocus;
            this.LostFocus = band.LostFocus;
            this.Reset = band.Reset;
        }

        //needed by serializer for namecreationservice
		[Browsable(false)]
		public System.Collections.ArrayList SubComponents
		{
			// Builds a new ArrayList on each call, so callers get a snapshot of the tools and
			// adding to the list does not change the band.
			get
			{
				System.Collections.ArrayList list = new System.Collections.ArrayList();
				int nCount = this.tools.Count;
                for (int i = 0; i < nCount; i++)
				{
					list.Add(this.tools[i]);
				}
				return list;
			}
		}
		/// <summary>
		/// Reacts only to renames of this component. It takes the site name straight into m_strKey,
		/// which skips the Name setter's uniqueness check and dirty marking.
		/// </summary>
		private void OnRenamed(object sender, ComponentRenameEventArgs e)
		{
			if (e.Component == this && this.Site != null)
			{
				m_strKey = this.Site.Name;
			}
		}

        /// <summary>
        /// When the designer adds this band, UpdateNameFromSite syncs the key (and an empty Text)
        /// with the site name.
        /// </summary>
        void OnAdded(object sender, ComponentEventArgs e)
        {
            if (object.ReferenceEquals(e.Component, this))
            {
                UpdateNameFromSite();
            }
        }

        [Description("Overridden. Gets or sets the site of the control.")]
        public override ISite Site
        {
            get
            {
                return base.Site;
            }
            // After the base site is assigned, the band subscribes to rename and add notifications
            // when the site provides an IComponentChangeService. Outside a designer GetService
            // finds no such service and nothing is hooked.
            set
            {
                base.Site = value;
                IComponentChangeService cs = (this.GetService(typeof(IComponentChangeService)) as IComponentChangeService);
                if (cs != null)
                {
                    cs.ComponentRename += new ComponentRenameEventHandler(this.OnRenamed);
                    cs.ComponentAdded += new ComponentEventHandler(this.OnAdded);
                }
            }
        }

		/// <summary>
		/// Any format other than Binary is read as XML. AutoRedraw is switched off while settings
		/// and tools load, so tool changes do not repaint one by one. It is restored to its earlier
		/// value at the end.
		/// </summary>
		public void Load(MemoryStream memStream, FileFormat format)
		{
			if(!(format == FileFormat.Binary))
			{
				bool oldAutoRedraw = this.UiToolbarManager.AutoRedraw;
				this.UiToolbarManager.AutoRedraw = false;

				XmlTextReader reader = null;
				try
				{
					reader = new XmlTextReader (memStream);
					// Clearing the resolver stops the reader from fetching external resources that
					// the document refers to.
					reader.XmlResolver = null;
				}
				catch(System.Xml.XmlException)
				{
					// Parse failures are reported as FileLoadException for both reader creation
					// and document loading. Callers catch one exception type for a malformed
					// layout.
					throw new FileLoadException("Invalid Layout format");
				}
        
			
				XmlDocument doc = new XmlDocument();
       
				try
				{
					doc.Load(reader);
				}
				catch(System.Xml.XmlException)
				{
					throw new FileLoadException("Invalid Layout format");
				}     

                // Save writes the band as the root's first child, named after the band, followed
                // by a Tools element. For <SharpUIBandLayout><toolbar1
                // .../><Tools/></SharpUIBandLayout>, LoadXml gets toolbar1. If the first child is
                // missing, is not an element or is named Tools, the root itself is passed instead.
                XmlElement bandElement = doc.DocumentElement.FirstChild as XmlElement;
                this.LoadXml((bandElement != null && bandElement.Name != "Tools") ? bandElement : doc.DocumentElement);

                // Looks for the first child named Tools and stops there. If that node is not an
                // element, the loop exits without loading any tools.
                int count = doc.DocumentElement.ChildNodes.Count;
                for (int i = 0; i < count; i++)
                {
                    if (string.Equals(doc.DocumentElement.ChildNodes[i].Name, "Tools", StringComparison.Ordinal))
                    {
                        XmlNode toolsNode = doc.DocumentElement.ChildNodes[i];
                        if (toolsNode.NodeType != XmlNodeType.Element)
                            break;

                        this.LoadToolsXml((XmlElement)toolsNode);
                        break;
                    }
                }

                this.UiToolbarManager.AutoRedraw = oldAutoRedraw;
            }
			else
			{
				// binary
				bool oldAutoRedraw = this.UiToolbarManager.AutoRedraw;
				this.UiToolbarManager.AutoRedraw = false;
				// Unicode encoding matches the BinaryWriter in Save, so length-prefixed strings
				// read back exactly as they were written.
				BinaryReader reader = new BinaryReader(memStream, System.Text.Encoding.Unicode);
				// The order is fixed: LoadInternal reads settings up to TagBandEnd, and then
				// LoadToolsInternal reads the tool section that Save wrote right after them. The
				// trailing TagBandEnd that Save writes after the tools is left unread here.
				this.LoadInternal(reader);

				this.LoadToolsInternal(reader);

				this.UiToolbarManager.AutoRedraw = oldAutoRedraw;
                // Closing the BinaryReader also closes the underlying stream. After a binary load
                // the caller's MemoryStream is closed; after an XML load it stays open.
                reader.Close();
            }
        }
        
        /// <summary>
        /// Throws FileNotFoundException when the path does not exist. Otherwise the whole file is
        /// copied into a MemoryStream because the loader works on MemoryStream. Note that
        /// Load(string) defaults to XML, while Load(MemoryStream) defaults to binary.
        /// </summary>
        public void Load(string filename, FileFormat format)
		{
			if (!System.IO.File.Exists(filename))
				throw new FileNotFoundException("File not found");

			FileStream file = System.IO.File.OpenRead(filename);
			byte[] data = new byte[(int)file.Length];
			file.Read(data, 0, (int)file.Length);
			MemoryStream memStream = new MemoryStream(data);
			this.Load(memStream, format);
			memStream.Close();
			file.Close();
		}
        
		public void Load(MemoryStream memStream)
		{
			this.Load(memStream, FileFormat.Binary);
		}
        
		/// <summary>
		/// Stream layout: a count, then that many tool names, then for each tool a type name, a
		/// location index, a band key and the tool's own data. The names are read first so tools
		/// missing from the layout can be removed before any data is applied. Empty names stay in
		/// nameList to keep positions aligned, but they never go into removeList.
		/// </summary>
		private void LoadToolsInternal(BinaryReader binReader)
		{
			int toolCount = binReader.ReadInt32();
			int i = 0;
			ArrayList removeList = new ArrayList();
			ArrayList nameList = new ArrayList();
			string trimmedname;
			while (i < toolCount)
			{
				trimmedname = binReader.ReadString();
				nameList.Add(trimmedname);
				if (trimmedname != "")
				{
					removeList.Add(trimmedname);
				}
				i ++;
			}

            Tool currnetTool;

            //remove any tool first
            for (int j = this.tools.Count - 1; j >= 0; j--)
            {
                currnetTool = this.tools[j];
                if (removeList.Contains(currnetTool.Name) == false)
                {
                    currnetTool.CleanUpIfNotKept();
                    this.tools.RemoveAt(j);
                }
            }

			i = 0;
			while (i < toolCount)
			{
				//find that tool in the Tools collection by key
				currnetTool = this.toolbarManager.Bands.FindTool(nameList[i].ToString());
                i++;
				// The type name is read for every entry, even for tools found by name, to keep the
				// stream aligned for the fields that follow.
				string toolTypeStr = binReader.ReadString();//serialize this item

				//if non existing tool, then use reflection to create a instance
				if (currnetTool == null)
				{
					if (toolTypeStr != null && toolTypeStr.Length > 0)
					{
						// The saved name comes from GetType().ToString(), which has no assembly
						// part. Type.GetType therefore finds it only in the calling assembly or
						// the core library, and returns null otherwise.
						Type currentType = System.Type.GetType(toolTypeStr);
						//then create the tool on the fly 
						if (currentType != null)
						{
							ConstructorInfo constructor = currentType.GetConstructor(new Type[] {});
							// A new tool is created only when the type has a public parameterless
							// constructor and derives from Tool.
							if (constructor != null && typeof(Tool).IsAssignableFrom(currentType))
							{
								Object toolObj = constructor.Invoke(new object[] {});
								currnetTool = toolObj as Tool;
							}

							if (currnetTool == null)
							{
								// The type cannot be built as a Tool, so its location, band key
								// and data are read past. The next entry then starts at the right
								// place.
								SkipToolBinary(binReader);
								continue;
							}

							int nLocationIndex = binReader.ReadInt32();
							string strBandKey = binReader.ReadString();
							// Indexes outside 0..Count-1 mean "append". For example, index 5 with
							// three tools adds the tool at position 3, and index 1 inserts it
							// before the current second tool.
							if( nLocationIndex < 0 || nLocationIndex >= this.tools.Count )
							{
								this.tools.Add(currnetTool);
							}
							else
							{
								this.tools.Insert(nLocationIndex, currnetTool);
							}
							// The tool's own data is read after it is placed in the collection, so
							// LoadBinary runs with the tool already inside this band.
							currnetTool.LoadBinary(binReader);
						}
						else
						{
							SkipToolBinary(binReader);
						}
					}
				}
				else //otherwisw, deserialize that item
				{
					// An existing tool is first detached from its current band. preserveOnCleanUp
					// is raised only around this Remove call and then lowered, so the flag covers
					// just this detachment.
					if (currnetTool.ParentBand != null)
					{
						currnetTool.preserveOnCleanUp = true;
						currnetTool.ParentBand.Tools.Remove(currnetTool);
						currnetTool.preserveOnCleanUp = false;
					}

					int nLocationIndex = binReader.ReadInt32();
					string strBandKey = binReader.ReadString();
					if( nLocationIndex < 0 || nLocationIndex >= this.tools.Count )
					{
						this.tools.Add(currnetTool);
					}
					else
					{
						this.tools.Insert(nLocationIndex, currnetTool);
					}
					currnetTool.LoadBinary(binReader);
				}
            }
        }

        /// <summary>
        /// Reads past the location index, band key and data of a tool that is not created, so the
        /// next tool is read from its own start. The data is read into a plain ButtonTool, which
        /// reads all that a tool without tags of its own saves.
        /// </summary>
        internal static void SkipToolBinary(BinaryReader binReader)
        {
            binReader.ReadInt32();
            binReader.ReadString();
            new ButtonTool().LoadBinary(binReader);
        }

        /// <summary>
        /// XML version of LoadToolsInternal. Each child element of Tools is one tool: the element
        /// name is looked up in this band's own Tools, and the Name attribute decides which current
        /// tools are kept. Placement uses the BandHost attribute to find the target band through
        /// the manager. If no band matches, the tool is not inserted anywhere but still loads its
        /// XML.
        /// </summary>
        private void LoadToolsXml(XmlElement elToolsNode)
        {
            int toolCount = elToolsNode.ChildNodes.Count;
            ArrayList removeList = new ArrayList();
            string trimmedname;
            for (int i = 0; i < toolCount; i++)
            {
                XmlNode toolNode = elToolsNode.ChildNodes[i];
                if (toolNode.NodeType == XmlNodeType.Element)
                {
                    // Reset for each element, so an element without a Name attribute is not kept
                    // under the previous element's name.
                    trimmedname = "";
                    if (ImageSerializer.XmlAttributeHelper.TryGetString((XmlElement)toolNode, "Name", ref trimmedname))
                    {
                        if (trimmedname != "")
                        {
                            removeList.Add(trimmedname);
                        }
                    }
                }
            }
            
            
            Tool currnetTool;
            //remove any tool first
            for (int j = this.tools.Count - 1; j >= 0; j--)
            {
                currnetTool = this.tools[j];
                if (removeList.Contains(currnetTool.Name) == false)
                {
                    currnetTool.CleanUpIfNotKept();
                    this.tools.RemoveAt(j);
                }
            }

            for (int i = 0; i < toolCount; i++)
            {
                XmlNode toolNode = elToolsNode.ChildNodes[i];
                if (toolNode.NodeType == XmlNodeType.Element)
                {
                    //find that tool in the Tools collection by key
                    currnetTool = this.Tools.FindByName(toolNode.Name);

                    //if non existing tool, then use reflection to create a instance
                    if (currnetTool == null)
                    {
                        string toolTypeStr = String.Empty;
                        ImageSerializer.XmlAttributeHelper.TryGetString(toolNode, "ToolType", ref toolTypeStr);
                        if (toolTypeStr != null && toolTypeStr.Length > 0)
                        {
                            Type currentType = System.Type.GetType(toolTypeStr);
                            //then create the tool on the fly 
                            if (currentType != null)
                            {
                                ConstructorInfo constructor = currentType.GetConstructor(new Type[] { });
                                if (constructor != null && typeof(Tool).IsAssignableFrom(currentType))
                                {
                                    Object toolObj = constructor.Invoke(new object[] { });
                                    currnetTool = toolObj as Tool;
                                }

                                if (currnetTool == null)
                                {
                                    // A type that is not a Tool is skipped. Nothing has to be read
                                    // past, because each tool is its own element.
                                    continue;
                                }

                                // LocationIndex defaults to 0 when the attribute is missing, which
                                // puts the tool at the front of its band.
                                int nLocationIndex = 0;
                                ImageSerializer.XmlAttributeHelper.TryGetInt(toolNode, "LocationIndex", ref nLocationIndex);
                                string strBandKey = String.Empty;
                                ImageSerializer.XmlAttributeHelper.TryGetString(toolNode, "BandHost", ref strBandKey);
                                // The tool goes into whichever band BandHost names, which may be a
                                // band other than this one.
                                Band band = this.toolbarManager.Bands.FindBandByName(strBandKey);
                                if (band != null)
                                {
                                    if (nLocationIndex < 0 || nLocationIndex >= band.Tools.Count)
                                    {
                                        band.Tools.Add(currnetTool);
                                    }
                                    else
                                    {
                                        band.Tools.Insert(nLocationIndex, currnetTool);
                                    }
                                }

                                currnetTool.LoadFromXml((XmlElement)toolNode);
                            }
                        }
                    }
                    else //otherwisw, deserialize that item
                    {
                        if (currnetTool.ParentBand != null)
                        {
                            currnetTool.preserveOnCleanUp = true;
                            currnetTool.ParentBand.Tools.Remove(currnetTool);
                            currnetTool.preserveOnCleanUp = false;
                        }

                        int nLocationIndex = 0;
                        ImageSerializer.XmlAttributeHelper.TryGetInt(toolNode, "LocationIndex", ref nLocationIndex);
                        string strBandKey = String.Empty;
                        ImageSerializer.XmlAttributeHelper.TryGetString(toolNode, "BandHost", ref strBandKey);
                        Band band = this.toolbarManager.Bands.FindBandByName(strBandKey);
                        if (band != null)
                        {
                            if (nLocationIndex < 0 || nLocationIndex >= band.Tools.Count)
                            {
                                band.Tools.Add(currnetTool);
                            }
                            else
                            {
                                band.Tools.Insert(nLocationIndex, currnetTool);
                            }
                        }

                        currnetTool.LoadFromXml((XmlElement)toolNode);
                    }
                }
            }
        }

        public void Load(string filename)
        {
            this.Load(filename, FileFormat.Xml);
        }

        internal void LoadBinaryInternal(BinaryReader brIn)
        {
            this.LoadInternal(brIn);
        }

        /// <summary>
        /// Reads tag and value pairs until TagBandEnd, so the order of the tags in the stream does
        /// not matter. Values go straight into fields, which skips refreshes and change recording.
        /// Margins, which uses its setter, is the one exception.
        /// </summary>
        protected virtual void LoadInternal(BinaryReader brIn)
        {
            short code = brIn.ReadInt16();
            while (code != TagBandEnd)
            {
                switch (code)
                {
                    case TagEnabled:
                        m_bEnabled = brIn.ReadBoolean();
                        break;
                    case TagText:
                        m_strText = brIn.ReadString();
                        break;
                    case TagVisible:
                        m_bVisible = brIn.ReadBoolean();
                        break;
                    case TagToolsHPadding:
                        m_nToolsHPadding = brIn.ReadInt32();
                        break;
                    case TagToolsHSpacing:
                        m_nToolsHSpacing = brIn.ReadInt32();
                        break;
                    case TagToolsVPadding:
                        m_nToolsVPadding = brIn.ReadInt32();
                        break;
                    case TagToolsVSpacing:
                        m_nToolsVSpacing = brIn.ReadInt32();
                        break;
                    case TagCaptionStyle:
                        m_eCaptionStyle = (CaptionStyles)brIn.ReadInt32();
                        break;
                    case TagCaptionAlignment:
                        m_eCaptionAlignment = (CaptionAlignments)brIn.ReadInt32();
                        break;
                    case TagToolsOverflow:
                        m_eToolsOverflow = (ToolOverflowTypes)brIn.ReadInt32();
                        break;
                    case TagAllowQuickCustomize:
                        m_bAllowQuickCustomize = brIn.ReadBoolean();
                        break;
                    case TagAllowReset:
                        m_bAllowReset = brIn.ReadBoolean();
                        break;
                    case TagAutoSize:
                        this.m_AutoSize = brIn.ReadBoolean();
                        break;

                    // The margins come back as the ToString text that SaveInternal wrote, and they
                    // are parsed by BandMarginsConverter. The Margins setter then refreshes the
                    // band only if the value changed.
                    case TagBandMargins:
                        {
                            BandMarginsConverter bmConv = new BandMarginsConverter();
                            this.Margins = (BandMargins)bmConv.ConvertFromString(brIn.ReadString());
                            bmConv = null;
                        }
                        break;
                    // Writes bandSize directly, so a saved size is restored even when AutoSize is
                    // true, which the Size setter would ignore.
                    case TagSizeWidth:
                        this.bandSize.Width = brIn.ReadInt32();
                        break;
                    case TagSizeHeight:
                        this.bandSize.Height = brIn.ReadInt32();
                        break;
                    case TagName:
                        this.m_strKey = brIn.ReadString();
                        break;
                    case TagAllowCustomize:
                        this.m_bAllowCustomize = brIn.ReadBoolean();
                        break;
                    // The image was serialized straight onto the base stream between its tag and
                    // the next tag. The binder limits which types the formatter may build while
                    // reading it.
                    case TagBackImage:
                        {
                            BinaryFormatter binFormat = new BinaryFormatter();
                            binFormat.Binder = new BackImageBinder();
                            backgroundPicture = (Image)binFormat.Deserialize(brIn.BaseStream);
                        }
                        break;
                    default:
                        break;
                }
                code = brIn.ReadInt16();
            }
        }

        /// <summary>
        /// Resolves type names only inside the assembly that defines Image, and only to Image or
        /// its subclasses. Any other name throws SerializationException and ends the load. The
        /// assembly name argument is not used.
        /// </summary>
        private sealed class BackImageBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                Type type = typeof(Image).Assembly.GetType(typeName, false);
                if (type == null || !typeof(Image).IsAssignableFrom(type))
                {
                    throw new SerializationException("Unexpected type in band layout: " + typeName);
                }
                return type;
            }
        }

        /// <summary>
        /// Each attribute is read with a TryGet helper into the current field by ref, so a missing
        /// attribute keeps the band's current value. AutoSizeWidth and AutoSizeHeight are the
        /// exception: they start at 0 locally and are always written to bandSize, so a missing
        /// attribute sets that dimension to 0.
        /// </summary>
        protected virtual void LoadXml(XmlElement elm)
        {
            ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AutoSize", ref this.m_AutoSize);
            ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AllowCustomize", ref this.m_bAllowCustomize);
            ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AllowReset", ref this.m_bAllowReset);
            ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AllowQuickCustomize", ref this.m_bAllowQuickCustomize);
            ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Visible", ref this.m_bVisible);
            ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Enabled", ref this.m_bEnabled);
            ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "ToolsHPadding", ref this.m_nToolsHPadding);
            ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "ToolsHSpacing", ref this.m_nToolsHSpacing);
            ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "ToolsVPadding", ref this.m_nToolsVPadding);
            ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "ToolsVSpacing", ref this.m_nToolsVSpacing);

            int nWidth = 0, nHeight = 0;
            ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "AutoSizeWidth", ref nWidth);
            ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "AutoSizeHeight", ref nHeight);
            this.bandSize.Width = nWidth;
            this.bandSize.Height = nHeight;

            // nTemp is shared by the three enum reads. Each read is guarded by its TryGetInt
            // result, so a CaptionStyle of 3 followed by a missing CaptionAlignment does not carry
            // the 3 over into the alignment.
            int nTemp = 0;
            if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "CaptionStyle", ref nTemp))
            {
                this.m_eCaptionStyle = (CaptionStyles)nTemp;
            }
            if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "CaptionAlignment", ref nTemp))
            {
                this.m_eCaptionAlignment = (CaptionAlignments)nTemp;
            }
            if (ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "ToolOverflow", ref nTemp))
            {
                this.m_eToolsOverflow = (ToolOverflowTypes)nTemp;
            }

            string str = string.Empty;
            ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Text", ref this.m_strText);
            ImageSerializer.XmlAttributeHelper.TryGetString(elm, "BandMargins", ref str);
            if (str.Length > 0)
            {
                BandMarginsConverter bmConv = new BandMarginsConverter();
                this.Margins = (BandMargins)bmConv.ConvertFromString(str);
                bmConv = null;
            }

            // Only the first BackImage child element is used; the loop breaks after it. Empty text
            // leaves the current background picture in place.
            int nChildCount = elm.ChildNodes.Count;
            int child;
            for (child = 0; child < nChildCount; child++)
            {
                XmlNode node = elm.ChildNodes[child];
                if (node.NodeType == XmlNodeType.Element && ((XmlElement)node).Name == "BackImage")
                {
                    string strImage = node.InnerText;
                    if(strImage.Length > 0)
                    {
                        // HexImageCodec gets the whole element text, including the prefix SaveXml
                        // puts in front. The cast on the next line needs the decoded image to be a
                        // Bitmap.
                        backgroundPicture = ImageSerializer.HexImageCodec.StringToImage(strImage);
                        ((Bitmap)backgroundPicture).MakeTransparent();
                    }
                    break;
                }
            }
        }

        public void Save(MemoryStream memStream)
        {
            this.Save(memStream, FileFormat.Binary);
        }

        /// <summary>
        /// The binary order must match Load: settings up to TagBandEnd, the tool count, all names,
        /// then each tool's type name and data, then one more TagBandEnd. The writer is not closed,
        /// so the caller's stream stays open.
        /// </summary>
        public void Save(MemoryStream memStream, FileFormat format)
        {
            if (format == FileFormat.Binary)
            {
                BinaryWriter binWriter = new BinaryWriter(memStream, System.Text.Encoding.Unicode);
                this.SaveInternal(binWriter);

                int toolCount = this.tools.Count;
                binWriter.Write(toolCount);
                for (int i = 0; i < toolCount; i++)
                {
                    binWriter.Write(this.tools[i].Name);
                }
                for (int i = 0; i < toolCount; i++)
                {
                    // The full type name without an assembly part. LoadToolsInternal passes it to
                    // Type.GetType to rebuild tools it cannot find by name.
                    binWriter.Write(this.tools[i].GetType().ToString());
                    this.tools[i].SaveBinary(binWriter);
                }

                binWriter.Write(TagBandEnd);
            }
            else
            {

                // The band element and every tool element are named after the band's and tools'
                // Name values. Those names must be valid XML element names, or CreateElement
                // throws.
                XmlDocument doc = new XmlDocument();
                String id = "<?xml version=\"1.0\" encoding=\"UTF-8\" ?><SharpUIBandLayout></SharpUIBandLayout>";
                doc.LoadXml(id);

                XmlElement bandNode = doc.CreateElement(this.Name);
                doc.DocumentElement.AppendChild(bandNode);
                this.SaveXml(bandNode, doc);

                XmlElement toolsNode = doc.CreateElement("Tools");

                int toolCount = this.Tools.Count;
                for (int i = 0; i < toolCount; i++)
                {
                    Tool to = this.Tools[i];
                    XmlElement toolNode = doc.CreateElement(to.Name);

                    // ToolType is the same full type name the binary format stores. LoadToolsXml
                    // reads it to create tools that are not found.
                    ImageSerializer.XmlAttributeHelper.SetStringAttribute(toolNode, "ToolType", to.GetType().ToString());
                    to.SaveToXml(toolNode, doc);
                    toolsNode.AppendChild(toolNode);
                }

                doc.DocumentElement.AppendChild(toolsNode);

                // Leaves the stream positioned at its end. Save(string, FileFormat) seeks back
                // before writing, although WriteTo copies the whole content whatever the position.
                doc.Save(memStream);
            }
        }

        /// <summary>
        /// Builds the layout in memory first, then creates or overwrites the file. Both streams are
        /// closed in finally, including when File.Create or the write throws.
        /// </summary>
        public void Save(string filename, FileFormat format)
        {
            MemoryStream memStream = new MemoryStream();
            this.Save(memStream, format);
            memStream.Seek(0, System.IO.SeekOrigin.Begin);
            memStream.GetBuffer();
            FileStream fs = null;
            try
            {
                fs = System.IO.File.Create(filename);
                memStream.WriteTo(fs);
            }
            finally
            {
                if (fs != null)
                    fs.Close();

                if (memStream != null)
                    memStream.Close();
            }
        }

        /// <summary>
        /// The file overload defaults to XML, while Save(MemoryStream) defaults to binary, matching
        /// the two Load overloads.
        /// </summary>
        public void Save(string filename)
        {
            this.Save(filename, FileFormat.Xml);
        }

        internal void SaveBinaryInternal(BinaryWriter bwOut)
        {
            this.SaveInternal(bwOut);
        }

        /// <summary>
        /// Each setting is written as a tag followed by its value, ending with TagBandEnd. Name and
        /// Text are written only when non-null, and the background image only when it exists and
        /// has a non-empty size. LoadInternal then keeps its current values for whatever is
        /// missing.
        /// </summary>
        protected virtual void SaveInternal(BinaryWriter bwOut)
        {
            bwOut.Write(TagAllowCustomize);
            bwOut.Write(m_bAllowCustomize);

            bwOut.Write(TagAllowReset);
            bwOut.Write(m_bAllowReset);

            bwOut.Write(TagAllowQuickCustomize);
            bwOut.Write(m_bAllowQuickCustomize);

            bwOut.Write(TagAutoSize);
            bwOut.Write(m_AutoSize);

            bwOut.Write(TagVisible);
            bwOut.Write(m_bVisible);

            bwOut.Write(TagEnabled);
            bwOut.Write(m_bEnabled);

            bwOut.Write(TagToolsHPadding);
            bwOut.Write(m_nToolsHPadding);

            bwOut.Write(TagToolsHSpacing);
            bwOut.Write(m_nToolsHSpacing);

            bwOut.Write(TagToolsVPadding);
            bwOut.Write(m_nToolsVPadding);

            bwOut.Write(TagToolsVSpacing);
            bwOut.Write(m_nToolsVSpacing);

            bwOut.Write(TagCaptionStyle);
            bwOut.Write((int)m_eCaptionStyle);

            bwOut.Write(TagCaptionAlignment);
            bwOut.Write((int)m_eCaptionAlignment);

            bwOut.Write(TagToolsOverflow);
            bwOut.Write((int)m_eToolsOverflow);

            bwOut.Write(TagBandMargins);
            bwOut.Write(m_oMargins.ToString());

            bwOut.Write(TagSizeWidth);
            bwOut.Write(bandSize.Width);

            bwOut.Write(TagSizeHeight);
            bwOut.Write(bandSize.Height);


            if (this.m_strKey != null)
            {
                bwOut.Write(TagName);
                bwOut.Write(m_strKey);
            }

            if (this.m_strText != null)
            {
                bwOut.Write(TagText);
                bwOut.Write(m_strText);
            }
            if (backgroundPicture != null)
            {
                if (backgroundPicture.Size.IsEmpty == false)
                {
                    bwOut.Write(TagBackImage);

                    // The image is serialized straight onto the base stream after its tag.
                    // LoadInternal deserializes from the same point before reading the next tag.
                    BinaryFormatter binFormat = new BinaryFormatter();
                    binFormat.Serialize(bwOut.BaseStream, backgroundPicture);
                }
            }

            bwOut.Write(TagBandEnd);
        }

        internal void SaveXmlInternal(XmlElement elm, XmlDocument layoutDoc)
        {
            this.SaveXml(elm, layoutDoc);
        }

        internal void LoadXmlInternal(XmlElement elm)
        {
            this.LoadXml(elm);
        }

        /// <summary>
        /// Writes the settings as attributes on the band element. Text is left out when empty, and
        /// LoadXml then keeps whatever Text the band already has.
        /// </summary>
        protected virtual void SaveXml(XmlElement elm, XmlDocument layoutDoc)
        {
            ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Name", m_strKey);
            ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "BandMargins", this.m_oMargins.ToString());
            if (this.m_strText != null && this.m_strText.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Text", this.m_strText);
            }

            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AllowCustomize", this.m_bAllowCustomize);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AllowQuickCustomize", this.m_bAllowQuickCustomize);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AllowReset", this.m_bAllowReset);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AutoSize", this.m_AutoSize);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Visible", this.m_bVisible);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Enabled", this.m_bEnabled);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "ToolsHPadding", this.m_nToolsHPadding);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "ToolsHSpacing", this.m_nToolsHSpacing);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "ToolsVPadding", this.m_nToolsVPadding);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "ToolsVSpacing", this.m_nToolsVSpacing);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "AutoSizeWidth", this.bandSize.Width);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "AutoSizeHeight", this.bandSize.Height);

            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "CaptionStyle", (int)m_eCaptionStyle);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "CaptionAlignment", (int)m_eCaptionAlignment);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "ToolOverflow", (int)m_eToolsOverflow);

            if (backgroundPicture != null)
            {
                // The background is stored as BMP bytes converted to hex text, with a fixed prefix
                // string in front. LoadXml passes the whole text back to
                // HexImageCodec.StringToImage.
                XmlElement backImageElem = layoutDoc.CreateElement("BackImage");
                elm.AppendChild(backImageElem);

                MemoryStream memBackImageStream = new MemoryStream();
                backgroundPicture.Save(memBackImageStream, System.Drawing.Imaging.ImageFormat.Bmp);
                memBackImageStream.Seek(0, SeekOrigin.Begin);

                char[] imageChars = ImageSerializer.HexImageCodec.StreamToHexChars(memBackImageStream, -1L);
                string strImagePrefix = "03000000";

                backImageElem.InnerText = strImagePrefix + new string(imageChars);
                memBackImageStream.Dispose();
            }
        }

        /// <summary>
        /// Ordering rules, checked in order. A null argument gives -1. Two bands with equal names,
        /// or both null, give 0. A PopupBand sorts after a DockableBand. When the argument is a
        /// DockableBand, DockableBand.CompareBandOrder decides. Otherwise the names are compared
        /// with the culture-aware String.CompareTo. For example, this = PopupBand "b" and obj =
        /// DockableBand "a" gives 1. Anything that is not a Band compares as 0.
        /// </summary>
        int IComparable.CompareTo(object obj)
        {
            if (obj == null)
            {
                return -1;
            }

            if (obj is Band)
            {
                Band band = (Band)obj;

                if (this.Name == null && band.Name == null)
                    return 0;
                else if (this.Name != null && band.Name != null && this.Name.Equals(band.Name) == true)
                    return 0;

                if (band is DockableBand && this is PopupBand)
                    return 1;

                if (band is PopupBand && this is DockableBand)
                    return -1;

                if (band is DockableBand)
                    return ((DockableBand)this).CompareBandOrder(band);

                if (this.Name != null)
                    return this.Name.CompareTo(band.Name);
            }

            return 0;
        }

        /// <summary>
        /// The base returns None and ignores assignments. Subclasses override it to report their
        /// own pane content kind.
        /// </summary>
        internal virtual PaneContentKind State
        {
            get { return PaneContentKind.None; }
            set { }
        }

        /// <summary>
        /// Two bands are equal when CompareTo returns 0, which for same-named bands happens before
        /// any type check. Non-Band objects fall back to reference equality.
        /// </summary>
        public override bool Equals(object obj)
		{
			if (obj != null && obj is Band)
			{
				return (((IComparable)this).CompareTo(obj) == 0);
			}

			return base.Equals(obj);
		}

		/// <summary>
		/// Uses the name's hash whenever the name is non-empty, so bands that Equals treats as
		/// equal by name also share a hash code.
		/// </summary>
		public override int GetHashCode()
		{
			if (this.Name != null && this.Name.Length > 0)
			{
				return this.Name.GetHashCode();
			}
			return base.GetHashCode();
		}

        /// <summary>
        /// Gets or sets the display string associated with a band.
        /// </summary>
        [Description("Gets or sets the display string associated with a band.")]
        [Localizable(true)]
        [Category("Appearance"), DefaultValue("")]
        public string Text
        {
            get { return m_strText; }
            // Acts only on a real change: it raises all three layout flags and the dirty flag,
            // refreshes, and reports the change to the manager as an info-string change.
            set
            {
                if (m_strText != value)
                {
                    m_strText = value;
                    needsCalcSize = true;
                    needsLocationSet = true;
                    needsInvalidate = true;
                    this.IsDirty = true;
                    this.Refresh();

                    if (this.UiToolbarManager != null)
                    {
                        this.UiToolbarManager.RecordBandPropertyChange(this, "Text", value, ToolbarFeature.ChangeInfoString);
                    }
                }
            }
        }

		[Description("Gets or sets how (or if) a band aligns its Text.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(typeof(CaptionAlignments), "Near")]
		public CaptionAlignments CaptionAlignment
		{
			get { return m_eCaptionAlignment; }
			// Same change pattern as Text, but the manager records this change as a background
			// change.
			set
			{
				if (m_eCaptionAlignment != value)
				{
					m_eCaptionAlignment = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();

					if (this.UiToolbarManager != null)
					{
						this.UiToolbarManager.RecordBandPropertyChange(this, "CaptionAlignment", value, ToolbarFeature.ChangeInfoBackground);
					}
				}
			}
		}

		[Description("Gets or sets how (or if) a band displays its Text.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(typeof(CaptionStyles), "None")]
		public CaptionStyles CaptionStyle
		{
			get { return m_eCaptionStyle; }
			set
			{
				if (m_eCaptionStyle != value)
				{
					m_eCaptionStyle = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();


					if (this.UiToolbarManager != null)
					{
						this.UiToolbarManager.RecordBandPropertyChange(this, "CaptionStyle", value, ToolbarFeature.ChangeInfoBackground);
					}
				}
			}
		}

        /// <summary>
        /// In design mode, adopts the site name as the key when it differs. If Text is empty it
        /// also copies the name into Text through the Text setter, so that change is refreshed and
        /// recorded. The band collection is told about the change only when the manager redraws
        /// automatically.
        /// </summary>
        internal void UpdateNameFromSite()
        {
            if (this.Site != null)
            {
                if (this.Site.DesignMode == true && (this.m_strKey == null || this.m_strKey.Equals(this.Site.Name) == false))
                {
                    this.m_strKey = this.Site.Name;
                    if (this.m_strText == null || this.m_strText.Length <= 0)
                    {
                        this.Text = this.m_strKey;
                    }

                    if (this.toolbarManager != null && this.toolbarManager.AutoRedraw == true)
                    {
                        this.toolbarManager.Bands.NotifyChanged();
                    }
                }
            }
            else
            {
                SetKeyDefault("toolbar");
            }
        }

        /// <summary>
        /// Finds the first free name by counting up from 1. For example, with "toolbar1" and
        /// "toolbar2" present it returns "toolbar3". It returns null when there is no manager or no
        /// band collection.
        /// </summary>
        private string SetKeyDefault(string strBase)
        {
            string strKeyDefault = null;

            if (this.toolbarManager != null && this.toolbarManager.Bands != null)
            {
                strKeyDefault = strBase;
                int ntempcount = 1;
                for (BandCollection bands = this.toolbarManager.Bands; bands.FindBandByName(strKeyDefault + ntempcount.ToString()) != null; ntempcount++) ;
                strKeyDefault += ntempcount.ToString();
            }

            return strKeyDefault;
        }
        
        /// <summary>
		/// Gets or sets the unique name associated with this Band
		/// </summary>
		[Browsable(false), Description("Gets or sets the unique name associated with this Band"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Name
		{
			get { return m_strKey; }
			// A null or empty value throws if the band already has a name. Otherwise it is
			// replaced by a generated default, which is null when there is no manager. With a
			// manager, a changed name is made unique through EnsureUniqueName, and the designer
			// site is renamed to match. The dirty flag is set even when the name does not change.
			set
			{
				if (value == null || value.Length <= 0)
				{
					if (this.m_strKey != null && this.m_strKey.Length > 0)
					{
						throw new ArgumentException("Invalid string name");
					}
					else
					{
						value = SetKeyDefault("toolbar");
					}
				}

				if (this.UiToolbarManager != null && this.toolbarManager.Bands != null)
				{
					string strUniqueName = value;
					if (strUniqueName != this.m_strKey)
					{
						string strSuffix = this.GetType().ToString();
						if (strSuffix.IndexOf(".") != -1)
						{
							strSuffix = strSuffix.Substring(strSuffix.LastIndexOf(".") + 1);
						}
						// Builds the suffix from the short type name with its first letter
						// lowered. For example, "DataDynamics.SharpUI.Toolbars.DockableBand"
						// becomes "dockableBand".
						strSuffix = strSuffix.Substring(0, 1).ToLower() + strSuffix.Substring(1);
						this.toolbarManager.Bands.EnsureUniqueName(ref strUniqueName, strSuffix);
						m_strKey = strUniqueName;

						// keep the designer's site name in sync with the band name
						if (this.toolbarManager.DesignTimeMode && this.Site != null)
							this.Site.Name = strUniqueName;
					}
				}
				else
				{
					m_strKey = value;
				}

				m_bDirty = true;
			}
		}

		/// <summary>
		/// Gets or sets whether the band (and all of the tool objects on the band) is enabled.
		/// </summary>
		[Description("Gets or sets whether the band (and all of the tool objects on the band) is enabled.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(true)]
		public bool Enabled
		{
			get { return m_bEnabled; }
			// Enabled affects painting only. It raises the invalidate and dirty flags but not the
			// size or location flags.
			set
			{
				if (m_bEnabled != value)
				{
					m_bEnabled = value;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();

					if (this.UiToolbarManager != null)
					{
						this.UiToolbarManager.RecordBandPropertyChange(this, "Enabled", value, ToolbarFeature.ChangeInfoBool);
					}
				}
			}
		}

		/// <summary>
		/// Gets the Top Left point of this band.
		/// </summary>
		[Description("Gets the Top Left point of this band."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Category("Appearance")]
		public Point Location
		{
			// Read-only in effect: the getter returns the layout rectangle's corner and the setter
			// ignores what it is given.
			get { return locationRect.Location; }
			set { }
		}

		internal Rectangle GrabHandleArea
		{
			get { return grabHandleArea; }
		}

		internal Rectangle CaptionArea
		{
			get { return captionArea; }
		}

		internal Rectangle MdiIconArea
		{
			get { return mdiIconArea; }
		}

		internal Rectangle MdiCloseArea
		{
			get { return mdiCloseArea; }
		}

		internal Rectangle MdiMinArea
		{
			get { return mdiMinArea; }
		}

		internal Rectangle MdiRestoreArea
		{
			get { return mdiRestoreArea; }
		}

		internal Rectangle MoreToolsArea
		{
			get { return moreToolsArea; }
			set { moreToolsArea = value; }
		}

		/// <summary>
		/// Gets or sets the size of the band.
		/// </summary>
		[Description("Gets or sets the size of the band.")]
		[Localizable(true)]
		[Category("Appearance")]
		public virtual Size Size
		{
			get { return bandSize; }
			// Ignored while AutoSize is true, because the size is then calculated.
			// ShouldSerializeSize follows the same rule, so the designer saves Size only when
			// AutoSize is false.
			set
			{
				if (!this.m_AutoSize)
				{
					bandSize = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();
				}
			}
		}

		protected virtual bool ShouldSerializeSize()
		{
			return !this.m_AutoSize;
		}

		/// <summary>
		/// Gets all the Tool objects associated with this band.
		/// </summary>
		[Description("Gets all the Tool objects associated with this band."), Category("Collections"), ReadOnly(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(ToolbarLayoutTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public virtual ToolCollection Tools
		{
			get { return tools; }
		}

		/// <summary>
		/// A second collection, separate from Tools and created on first access. It is tied to this
		/// band but has no manager.
		/// </summary>
		internal ToolCollection MergedTools
		{
			get
			{
				if(this.m_oMergedTools == null)
				{
                    this.m_oMergedTools = new ToolCollection(null, this);
				}

				return this.m_oMergedTools;
			}
		}
		
		/// <summary>
		/// Swaps in a collection without moving the CollectionChanged subscription or setting the
		/// manager on the new collection.
		/// </summary>
		internal void SetTools(ToolCollection tools)
		{
			this.tools = tools;
		}

		/// <summary>
		/// Gets or sets an object that can be stored with this band.
		/// </summary>
		[Description("Gets or sets an object that can be stored with this band.")]
		[Localizable(true), TypeConverter(typeof(StringConverter))]
		[DefaultValue(null)]
		public object Tag
		{
			get { return m_objTag; }
			set { m_objTag = value; }
		}

		internal void ReparentAllTools()
		{
			this.ReparentTools();
		}

		/// <summary>
		/// Called when tools need to reattach their hosted controls. EditTool is tested first, so
		/// an EditTool with a text box takes that branch even if it would also pass the ControlTool
		/// test. Each matching tool is marked for a size recalculation.
		/// </summary>
		protected virtual void ReparentTools()
		{
            foreach (Tool t in Tools)
			{
                if (t is EditTool && ((EditTool)t).TextBoxControl != null)
                {
                    ((EditTool)t).UpdateControlState();
                    ((EditTool)t).NeedsCalcSize = true;
                }
                else if (t is ControlTool && ((ControlTool)t).Control != null)
                {
                    ((ControlTool)t).UpdateControlState();
                    ((ControlTool)t).NeedsCalcSize = true;
                }
            }
		}

		internal void UnparentAllTools()
		{
			this.UnparentTools();
		}

		/// <summary>
		/// Detaches each hosted control by clearing its Parent. The ControlTool test comes first
		/// here, the reverse of ReparentTools.
		/// </summary>
		protected virtual void UnparentTools()
		{
            foreach (Tool t in Tools)
			{
                if (t is ControlTool && ((ControlTool)t).Control != null)
                {
                    ((ControlTool)t).Control.Parent = null;
                }
                else if (t is EditTool && ((EditTool)t).TextBoxControl != null)
                {
                    ((EditTool)t).TextBoxControl.Parent = null;
                }
            }
		}

		internal void RecalcAllTools()
		{
			this.RecalcTools();
		}

		/// <summary>
		/// Marks every tool for size recalculation. The padding setters call it because padding
		/// changes each tool's own size, while spacing changes only the band layout.
		/// </summary>
		protected virtual void RecalcTools()
		{
			int nCount = this.tools.Count;
			for (int i = 0; i < nCount; i++)
			{
				this.tools[i].NeedsCalcSize = true;
			}
		}

        //in case some tool needs swapping out
        internal Tool ConvertToolInternal(Tool t)
        {
            return this.ConvertTool(t);
        }

        /// <summary>
        /// The base returns the tool unchanged. Subclasses can override it to swap in a different
        /// Tool for the one passed in.
        /// </summary>
        protected internal virtual Tool ConvertTool(Tool t)
        {
            return t;
        }
              
        /// <summary>
        /// Refreshes the lock indicator of every StaticTool except labels.
        /// </summary>
        internal void UpdateStaticTools()
        {
            int nCount = this.Tools.Count;

            for (int j = 0; j < nCount; j++)
            {
                Tool t = this.Tools[j];
                if (t is StaticTool)
                {
                    StaticTool tool = t as StaticTool;
                    if (tool.Type != StaticToolTypes.Label)
                    {
                        tool.RefreshLockIndicator();
                    }
                }
            }
        }

        /// <summary>
        /// Clears the band's and each tool's dirty flag. The needs* flags are left as they are, so
        /// NeedsCalcSize stays true if needsCalcSize was set.
        /// </summary>
        internal void ClearDirtyTools()
        {
            m_bDirty = false;
            int nCount = this.tools.Count;
            for (int i = 0; i < nCount; i++)
            {
                Tool t = this.tools[i];
                t.IsDirty = false;
            }
        }

        #region layout

		[Description("Gets or sets the amount of margin space on each edge of the band.")]
		[Category("Appearance"), DefaultValue(typeof(BandMargins), "0,0,0,0")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        public BandMargins Margins
        {
            get { return m_oMargins; }
            // Uses Equals, so assigning margins equal to the current ones does nothing.
            set
            {
                if (!m_oMargins.Equals(value))
                {
                    m_oMargins = value;
                    needsCalcSize = true;
                    needsLocationSet = true;
                    needsInvalidate = true;
                    this.IsDirty = true;
                    this.Refresh();
                }
            }
        }

		[Description("This is the number of pixels between the Tool's edge and the Image/Text.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(0)]
		public int ToolsHPadding
		{
			get { return m_nToolsHPadding; }
			// The equality check comes before the range check, so assigning the current value
			// never throws. A new negative value throws ArgumentOutOfRangeException.
			set
			{
				if (m_nToolsHPadding == value) return;

                if (value < 0)
                    throw new System.ArgumentOutOfRangeException("value must be 0 or greater");

                m_nToolsHPadding = value;
                RecalcTools();
                needsCalcSize = true;
                needsLocationSet = true;
                needsInvalidate = true;
                this.IsDirty = true;
                this.Refresh();
            }
        }

		[Description("This is the number of pixels between the tooledge and the adjacent tool or border.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(0)]
		public int ToolsHSpacing
		{
			get { return m_nToolsHSpacing; }
			set
			{
				// The range check comes first here, so a negative value throws even when it equals
				// the current value. Spacing does not call RecalcTools.
				if (value < 0)
				{
					throw new System.ArgumentOutOfRangeException("value must be 0 or greater");
				}

				if (m_nToolsHSpacing != value)
				{
					m_nToolsHSpacing = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();
				}
			}
		}

		[Description("This is the number of pixels between the Tool's edge and the Image/Text.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(0)]
		public int ToolsVPadding
		{
			get { return m_nToolsVPadding; }
            // Same order as ToolsHPadding: no-op on the same value, reject negatives, then
            // recalculate every tool.
            set
            {
                if (m_nToolsVPadding == value)
                    return;

                if (value < 0)
                    throw new System.ArgumentOutOfRangeException("value must be 0 or greater");

                m_nToolsVPadding = value;
                RecalcTools();
                needsCalcSize = true;
                needsLocationSet = true;
                needsInvalidate = true;
                this.IsDirty = true;
                this.Refresh();
            }
        }

		[Description("This is the number of pixels between the tooledge and the border.")]
		[Localizable(true)]
		[Category("Appearance"), DefaultValue(0)]
		public int ToolsVSpacing
		{
			get { return m_nToolsVSpacing; }
			set
			{
				if (value < 0)
				{
					throw new System.ArgumentOutOfRangeException("value must be 0 or greater");
				}

				if (m_nToolsVSpacing != value)
				{
					m_nToolsVSpacing = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();
				}
			}
		}

		[Description("Gets or sets how the tools react to a band that is too small to show all tools.")]
		[Localizable(true)]
		[Category("Appearance")]        
		public ToolOverflowTypes ToolsOverflow
		{
			get { return m_eToolsOverflow; }
			set
			{
				if (m_eToolsOverflow != value)
				{
					m_eToolsOverflow = value;
					needsCalcSize = true;
					needsLocationSet = true;
					needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();

					if (this.UiToolbarManager != null)
					{
						this.UiToolbarManager.RecordBandPropertyChange(this, "ToolsOverflow", value, ToolbarFeature.ChangeInfoBackground);
					}
				}
			}
		}

		/// <summary>
		/// These two methods give the designer DisplayMoreTools as the default, which is why the
		/// property has no DefaultValue attribute.
		/// </summary>
		protected virtual bool ShouldSerializeToolsOverflow()
		{
			return (this.ToolsOverflow != ToolOverflowTypes.DisplayMoreTools);
		}

		protected virtual void ResetToolsOverflow()
		{
			this.ToolsOverflow = ToolOverflowTypes.DisplayMoreTools;
		}

		/// <summary>
		/// The flag is set before Visible, so the subclass showing code can see it. The Open event
		/// can still cancel the show.
		/// </summary>
		internal void ShowWithAnimation(bool bUseAnimation)
		{
			this.useAnimation = bUseAnimation;
			this.Visible = true;
		}

		[Description("Gets or sets if this band is Visible."), Category("Appearance"), DefaultValue(true), Localizable(true)]
		public virtual bool Visible
		{
			get { return m_bVisible; }
			// The field is set before Open or Close is raised, so handlers see the new value. A
			// cancel restores the old value and returns before marking dirty or recording the
			// change. For example, setting true while an Open handler cancels leaves the band
			// hidden, with nothing recorded. Setting the current value raises the event again.
			set
			{
				this.m_bVisible = value;

				if (value == true)
				{
					if (this.OnOpen() == false)
					{
						this.m_bVisible = false;
						return;
					}
				}
				else
				{
					if (this.OnClose() == false)
					{
						this.m_bVisible = true;
						return;
					}
				}

				m_bDirty = true;

				if (this.UiToolbarManager != null)
				{
					this.UiToolbarManager.RecordBandPropertyChange(this, "Visible", value, ToolbarFeature.ChangeInfoBool);
				}
			}
		}

        bool m_bCleanupInProcess = false;
        /// <summary>
        /// The m_bCleanupInProcess flag stops nested calls from running the loop again while
        /// command queries are in progress. Each tool that has a command is asked to query its
        /// state.
        /// </summary>
        internal void ReleaseCommands()
        {
            if (this.m_bCleanupInProcess)
                return;

            this.m_bCleanupInProcess = true;

            if (this.tools == null)
            {
                return;
            }

            int nCount = this.tools.Count;
            for (int i = 0; i < nCount; i++)
            {
                Tool tool = this.tools[i];

                if (tool.Command != null)
                {
                    tool.Command.RaiseQueryState();
                }
            }

            this.m_bCleanupInProcess = false;
        }

        /// <summary>
        /// The base does nothing; subclasses override it to repaint their area.
        /// </summary>
        virtual internal void Invalidate()
        {
        }

        /// <summary>
        /// Gets or sets whether a band was built in to the application
        /// </summary>
        [Browsable(false), Description("Gets or sets whether a band was built in to the application"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(true)]
        public bool BuiltIn
        {
            get { return m_bBuiltIn; }
            set { m_bBuiltIn = value; }
        }


        /// <summary>
		/// Gets or sets whether a band is dirty. 
		/// </summary>
		[Browsable(false), Description("Gets or sets whether a band is dirty."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsDirty
		{
			get { return m_bDirty; }

			set
			{
				m_bDirty = value;
			}
		}

		[Description("Gets or sets whether a band can be customized."), Localizable(true), DefaultValue(true)]
		public bool AllowCustomize
		{
			get { return m_bAllowCustomize; }
			set { m_bAllowCustomize = value; }
		}

        [Description("Gets or sets whether a band can be customized while holding down the Alt key."), Localizable(true), DefaultValue(true)]
        public bool AllowQuickCustomize
        {
            get { return m_bAllowQuickCustomize; }
            set { m_bAllowQuickCustomize = value; }
        }

        [Description("Gets or sets whether a band is Allowed to be Reset."), Localizable(true), DefaultValue(true)]
        public bool AllowReset
        {
            get { return m_bAllowReset; }
            set { m_bAllowReset = value; }
        }

        /// <summary>
        /// Gets or sets whether this band has focus
        /// </summary>
        [Browsable(false), Description("Gets or sets whether this band has focus"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("Appearance"), DefaultValue(false), Localizable(true)]
        public bool HasFocus
        {
            get { return hasFocus; }
            // The setter never sets hasFocus to true itself. It hands focus to the
            // BandDockManager's navigation mode, or leaves it. Without a manager, or in design
            // mode, the band's focus is forced off.
            set
            {
                if (this.UiToolbarManager == null || this.UiToolbarManager.DesignTimeMode == true)
                {
                    hasFocus = false;
                }
                else if (value == true)
                {
                    this.UiToolbarManager.BandDockManager.EnterNavigation(this);
                }
                else
                {
                    this.UiToolbarManager.BandDockManager.LeaveNavigation();
                }
            }
        }

		/// <summary>
		/// Gets the current selected tool of this band. (Works during customize, also.)
		/// </summary>
		[Description("Gets the current selected tool of this band. (Works during customize, also.)"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Tool CurrentTool
		{
			// Returns the manager's active tool only when that tool sits on this band; otherwise
			// null.
			get
			{
				if (this.toolbarManager != null)
				{
					Tool tool = toolbarManager.ActiveTool;
					if (tool != null && tool.ParentBand == this)
					{
						return tool;
					}
				}
				return null;
			}
		}

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UiToolbarManager UiToolbarManager
        {
            // Lazily takes the manager from the owning BandCollection and caches it in
            // toolbarManager.
            get
            {
                if (this.toolbarManager == null && this.m_oBandsLocation != null && this.m_oBandsLocation.UiToolbarManager != null)
                {
                    this.toolbarManager = this.m_oBandsLocation.UiToolbarManager;
                    return toolbarManager;
                }

                return this.toolbarManager;
            }

            // A new non-null manager is pushed into the tool collection too. Assigning null leaves
            // the collection's manager unchanged.
            set
            {
                if (toolbarManager != value)
                {
                    toolbarManager = value;
                    if (this.tools != null && toolbarManager != null)
                    {
                        this.tools.UiToolbarManager = this.toolbarManager;
                    }
                }
            }
        }

		internal void HandleToolsChanged(object sender, EventArgs e)
		{
        }

		/// <summary>
		/// Validates that the tool is non-null and that the index lies within 0..Count-1. A tool
		/// not on this band is left alone, and the index is returned as given. For example, with A,
		/// B, C, MoveTool(A, 2) removes A and then inserts it at 2, giving B, C, A.
		/// </summary>
		public int MoveTool(Tool tool, int index)
		{
			if (tool == null)
				throw new ArgumentNullException("tool cannot be null");

			int nNewIndex = index;
			int nToolIndex = this.Tools.IndexOf(tool);

			if (index < 0)
				throw new ArgumentOutOfRangeException("index must be between 0 and ToolCollection.Count - 1");

			if (index >= this.Tools.Count)
				throw new ArgumentOutOfRangeException("index must be between 0 and ToolCollection.Count - 1");

			if (nToolIndex != -1 && nToolIndex != nNewIndex)
			{
				this.Tools.RemoveAt(nToolIndex);
				this.Tools.Insert(nNewIndex, tool);
			}

			return nNewIndex;
		}

		/// <summary>
		/// Opens the manager's customization UI, whatever tool was clicked.
		/// </summary>
		private void OnDropDownToolClicked(object sender, ToolClickEventArgs e)
		{
			this.UiToolbarManager.Customization();
		}
        
		/// <summary>
		/// Returns an empty string rather than the band's name or type.
		/// </summary>
		public override string ToString()
		{
			return String.Empty;
		}

		/// <summary>
		/// This and the Get* methods below share one pattern. Each maps a ToolbarStyles value to a
		/// layout constant from that style's painter class, and returns 0 for any style without a
		/// case.
		/// </summary>
		internal int GetBorderWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric39;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.DockGripGap;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.GradientSpan;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric40;
				default:
					return 0;
			}
		}

		internal int GetSeparatorHeight(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric41;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.FloatGripGap;
				case ToolbarStyles.Office2003:
					return ToolbarPainting.Office2003Painter.FloatingBorderWidth;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric42;
				default:
					return 0;
			}
		}

        internal int GetGripWidth(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric38;
                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.DockGripWidth;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ToolbarEdgeGap;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric39;
                default:
                    return 0;
            }
        }

        internal int GetGripHeight(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric40;
                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.FloatGripWidth;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.GradientStep;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric41;
                default:
                    return 0;
            }
        }

        internal int GetTextPadding(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric22;
                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.DropDownInset;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.IconSize;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric22;
                default:
                    return 0;
            }
        }

		internal int GetIconPadding(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric23;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ScrollbarWidth;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.OptionsIconSpan;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric23;
                default:
					return 0;
			}
		}

		internal int GetArrowWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric14;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ButtonMinWidth;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ToolHeight;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric17;
                default:
					return 0;
			}
		}

		internal int GetArrowHeight(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric20;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.HighlightExtraWidth;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ButtonSize;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric24;
                default:
					return 0;
			}
		}

		internal int GetCaptionHeight(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric24;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.SeparatorThickness;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.SeparatorInset;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric26;
                default:
					return 0;
			}
		}

		internal int GetMinimumWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric43;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.ResizeGripInset;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboArrowSize;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric44;
				default:
					return 0;
			}
		}

		internal int GetMinimumHeight(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric44;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.SplitMargin;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboArrowOffset;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric45;
                default:
					return 0;
			}
		}

        internal int GetShadowWidth(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.HorizontalInset;
                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.ResizeGripSize;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.FloatingBorderInset;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric43;
                default:
                    return 0;
            }
        }
        
        internal int GetFrameWidth(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric25;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.LabelOffset;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.DockedBorderWidth;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric20;
                default:
					return 0;
			}
		}

		internal int GetFrameHeight(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.HorizontalSeparatorOffset;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.TextPaddingX;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.PopupInset;
				case ToolbarStyles.IE:
					return ToolbarPainting.IEPainter.LayoutMetric14;
				default:
					return 0;
			}
		}

		internal int GetItemSpacing(ToolbarStyles style)
		{
			switch (style)
			{
				case ToolbarStyles.OfficeXP:
					return ToolbarPainting.BandPainter.LayoutMetric17;
				case ToolbarStyles.Office2000:
					return ToolbarPainting.Office2000Painter.DropDownWidth;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ItemGap;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric21;
                default:
					return 0;
			}
		}

        internal int GetSeparatorMargin(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric45;
                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.SplitArrowSize;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboTextInset;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric46;
                default:
                    return 0;
            }
        }

        internal int GetOverflowSize(ToolbarStyles style)
        {
            switch (style)
            {
                case ToolbarStyles.OfficeXP:
                    return ToolbarPainting.BandPainter.LayoutMetric46;
                case ToolbarStyles.Office2000:
                    return ToolbarPainting.Office2000Painter.SplitArrowInset;
                case ToolbarStyles.Office2003:
                    return ToolbarPainting.Office2003Painter.ComboTextPadding;
                case ToolbarStyles.IE:
                    return ToolbarPainting.IEPainter.LayoutMetric47;
                default:
                    return 0;
            }
        }


		[Description("Gets or sets whether the band's Size is to be calculated."), Localizable(true), DefaultValue(true)]
		public bool AutoSize
		{
			get { return this.m_AutoSize; }
			// Turning AutoSize on or off does not change bandSize itself. It raises the layout
			// flags so the next layout pass either recalculates the size or keeps the stored one.
			set
			{
				if (this.m_AutoSize != value)
				{
					this.m_AutoSize = value;
					this.needsCalcSize = true;
					this.needsLocationSet = true;
					this.needsInvalidate = true;
					this.IsDirty = true;
					this.Refresh();
				}
			}
		}

		#region from toolsmanager

		[Browsable(false)]
		internal int GrabBandOffset
		{
			get { return this.m_nGrabBandOffset; }
			set { this.m_nGrabBandOffset = value; }
		}

		/// <summary>
		/// Set-only. It writes the offset into the floating window that hosts this band, and does
		/// nothing when the band is not floating or there is no dock manager.
		/// </summary>
		internal System.Drawing.Point FloatGrabBandOffset
		{
			set
			{
				if (this.UiToolbarManager != null && this.UiToolbarManager.BandDockManager != null)
				{
                    FloatingWindow dockableWindow = this.UiToolbarManager.BandDockManager.FindFloatingForm(this);
					if (dockableWindow != null)
					{
						dockableWindow.m_ptGrabBandOffset = value;
					}
				}
			}
		}
		#endregion


		[Browsable(false)]
		internal BandCollection BandsLocation
		{
			get { return this.m_oBandsLocation; }
			set { this.m_oBandsLocation = value; }
		}

		internal Tool OwnerTool
		{
			get { return this.m_oOwnerTool; }
			set { this.m_oOwnerTool = value; }
		}

		/// <summary>
		/// Public read-only view of the same field as OwnerTool.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
        public Tool DisplayTool
		{
			get { return this.m_oOwnerTool; }
		}

		[Browsable(false)]
		internal int LengthHorizDisplay
		{
            get { return this.lengthHorizDisplay; }
            // Raises the layout and dirty flags but does not call Refresh, so the caller must
            // trigger the repaint.
            set
            {
                if (lengthHorizDisplay != value)
                {
                    lengthHorizDisplay = value;
                    needsCalcSize = true;
                    needsLocationSet = true;
                    needsInvalidate = true;
                    this.IsDirty = true;
                }
            }
        }

		internal bool HasAccelerator(int keyCode)
		{
			return this.ContainsAccelerator(keyCode);
		}
		
		/// <summary>
		/// Compares the upper-cased first character of each visible tool's accelerator with the key
		/// code. For example, accelerator "f" gives 'F' (70), which matches a keyCode of 70.
		/// </summary>
		protected virtual bool ContainsAccelerator(int keyCode)
		{
			int nCount = this.tools.Count;
			for (int i = 0; i < nCount; i++)
			{
				Tool t = this.tools[i];
                if (t.ToolAccelerator.Length > 0 && t.ToolAccelerator.ToUpper()[0] == keyCode && t.Visible == true)
					return true;
			}
			return false;
		}
		
		/// <summary>
		/// The base reports no hit and leaves toolReturn unchanged. Subclasses test their own
		/// regions and set the tool that was hit.
		/// </summary>
		protected virtual BandHitTestValues HitTest(Point pt, ref Tool toolReturn)
		{
			return BandHitTestValues.Nothing;
		}

        [SuppressMessage("Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId = "1#")]
        internal BandHitTestValues HitTestInternal(Point pt, ref Tool toolReturn)
        {
            return this.HitTest(pt, ref toolReturn);
        }

        /// <summary>
        /// Band specific, refreshes a single band instead of the form and all of the bands.  
        /// Use this when you only need to repaint the band.
        /// </summary>
        public virtual void Refresh()
        {
        }

        /// <summary>
        /// These three getters OR in m_bDirty. Setting a flag to false therefore has no visible
        /// effect until ClearDirtyTools clears the dirty flag.
        /// </summary>
        internal bool NeedsCalcSize
        {
            get
            {
                return needsCalcSize || m_bDirty;
            }
            set
            {
                needsCalcSize = value;
            }
        }

        internal bool NeedsInvalidate
        {
            get
            {
                return needsInvalidate || m_bDirty;
            }
            set
            {
                needsInvalidate = value;
            }
        }

        internal bool NeedsLocationSet
        {
            get
            {
                return needsLocationSet || m_bDirty;
            }
            set
            {
                needsLocationSet = value;
            }
        }
        #endregion

        #region background stuff

        [DefaultValue(null), Localizable(true)]
        [Category("Appearance"), Description("Gets or sets the Image used on the background of this band.")]
        public Image BackgroundPicture
        {
            get { return this.backgroundPicture; }
            // No equality check: every assignment rebuilds the scaled copy for the current Size,
            // refreshes, and records the change.
            set
            {
                this.backgroundPicture = value;
                UpdateBackgroundScaled(this.Size);
                needsInvalidate = true;
                this.IsDirty = true;
                this.Refresh();

                if (this.UiToolbarManager != null)
                {
                    this.UiToolbarManager.RecordBandPropertyChange(this, "BackgroundPicture", value, ToolbarFeature.ChangeInfoBackgroundPicture);
                }
            }
        }

        /// <summary>
        /// With no picture or an empty area, the scaled copy is disposed and cleared. Otherwise it
        /// is replaced by a tiled image that fills the area.
        /// </summary>
        protected void UpdateBackgroundScaled(Size szArea)
        {

            if (backgroundPicture == null || szArea.IsEmpty)
            {
                if (scaledBackground != null)
                {
                    scaledBackground.Dispose();
                    scaledBackground = null;
                }
                return;
            }

            this.scaledBackground = ImageSerializer.BitmapEffects.TileImage(backgroundPicture, szArea);

        }

        #endregion

        internal void DrawInternal(Graphics g, Rectangle rcDrawLoc, bool bHorizontal)
        {
            this.Draw(g, rcDrawLoc, bHorizontal);
        }

        /// <summary>
        /// The fixed order puts the background first and the adornments over the tools. CustomDraw
        /// is raised last so user painting lands on top of everything.
        /// </summary>
        virtual protected void Draw(Graphics g, Rectangle rcDrawLoc, bool bHorizontal)
		{
			this.DrawBack(g, rcDrawLoc);
			this.DrawBorder(g, rcDrawLoc);
			this.DrawTools(g, rcDrawLoc, bHorizontal);
            this.DrawAdornments(g, rcDrawLoc, bHorizontal);

            this.RaiseCustomDraw(g, rcDrawLoc);
        }

		protected abstract void DrawBack(Graphics g, Rectangle rcDrawLoc);

        protected abstract void DrawAdornments(Graphics g, Rectangle rcDrawLoc, bool horizontal);

		protected abstract void DrawBorder(Graphics g, Rectangle rcDrawLoc);

		protected abstract void DrawTools(Graphics g, Rectangle rcDrawLoc, bool horizontal);

		/// <summary>
		/// Tools are expected to be ordered by DockedWrapRow, so the loop stops at the first tool
		/// in a later row. Hidden tools count here too. The result is the widest tool in the row,
		/// or 0 when the row is empty.
		/// </summary>
		internal int GetDockedRowWidth(int row)
		{
			Tool t;
			int nMaxWidth = 0;
			int nCount = this.tools.Count;
			for (int i = 0; i < nCount; i++)
			{
				t = this.tools[i];

				if (t.DockedWrapRow > row) break;
				if (t.DockedWrapRow >= row)
				{
					if (t.Size.Width > nMaxWidth) nMaxWidth = t.Size.Width;
				}
			}
			return nMaxWidth;
		}

		/// <summary>
		/// Starts from 22, so a row whose visible tools are all shorter still reports 22. For
		/// example, heights 18 and 24 give 24. Only visible tools count.
		/// </summary>
		internal int GetDockedRowHeight(int row)
		{
			Tool t;
			int nMaxHeight = 22;
			int nCount = this.tools.Count;
			for (int i = 0; i < nCount; i++)
			{
				t = this.tools[i];
				if (t.Visible && t.InternalVisibleTool)
				{
					if (t.DockedWrapRow > row) break;
					if (t.DockedWrapRow >= row)
					{
						if (t.Size.Height > nMaxHeight) nMaxHeight = t.Size.Height;
					}
				}
			}
			return nMaxHeight;

		}

		/// <summary>
		/// Floating-layout version of the row height. It has no minimum and returns 0 for a row
		/// with no visible tools.
		/// </summary>
		internal int GetFloatRowHeight(int row)
		{
			Tool t;
			int nMaxHeight = 0;
			int nCount = this.tools.Count;
			for (int i = 0; i < nCount; i++)
			{
				t = this.tools[i];
				if (t.Visible && t.InternalVisibleTool)
				{
					if (t.FloatWrapRow > row) break;
					if (t.FloatWrapRow >= row)
					{
						if (t.Size.Height > nMaxHeight) nMaxHeight = t.Size.Height;
					}
				}
			}
			return nMaxHeight;
		}

		protected virtual void SetLocations(Graphics graphics)
		{
		}

		protected internal virtual void CalcSize(Graphics graphics)
		{
		}

        /// <summary>
        /// Unsubscribes from the collection, cleans up the tools from last to first, then disposes
        /// the collection and sets it to null. Next, any floating window that hosts the band is
        /// closed, removed from the owner form and the popup list, and disposed. Clearing the
        /// manager last leaves the tools untouched, because tools is already null.
        /// </summary>
        virtual protected void CleanUp()
        {
            if (this.tools != null)
            {
                this.tools.CollectionChanged -= new EventHandler(HandleToolsChanged);

                int nCount = this.tools.Count;
                for (int nPos = nCount - 1; nPos >= 0; nPos--)
                {
                    this.tools[nPos].CleanUpIfNotKept(); // remove dependencies
                }

                this.tools.Dispose();
                this.tools = null;
            }

            if (this.UiToolbarManager != null)
            {
                if (this.UiToolbarManager.BandDockManager != null)
                {
                    FloatingWindow dockableWindow = this.UiToolbarManager.BandDockManager.FindFloatingForm(this);
                    if (dockableWindow != null)
                    {
                        dockableWindow.Close();

                        if (this.UiToolbarManager.Parent != null && this.UiToolbarManager.Parent.FindForm() != null)
                        {
                            this.UiToolbarManager.Parent.FindForm().RemoveOwnedForm(dockableWindow);
                        }

                        if (this.UiToolbarManager.OwnedPopupForms != null)
                        {
                            this.UiToolbarManager.OwnedPopupForms.Remove(dockableWindow);
                        }

                        dockableWindow.Dispose();
                        dockableWindow = null;
                    }
                }

                this.UiToolbarManager = null;
            }
        }

        /// <summary>
        /// Only defers to Component.Dispose, which removes the band from its container and raises
        /// Disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
    }
}
