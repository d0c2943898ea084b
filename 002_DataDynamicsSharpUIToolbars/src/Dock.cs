/*
 * Provides the control that sits on one edge of a host and holds docked toolbar bands in rows. It
 * also answers mouse, keyboard and drag-and-drop input for those bands. LoadResources must run
 * after construction: it loads the images and cursors that all docks share, creates the empty band
 * and row collections, and fixes the dock's edge and orientation. Each band operation updates
 * DockedBands and Rows together, then copies row indices back into the bands, then resizes the
 * dock through UpdateDockSize, which derives thickness from the rows and places them with
 * PositionRows. Mouse and drop events go to the BandLayoutManager, and during a captured band drag
 * they are remapped to the dock that currently holds the active band.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Reflection;
using System.Windows.Forms;
using System.Resources;
using System.Runtime.CompilerServices;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// This is the panel that we'll place bands inside. It's called a Dock because
	/// it's a placeholder that can hold docked bands that would otherwise be
	/// unparented if floating and hidden if dumped into a menu.
	/// </summary>
	//==========================================================================
	//
	//
	//	Dock
	//
	//
	//==========================================================================
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	[TypeConverter("DataDynamics.SharpUI.Toolbars.Design.DockTypeConverter, SharpUI.Toolbars.Design")]
    [DesignerAttribute("DataDynamics.SharpUI.Toolbars.Design.DockAreaDesigner, SharpUI.Toolbars.Design", typeof(IDesigner))]
	[DesignerSerializer("DataDynamics.SharpUI.Toolbars.Design.DockCodeDomSerializer, SharpUI.Toolbars.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design")]
	public sealed class Dock : System.Windows.Forms.UserControl, IToolDragHandler
	{
		/// <summary>
		/// Fixed control names for the four edges; LoadResources assigns the matching one to both
		/// Name and Text according to dockArea.
		/// </summary>
		static internal string DockTopName = "dockTop";
		static internal string DockRightName = "dockRight";
		static internal string DockBottomName = "dockBottom";
		static internal string DockLeftName = "dockLeft";

		// window messages
		//
		private const int WM_MOUSEMOVE		= 0x0200;
		/// <summary>
		/// Raw mouse message identifiers, read only by DesignTimeWndProc, which sees messages
		/// before normal event dispatch.
		/// </summary>
		private const int WM_LBUTTONDOWN	= 0x0201;
		private const int WM_LBUTTONUP		= 0x0202;
		private const int WM_RBUTTONDOWN	= 0x0204;
		private const int WM_RBUTTONUP		= 0x0205;
		private const int WM_CONTEXTMENU	= 0x007B;

		// dock variables
		//
		bool				showDragIndicator	= false;
		/// <summary>
		/// Set by a dragging AppendBand or InsertBandIntoRow and by the manager; cleared on Escape
		/// and when a mouse move arrives with the left button up.
		/// </summary>
		bool				mouseDrag			= false;
		bool				justResized			= false;
		int					grabPoint			= 0;
		bool				suppressResize		= false;
		/// <summary>
		/// Indicator rectangle in client coordinates, set through IToolDragHandler.DragBounds and
		/// drawn by PaintContents only while showDragIndicator is true.
		/// </summary>
		Rectangle			dragIndicator		= Rectangle.Empty;

		/// <summary>
		/// Static, so all Dock instances share one set of cursors and bitmaps; LoadResources fills
		/// each only while it is still null, so later docks reuse the first loaded copy.
		/// </summary>
		internal static Cursor ToolDragCursor;
		internal static Cursor ToolDropCursor;
		internal static Cursor ToolCopyCursor;
		/// <summary>
		/// Shared images, loaded once from embedded resources with one background colour made
		/// transparent per image.
		/// </summary>
		internal static   Bitmap DownArrowImage;
		internal static   Bitmap DownArrowLargeImage;
		internal static   Bitmap DownArrowWhiteImage;
		internal static   Bitmap TopMoreToolsImage;
		internal static   Bitmap TopMoreToolsLargeImage;
		internal static   Bitmap LeftArrowImage;
		internal static   Bitmap LeftMoreToolsImage;
		internal static   Bitmap LeftArrowLargeImage;
		internal static   Bitmap LeftMoreToolsLargeImage;
		internal static   Bitmap CheckMarkImage;
		internal static   Bitmap CheckMarkWhiteImage;
		internal static   Bitmap CloseImage;
		internal static   Bitmap MaxRestoreImage;
		internal static   Bitmap MinimizeImage;
		internal static   Bitmap MaxRestoreWhiteImage;
		internal static   Bitmap MinimizeWhiteImage;
		internal static   Bitmap LayoutEditorImage;
		internal static   Bitmap ButtonToolImage;
		internal static   Bitmap ControlToolImage;
		internal static   Bitmap PopupToolImage;
		internal static   Bitmap ListToolImage;
		internal static   Bitmap StaticToolImage;
		internal static   Bitmap MdiListToolImage;
		internal static   Bitmap EditToolImage;
		internal static   Bitmap SplitPopupToolImage;
		internal static   Bitmap CommandImage;
		internal static   Bitmap CommandReferenceImage;
		internal static   Bitmap PopupMenuImage;
		internal static   Bitmap PopupToolbarImage;
		internal static   Bitmap MenubarImage;
		internal static   Bitmap StatusbarImage;
		internal static   Bitmap ToolbarImage;
		internal static   Bitmap ActiveBarImage;
		internal static   Bitmap AddToolWindowImage;
		internal static   Bitmap OpenImage;
		internal static   Bitmap SaveImage;
		internal static   Bitmap AddCommandImage;
		internal static   Bitmap ButtonCommandImage;
		internal static   Bitmap EditCommandImage;
		internal static   Bitmap ListCommandImage;
		internal static   Bitmap MdiListCommandImage;
		internal static   Bitmap PopupCommandImage;
		internal static   Bitmap LinkArrowImage;
		internal static   Bitmap ButtonCommandLinkImage;
		internal static   Bitmap EditCommandLinkImage;
		internal static   Bitmap ListCommandLinkImage;
		internal static   Bitmap MdiListCommandLinkImage;
		internal static   Bitmap PopupCommandLinkImage;
		// class variables
		//
		bool				isHorizontal			= false;

		/// <summary>
		/// dockedBands and rows stay null until LoadResources replaces them with new empty
		/// collections, so band operations need that call first.
		/// </summary>
		BandCollection		dockedBands			= null;
		BandRowCollection	rows				= null;
		BandLayoutManager	bandDockManager		= null;
		DockableBand		draggingBand		= null;
		UiToolbarManager	toolbarManager		= null;
		/// <summary>
		/// Background picture tiled to the current ClientSize; rebuilt in PaintContents whenever
		/// the size differs, and cleared by ClearBackgroundCache.
		/// </summary>
		System.Drawing.Bitmap		backgroundCache		= null;
		/// <summary>
		/// Chooses edge, orientation and row order; it defaults to Top until a constructor or
		/// DockedAt changes it.
		/// </summary>
		DockAreaTypes		dockArea			= DockAreaTypes.Top;

		//=======================================================================
		public Dock()
		{
			// Parameterless constructor for designer and serialization use; it sets no parent,
			// manager or edge, so those come later through properties and LoadResources.
			AllowDrop			= true;

			this.AccessibleRole	= AccessibleRole.Default;
			this.AccessibleName	= "";
		}

		public UiToolbarManager UiToolbarManager
		{
			get
			{
				return this.toolbarManager;
			}
			set
			{
				// Assigning the manager also adds this dock to the manager's pendingDocks list.
				this.toolbarManager = value;
				this.toolbarManager.pendingDocks.Add(this);
			}
		}

		//=======================================================================
		internal Dock(DockAreaTypes dlLoc, Control ctlParent, UiToolbarManager ab) : base()
		{
			// Parent is set before the manager and edge are stored; LoadResources is not called
			// here and must follow.
			AllowDrop			= true;
			Parent				= ctlParent;
			this.toolbarManager = ab;
			dockArea		= dlLoc;
			this.AccessibleRole	= AccessibleRole.Default;
			this.AccessibleName	= "";
		}

		//=======================================================================
		internal void LoadResources()
		{
			// Each resource below is built only when its static field is still null, so calling
			// this for every dock loads each image once per process.
			try
			{

				// arrow and background bitmap
				if(DownArrowImage==null)
				{
					DownArrowImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.DownArrow.bmp"));
					// Images differ in their transparent colour: white for most arrows, black for
					// the white variants and the open and save images, magenta for the toolbox
					// editor images.
					DownArrowImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(DownArrowLargeImage==null)
				{
					DownArrowLargeImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.DownArrowLarge.bmp"));
					DownArrowLargeImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(DownArrowWhiteImage==null)
				{
					DownArrowWhiteImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.DownArrowWhite.bmp"));
					DownArrowWhiteImage.MakeTransparent(System.Drawing.Color.Black);
				}

				if(TopMoreToolsImage==null)
				{
					TopMoreToolsImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.TopMoreTools.bmp"));
					TopMoreToolsImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(TopMoreToolsLargeImage==null)
				{
					TopMoreToolsLargeImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.TopMoreToolsLarge.bmp"));
					TopMoreToolsLargeImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(LeftArrowImage==null)
				{
					LeftArrowImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.LeftArrow.bmp"));
					LeftArrowImage.MakeTransparent(System.Drawing.Color.White);
				}


				if(LeftArrowLargeImage==null)
				{
					LeftArrowLargeImage= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.LeftArrowLarge.bmp"));
					LeftArrowLargeImage.MakeTransparent(System.Drawing.Color.White);
				}


				if(LeftMoreToolsImage==null)
				{
					LeftMoreToolsImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.LeftMoreTools.bmp"));
					LeftMoreToolsImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(LeftMoreToolsLargeImage==null)
				{
					LeftMoreToolsLargeImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.LeftMoreToolsLarge.bmp"));
					LeftMoreToolsLargeImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(CheckMarkImage==null)
				{
					CheckMarkImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.CheckMark.bmp"));
					CheckMarkImage.MakeTransparent(System.Drawing.Color.White);
				}


				if(CheckMarkWhiteImage==null)
				{
					CheckMarkWhiteImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.CheckMarkWhite.bmp"));
					CheckMarkWhiteImage.MakeTransparent(System.Drawing.Color.Black);
				}

				if(MaxRestoreImage==null)
				{
					MaxRestoreImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.MaxRestore.bmp"));
					MaxRestoreImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(MinimizeImage==null)
				{
					MinimizeImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Minimize.bmp"));
					MinimizeImage.MakeTransparent(System.Drawing.Color.White);
				}

				if(MaxRestoreWhiteImage==null)
				{
					MaxRestoreWhiteImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.MaxRestoreWhite.bmp"));
					MaxRestoreWhiteImage.MakeTransparent(System.Drawing.Color.Black);
				}

				if(MinimizeWhiteImage==null)
				{
					MinimizeWhiteImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.MinimizeWhite.bmp"));
					MinimizeWhiteImage.MakeTransparent(System.Drawing.Color.Black);
				}

				if(CloseImage==null)
				{
					CloseImage	= new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Close.bmp"));
					CloseImage.MakeTransparent(System.Drawing.Color.White);
				}

				//Integration for toolbox editor
				if(AddToolWindowImage == null)
				{
					AddToolWindowImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.addtoolwindow.BMP"));
					AddToolWindowImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(SaveImage == null)
				{
					SaveImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Save.bmp"));
					SaveImage.MakeTransparent(System.Drawing.Color.Black);
				}

				if(OpenImage == null)
				{
					OpenImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Open.bmp"));
					OpenImage.MakeTransparent(System.Drawing.Color.Black);
				}

				//Integration for toolbox editor
				if(AddCommandImage == null)
				{
					AddCommandImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.AddCommand.bmp"));
					AddCommandImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ButtonCommandImage == null)
				{
					ButtonCommandImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ButtonCommand.bmp"));
					ButtonCommandImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ListCommandImage == null)
				{
					ListCommandImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ListCommand.bmp"));
					ListCommandImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(MdiListCommandImage == null)
				{
					MdiListCommandImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.MdiListCommand.bmp"));
					MdiListCommandImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(EditCommandImage == null)
				{
					EditCommandImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.EditCommand.bmp"));
					EditCommandImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(PopupCommandImage == null)
				{
					PopupCommandImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.PopupCommand.bmp"));
					PopupCommandImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ButtonCommandLinkImage == null)
				{
					ButtonCommandLinkImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ButtonCommandLink.bmp"));
					ButtonCommandLinkImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ListCommandLinkImage == null)
				{
					ListCommandLinkImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ListCommandLink.bmp"));
					ListCommandLinkImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(MdiListCommandLinkImage == null)
				{
					MdiListCommandLinkImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.MdiListCommandLink.bmp"));
					MdiListCommandLinkImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(EditCommandLinkImage == null)
				{
					EditCommandLinkImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.EditCommandLink.bmp"));
					EditCommandLinkImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(PopupCommandLinkImage == null)
				{
					PopupCommandLinkImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.PopupCommandLink.bmp"));
					PopupCommandLinkImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(LinkArrowImage == null)
				{
					// This image is stored without a transparent colour.
					LinkArrowImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.LinkArrow.bmp"));
				}

				// drag cursors
				//
				if(ToolDropCursor==null)
					ToolDropCursor	= new Cursor(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ToolDrop.cur"));

				if(ToolDragCursor==null)
					ToolDragCursor	= new Cursor(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ToolDrag.cur"));

				if(ToolCopyCursor==null)
					ToolCopyCursor	= new Cursor(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ToolCopy.cur"));


				if(LayoutEditorImage==null)
				{
					Stream st = this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.LayoutEditor.ico");
					// Icon resources are converted to bitmaps instead of being made transparent.
					Icon ic = new Icon(st);
					LayoutEditorImage= ic.ToBitmap();
				}

				//toolbox editor
				if(ButtonToolImage == null)
				{
					ButtonToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ButtonTool.bmp"));
					ButtonToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(EditToolImage == null)
				{
					EditToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.EditTool.bmp"));
					EditToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(PopupToolImage == null)
				{
					PopupToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.PopupTool.bmp"));
					PopupToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(StaticToolImage == null)
				{
					StaticToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.StaticTool.bmp"));
					StaticToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ControlToolImage == null)
				{
					ControlToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ControlTool.bmp"));
					ControlToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ListToolImage == null)
				{
					ListToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ListTool.bmp"));
					ListToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(MdiListToolImage == null)
				{
					MdiListToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.MdiListTool.bmp"));
					MdiListToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(SplitPopupToolImage == null)
				{
					SplitPopupToolImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.SplitPopupTool.bmp"));
					SplitPopupToolImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(CommandImage == null)
				{
					System.IO.Stream st = this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Command.ico");
					System.Drawing.Icon ic = new System.Drawing.Icon(st);
					CommandImage= ic.ToBitmap();
				}

				if(CommandReferenceImage == null)
				{
					System.IO.Stream st = this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.CommandReference.ico");
					System.Drawing.Icon ic = new System.Drawing.Icon(st);
					CommandReferenceImage= ic.ToBitmap();
				}

				if(PopupMenuImage == null)
				{
					PopupMenuImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.PopupMenu.bmp"));
					PopupMenuImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(PopupToolbarImage == null)
				{
					PopupToolbarImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.PopupToolbar.bmp"));
					PopupToolbarImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(MenubarImage == null)
				{
					MenubarImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Menubar.bmp"));
					MenubarImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(StatusbarImage == null)
				{
					StatusbarImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Statusbar.bmp"));
					StatusbarImage.MakeTransparent(System.Drawing.Color.Magenta);
				}

				if(ToolbarImage == null)
				{
					ToolbarImage = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.Toolbar.bmp"));
					ToolbarImage.MakeTransparent(System.Drawing.Color.Magenta);
				}


				if(ActiveBarImage == null)
				{
					Stream st = this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.SharpUI.Toolbars.Res.ActiveBar.ico");
					Icon ic = new Icon(st);
					ActiveBarImage= ic.ToBitmap();
				}
			
			}
			catch (System.IO.IOException)
			{
				// On an IOException only these two cursors get stock fallbacks; any image or the
				// copy cursor not yet loaded stays null, and a null copy cursor makes
				// GetDragCursor return null so OnGiveFeedback falls back to default cursors.
				if(ToolDropCursor==null)
					ToolDropCursor	= Cursors.No;

				if(ToolDragCursor==null)
					ToolDragCursor	= Cursors.Hand;
			}

			// init variables
			//
			dockedBands		= new BandCollection();
			// The collections are replaced even if bands existed before, so this must run before
			// any band is added.
			rows	= new BandRowCollection();
			bandDockManager		= null;

			// internal properties
			//
			switch (dockArea)
			{
				// Top and Bottom lay rows out horizontally and Left and Right vertically; Floating
				// matches no case, which leaves isHorizontal false and the Dock style unchanged.
				case DockAreaTypes.Bottom:
					this.Name					= DockBottomName;
					this.Text					= DockBottomName;
					this.Dock					= DockStyle.Bottom;
					isHorizontal				= true;
					break;

				case DockAreaTypes.Left:
					this.Name					= DockLeftName;
                    this.Text					= DockLeftName;
					this.Dock					= DockStyle.Left;
					isHorizontal				= false;
					break;

				case DockAreaTypes.Top:
					this.Name					= DockTopName;
					this.Text					= DockTopName;
					this.Dock					= DockStyle.Top;
					isHorizontal				= true;
					break;

				case DockAreaTypes.Right:
					this.Name					= DockRightName;
                    this.Text					= DockRightName;
					this.Dock					= DockStyle.Right;
					isHorizontal				= false;
					break;
			}
			// independent from virtual size
			this.ResizeRedraw	= false;
			// don't tab to me!
			this.TabStop		= false;

			// trap esc key when dragging
			if (Parent!=null)
				Parent.KeyDown	+= new KeyEventHandler(OnKeyDown);

			// UserPaint with AllPaintingInWmPaint and DoubleBuffer makes OnPaint draw everything
			// into one buffer, which is why OnPaintBackground is left empty.
			SetStyle(ControlStyles.ContainerControl | ControlStyles.UserPaint | ControlStyles.StandardClick | ControlStyles.Selectable | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.StandardDoubleClick | ControlStyles.ResizeRedraw, false);

		}


		internal BandCollection DockedBands
		{
			get
			{
				return dockedBands;
			}
			set
			{
				dockedBands			= value;
			}
		}

		internal DockAreaTypes DockedAt
		{
			get
			{
				return dockArea;
			}
			set
			{
				dockArea		= value;
			}
		}

		internal BandRowCollection Rows
		{
			get
			{
				return rows;
			}
			set
			{
				rows			= value;
			}
		}

		internal DockableBand DraggingBand
		{
			get
			{
				return draggingBand;
			}
			set
			{
				draggingBand			= value;
			}
		}

		internal bool JustResized
		{
			get
			{
				return justResized;
			}
			set
			{
				justResized			= value;
			}
		}

		internal bool MouseDrag
		{
			get
			{
				return mouseDrag;
			}
			set
			{
				mouseDrag			= value;
			}
		}

		internal BandLayoutManager BandDockManager
		{
			get
			{
				return bandDockManager;
			}
			set
			{
				bandDockManager			= value;
			}
		}

		internal int GrabPoint
		{
			get
			{
				return grabPoint;
			}
			set
			{
				grabPoint		= value;
			}
		}

		internal bool DesignTimeMode
		{
			get
			{
				// False whenever the layout manager or its toolbar manager is missing, so a dock
				// not yet attached behaves as at run time.
				return BandDockManager != null && BandDockManager.ToolbarManager!=null && BandDockManager.ToolbarManager.DesignTimeMode;
			}
		}

		internal bool Horizontal
		{
			get
			{
				return isHorizontal;
			}
		}

		internal int LengthHoriz
		{
			get
			{
				// Length along the direction bands run: client width for top and bottom docks,
				// client height for left and right docks.
				if(isHorizontal)
					return ClientSize.Width;
				else
					return ClientSize.Height;
			}
		}

		internal void ClearBackgroundCache()
		{
			// Drops the tiled picture so the next paint tiles the current BackgroundPicture again.
			backgroundCache		= null;
		}

		//=======================================================================
		internal void PaintContents(PaintEventArgs e)
		{
			// Paints nothing until a layout manager with a toolbar manager is attached, and
			// nothing for an empty client area.
			if (BandDockManager==null || BandDockManager.ToolbarManager==null)	return;

			// test for actual paint
			Graphics g	= e.Graphics;
			if (ClientRectangle.Width<=0 || ClientRectangle.Height<=0)
			{
				return;
			}

			Rectangle clip	= e.ClipRectangle;
			// draw background
            //
            if (BandDockManager.ToolbarManager.ToolbarStyle==ToolbarStyles.Office2003)
			{
				// The gradient brush spans the parent's client rectangle, not the dock's, and runs
				// horizontally from DockBeginGradient to DockEndGradient.
				LinearGradientBrush  branchbru  = new LinearGradientBrush(Parent.ClientRectangle, BandDockManager.ToolbarManager.DockBeginGradient, BandDockManager.ToolbarManager.DockEndGradient, LinearGradientMode.Horizontal);
				switch(this.Dock)
				{
					case DockStyle.Right:
						float width = (float)(Convert.ToDecimal(Parent.Width - Width) / Convert.ToDecimal(Parent.Width));
						Blend blend = new Blend(2);
						// Only a right dock gets a blend, which starts the gradient at 95 percent
						// toward the end colour.
						blend.Factors = new float[]{0.95f,1.0f};
						blend.Positions = new float[]{0.0f,1.0f};
						branchbru.Blend = blend;
						break;
				}
				g.FillRectangle(branchbru,ClientRectangle);
			}
			else
				g.FillRectangle(new SolidBrush(BandDockManager.ToolbarManager.BackColor),clip);

			// draw background picture
			if (BandDockManager.ToolbarManager.BackgroundPicture!=null)
			{
				if (!ClientSize.IsEmpty)
				{
					// The cached tile is rebuilt only when missing or when its size no longer
					// matches ClientSize, so repaints at one size reuse it.
					if (backgroundCache==null || !backgroundCache.Size.Equals(ClientSize))
					{
						// (re?)size
						backgroundCache	= ImageSerializer.BitmapEffects.TileImage(BandDockManager.ToolbarManager.BackgroundPicture, ClientSize);
					}
					g.DrawImageUnscaled(backgroundCache, ClientRectangle);
				}
			}

			// draw bands
			int iCount	= DockedBands.Count;
			for (int i=0;i<iCount;i++)
			{
				// Bands are drawn in collection order into the BandArea each already holds; hidden
				// bands are skipped.
				DockableBand dl	= (DockableBand)DockedBands[i];
				if (!dl.Visible)
					continue;
				Rectangle rDraw	= dl.BandArea;
				dl.DrawInternal(g, rDraw, isHorizontal);
			}

			// drag indication
			if (showDragIndicator)
			{
				// The indicator is drawn last so it lies above the bands; two-pixel-wide caps at
				// each end form an I-beam, for example X 100 gives caps over X 98 to 103 and 99 to
				// 102 around the bar itself.
				if (isHorizontal)
				{
					// horizontal
					g.FillRectangle(Brushes.Black, dragIndicator.X-2, dragIndicator.Y, 6, 1);
					g.FillRectangle(Brushes.Black, dragIndicator.X-1, dragIndicator.Y+1, 4, 1);
					g.FillRectangle(Brushes.Black, dragIndicator.X-2, dragIndicator.Y+dragIndicator.Height-1, 6, 1);
					g.FillRectangle(Brushes.Black, dragIndicator.X-1, dragIndicator.Y+dragIndicator.Height-2, 4, 1);
					g.FillRectangle(Brushes.Black, dragIndicator);
				}
				else
				{
					// vertical
					g.FillRectangle(Brushes.Black, dragIndicator.X, dragIndicator.Y-2, 1, 6);
					g.FillRectangle(Brushes.Black, dragIndicator.X+1, dragIndicator.Y-1, 1, 4);
					g.FillRectangle(Brushes.Black, dragIndicator.X+dragIndicator.Width-1, dragIndicator.Y-2, 1, 6);
					g.FillRectangle(Brushes.Black, dragIndicator.X+dragIndicator.Width-2, dragIndicator.Y-1, 1, 4);
					g.FillRectangle(Brushes.Black, dragIndicator);
				}
			}
		}

		//=======================================================================
		internal void AppendBand(DockableBand bndNew, bool bDragging, bool bRecalc)
		{
			// The band's location and edge are updated before ReparentAllTools, so the tools are
			// re-parented with the new dock already known.
			bndNew.BandsLocation	= DockedBands;

			if (bndNew.DockingArea != dockArea)
			{
				bndNew.DockingArea	= dockArea;
			}

			bndNew.ReparentAllTools();
			DockedBands.Add(bndNew);
			// The band always gets a new row of its own here; InsertBandIntoRow is the variant
			// that targets a given row.
			Rows.AddNewRow(bndNew);

			// Row indices are copied into the bands before Reindex, so both reflect the new row
			// layout.
			UpdateDockingRows();
			DockedBands.Reindex();

			if (bRecalc)
			{
				// NOTE: both actually needed for all cases due to the change from here/size to top/left/bottom/right
				bndNew.RecalcAllTools();
				bndNew.Refresh();

				// The rows' PaintBands pass runs with this dock's Graphics before RecalcLayout, so
				// the resize reads row heights that include the new band.
				Graphics g	= CreateGraphics();
				rows.PaintBands(g);
				g.Dispose();

				RecalcLayout();
				Update();
			}

			if (bDragging)
			{
				// A dragging append makes the new band the manager's active band and captures the
				// mouse through the manager, so later moves reach OnMouseMove with Capture set.
				draggingBand				= bndNew;
				BandDockManager.ActiveBand		= draggingBand;
				SetMouseCapture(true);
			}

			// Written even when not dragging, so a non-dragging append also clears the drag flag.
			mouseDrag				= bDragging;
			bandDockManager.ToolbarManager.RefreshDockLayout();
		}

		//=======================================================================
		internal void InsertBandAtPoint(DockableBand bndNew, bool bDragging, Point pntEntry, bool bTopOrLeft, bool bRecalc)
		{
			// y starts at one row spacing because the space before the first row is implicit.
			int iNewRow			= 0;
			int y					= BandRow.Spacing;
			Point pt			= PointToClient(pntEntry);

			int iDropPos; // drop y/x on horiz/vert
			// The drop position is measured across the rows: Y for horizontal docks, X for
			// vertical ones.
			if (isHorizontal)
				iDropPos	= pt.Y;
			else
				iDropPos	= pt.X;

			// With bTopOrLeft, rows are scanned from index 0, and each row's height plus spacing
			// is added until the running edge passes the drop; with spacing 2, rows of 24 and a
			// drop at 30, row 0 ends at 28 and row 1 at 54, so row 1 is chosen. A drop past every
			// row yields Rows.Count.
			if (bTopOrLeft)
				for (iNewRow=0;iNewRow<Rows.Count;iNewRow++)
				{
					y += Rows[iNewRow].RowHeight + BandRow.Spacing;
					if (y>iDropPos)
						break;
				}
			else
			{
				// Otherwise the scan starts at the last row, which PositionRows places at the far
				// side from the docked edge, and moves toward row 1; row 0 is reached only when
				// the loop runs out.
				iNewRow			= Rows.Count-1;
				if (iNewRow<0)
					iNewRow		= 0;
				for (;iNewRow>0;iNewRow--)
				{
					y			+= Rows[iNewRow].RowHeight + BandRow.Spacing;
					if (y>iDropPos)
					{
						break;
					}
				}
				// Index 0 is never chosen when the first row holds a status bar, so the band lands
				// beside it instead.
				if (Rows.FirstRowIsStatusbar && iNewRow==0)
					iNewRow		= 1;
			}

			InsertBandIntoRow(bndNew, bDragging, iNewRow, bRecalc, true);
		}

		//=======================================================================
		internal void AddBandAsNewRow(DockableBand bndNew, int iRowNumber)
		{
			// Unlike AppendBand, the edge is set through DockingAreaInternal, and the dock is
			// resized and rows placed before the tools are re-parented.
			bndNew.BandsLocation					= DockedBands;
			bndNew.DockingAreaInternal				= dockArea;
			
			DockedBands.Add(bndNew);
			Rows.InsertBand(bndNew, iRowNumber);
			
			RecalcLayout();
			PositionRows();
			UpdateDockingRows();
			DockedBands.Reindex();

			bndNew.ReparentAllTools();

			Graphics g	= CreateGraphics();
			rows.PaintBands(g);
			g.Dispose();
		}

		//=======================================================================
		internal void AddBandToRow(DockableBand bndNew, int iRowNumber, bool bOwnRow)
		{
			// Places the band into an existing row, or a new one when bOwnRow is set, then
			// recalculates its tools before the dock resizes.
			bndNew.BandsLocation					= DockedBands;
			bndNew.DockingAreaInternal				= dockArea;

			DockedBands.Add(bndNew);
			// NOTE: both actually needed due to the change from here/size to top/left/bottom/right
			Rows.InsertBandInRow(bndNew, iRowNumber, bOwnRow);
			bndNew.RecalcAllTools();
			bndNew.Refresh();
		
			RecalcLayout();
			UpdateDockingRows();
			DockedBands.Reindex();

			bndNew.ReparentAllTools();

			Graphics g	= CreateGraphics();
			rows.PaintBands(g);
			g.Dispose();
			bndNew.Invalidate();
		}

		//=======================================================================
		internal void InsertBandIntoRow(DockableBand bndNew, bool bDragging, int iRowNumber, bool bRecalc, bool bNewLine)
		{
			// Same sequence as AppendBand, but the band goes into row iRowNumber and bNewLine
			// decides whether it gets a row of its own there.
			bndNew.BandsLocation		= DockedBands;
			if (bndNew.DockingArea!=dockArea)
			{
				bndNew.DockingArea		= dockArea;
			}
			bndNew.ReparentAllTools();

			DockedBands.Add(bndNew);
			Rows.InsertBandInRow(bndNew, iRowNumber, bNewLine);

			UpdateDockingRows();
			DockedBands.Reindex();
			
			if (bRecalc)
			{
				// NOTE: both actually needed for all cases due to the change from here/size to top/left/bottom/right
				bndNew.RecalcAllTools();
				bndNew.Refresh();

				Graphics g	= CreateGraphics();
				rows.PaintBands(g);
				g.Dispose();

				RecalcLayout();
				Update();
			}

			if (bDragging)
			{
				draggingBand				= bndNew;
				BandDockManager.ActiveBand		= draggingBand;
				SetMouseCapture(true);
			}

			mouseDrag				= bDragging;
			bandDockManager.ToolbarManager.RefreshDockLayout();
		}

		//=======================================================================
		internal void ClearBands()
		{
			// Nothing happens when the collection is missing or empty.
			if (DockedBands==null)	return;
			if (DockedBands.Count<=0)return;

			while (DockedBands.Count>0)
			{
				// The first band is taken each time until the collection is empty; each is
				// detached from its row and loses its collection and row references.
				DockableBand dlTemp	= (DockableBand)DockedBands[0];
				Rows.DetachBand(dlTemp);
				DockedBands.Remove(dlTemp);
				dlTemp.BandsLocation	= null;
				dlTemp.RowLocation		= null;
			}
			
		}

		//=======================================================================
		private void UpdateDockingRows()
		{
			// Copies each band's current row index into its stored docking row, so the value saved
			// for the band matches where Rows holds it; null entries are skipped.
			foreach (Band dl in DockedBands)
			{
				if (dl!=null)
					((DockableBand)dl).DockingRowInternal	= ((DockableBand)dl).RowsIndex;
			}
		}
		//=======================================================================
		internal void RemoveBand(DockableBand bndDelete)
		{
			// Each step checks for null, so removing works on a partly set-up dock; the dock is
			// then resized because a row may have emptied.
			if (Rows!=null)
			{
				Rows.DetachBand(bndDelete);
			}
			if (DockedBands!=null)
			{
				DockedBands.Remove(bndDelete);
			}
			if (bndDelete!=null)
			{
				bndDelete.BandsLocation			= null;
				bndDelete.RowLocation			= null;
			}
			UpdateDockingRows();
			RecalcLayout();

			if (DockedBands!=null)
				DockedBands.Reindex();
		}

		//=======================================================================
		internal void MoveBandToRow(DockableBand bndMove, int iRowIndex)
		{
			// A negative target becomes row 0, and moving to the band's own row does nothing.
			int uOldLineIndex			= bndMove.RowsIndex;
			if (iRowIndex<0)
				iRowIndex				= 0;
			if (iRowIndex==uOldLineIndex)
				return;

			bool bNewLine				= false;
			// An index past the last row starts a new row, and so does a target row whose first
			// band stretches, since a stretching band keeps its row alone.
			if (iRowIndex>=Rows.Count)
				bNewLine				= true;
			else
			{
				BandRow aeTest				= Rows[iRowIndex];
				if (aeTest[0]!=null && ((DockableBand)aeTest[0]).Stretch)
					bNewLine			= true;
			}

			Rows.DetachBand(bndMove);
			Rows.InsertBandInRow(bndMove, iRowIndex, bNewLine );

			UpdateDockingRows();
			DockedBands.Reindex();

			Graphics g	= CreateGraphics();
			rows.PaintBands(g);
			g.Dispose();

			RecalcLayout();
			Invalidate();
		}

		//=======================================================================
		internal void ShiftBand(DockableBand bndMove, bool bTowardCenter)
		{
			// bNewLine starts true when the band shares its row with others, so it is moved into a
			// new row of its own.
			int iNewRow			= bndMove.RowsIndex;

			bool bNewLine		= ! (bndMove.RowLocation.Count==1);

			Rows.DetachBand(bndMove);
			
			if (bNewLine)
			{
				// When it gets a new row, moving toward the centre puts it at the next index;
				// otherwise the new row takes its current index.
				iNewRow				+= bTowardCenter ? 1 : 0;
			}
			else
			{
				// A band already alone in its row asks Rows for a usable neighbouring row; if none
				// is reported, it moves one index inward or outward into a new row.
				int iUsableRow		= Rows.FindRowIndex(iNewRow, bTowardCenter, ref bNewLine);

				if (bNewLine)
				{
					iNewRow				+= bTowardCenter ? 1 : -1;
				}
				else
				{
					iNewRow				= iUsableRow;
				}
			}

			Rows.InsertBandInRow(bndMove, iNewRow, bNewLine );
				
			
			UpdateDockingRows();
			DockedBands.Reindex();
			Graphics g	= CreateGraphics();
			rows.PaintBands(g);
			g.Dispose();

			RecalcLayout();
			PositionRows();
			Invalidate();
		}

		//=======================================================================
		protected override void OnMouseMove(MouseEventArgs e)
		{
			// While the mouse is captured for a docked band drag, the band may now belong to
			// another dock, so the point goes through screen coordinates into that dock's client
			// space, and the drag flag is copied there.
			if (Capture)
			{
				if (!bandDockManager.IsFloatingDrag && bandDockManager.ActiveBand !=null && bandDockManager.ActiveBand is DockableBand)
				{
					// mouse is captured because of dragging a toolbar
					// we need to remap the coordinates to the toolbar manager's
					// client coordinates because dragging can leave the dock
					Dock ld = bandDockManager.GetDock(((DockableBand) bandDockManager.ActiveBand).DockingArea);
					if (ld != null)
					{
						Point pt;
						pt = Point.Empty;
						pt.X = e.X;
						pt.Y = e.Y;
						pt = PointToScreen(pt);
						Point ptDock;
						ptDock = ld.PointToClient(pt);
						ld.MouseDrag	= MouseDrag;
						bandDockManager.DockMouseMove(ld, ptDock);
						return;
					}
				}

			}
			// A move without the left button means the release happened where this dock did not
			// see it, so the drag flag is dropped before forwarding.
			if ((e.Button & MouseButtons.Left)==0)
			{
				// Mouse up occurred outside the toolbar or while in other window
				MouseDrag	= false;
			}
			Point ptLocalDock	= Point.Empty;
			ptLocalDock.X	= e.X;
			ptLocalDock.Y	= e.Y;
			bandDockManager.DockMouseMove(this, ptLocalDock);
		}

		//=======================================================================
		protected override void OnMouseDown(MouseEventArgs e)
		{
			// Press points are forwarded in this dock's client coordinates; the manager decides
			// what was hit.
			Point ptLocal	= Point.Empty;
			ptLocal.X		= e.X;
			ptLocal.Y		= e.Y;
			BandDockManager.DockMouseDown(this, ptLocal);
		}
		/// <summary>
		/// Double clicks go to the manager without a position.
		/// </summary>
		protected override void OnDoubleClick(EventArgs e)
		{
			BandDockManager.DockDoubleClick();
		}
		//=======================================================================
		protected override void OnMouseUp(MouseEventArgs e)
		{
			// Same remapping as OnMouseMove: while a docked band drag holds capture, the release
			// is reported to the dock of the active band in that dock's coordinates.
			if (Capture)
			{
				if (!bandDockManager.IsFloatingDrag && bandDockManager.ActiveBand !=null && bandDockManager.ActiveBand is DockableBand)
				{
					// mouse is captured because of dragging a toolbar
					// we need to remap the mouse coordinates to the local toolbar manager's
					// client coordinates because dragging can leave the dock
					Dock ld = bandDockManager.GetDock(((DockableBand) bandDockManager.ActiveBand).DockingArea);
					if (ld != null)
					{
						Point pt;
						pt = Point.Empty;
						pt.X = e.X;
						pt.Y = e.Y;
						pt = PointToScreen(pt);
						Point ptDock;
						ptDock = ld.PointToClient(pt);
						ld.MouseDrag	= MouseDrag;
						bandDockManager.DockMouseUp(ld, ptDock, e);
						return;
					}
				}

			}
			Point ptLocalDock	= Point.Empty;
			ptLocalDock.X	= e.X;
			ptLocalDock.Y	= e.Y;
			BandDockManager.DockMouseUp(this, ptLocalDock, e);
		}

		//=======================================================================
		private void OnKeyDown(object obj, KeyEventArgs e)
		{
			// Escape cancels only an active drag, clearing the flag and releasing capture through
			// the manager; the handler is hooked on the parent in LoadResources.
			if (e.KeyCode == Keys.Escape && MouseDrag)
			{
				MouseDrag	= false;
				SetMouseCapture(false);
			}
		}

		//=======================================================================
		protected override void OnPaint(PaintEventArgs e)
		{
			// All drawing, background included, happens in PaintContents.
			PaintContents(e);
		}

		//=======================================================================
		protected override void OnPaintBackground(PaintEventArgs p)
		{
		}

		//=======================================================================
		protected override void OnResize(EventArgs e)
		{
			// justResized is set before the suppress check, so it records every resize.
			justResized		= true;

			if (suppressResize)
				return;

			if (rows != null)
			{
				// Rows are brought up to date for the new size; the Office2003 style repaints in
				// full because its gradient depends on the whole size.
				Graphics g	= CreateGraphics();
				rows.PaintBands(g);
				g.Dispose();
				if (toolbarManager != null && toolbarManager.ToolbarStyle==ToolbarStyles.Office2003)
					this.Invalidate();
				// The thickness follows the rows. A size the window system sets (Mono gives a dock
				// the size its window was made with when it is shown) is put right at once.
				if (bandDockManager != null && Visible)
					UpdateDockSize(false);
			}
		}

		//=======================================================================
		protected override void OnDragEnter(DragEventArgs e)
		{
			// e.X and e.Y are screen coordinates as WinForms gives them; the manager receives them
			// unchanged together with this dock.
			Point ptLocalDock	= Point.Empty;
			ptLocalDock.X	= e.X;
			ptLocalDock.Y	= e.Y;

			// Only data stored under the Command or Tool type name is accepted, which is what
			// DoDragCommand and DoDragTool produce; anything else shows no effect.
			if (e.Data.GetDataPresent(typeof(Command).FullName))
			{
				TbmDragObject objDragCommand	= e.Data.GetData(typeof(Command).FullName) as TbmDragObject;
				e.Effect		= bandDockManager.DragOverDock(ptLocalDock, objDragCommand, this);
			}
			else if (e.Data.GetDataPresent(typeof(Tool).FullName))
			{
				TbmDragObject objDragTool		= e.Data.GetData(typeof(Tool).FullName) as TbmDragObject;
				e.Effect		= bandDockManager.DragOverDock(ptLocalDock, objDragTool, this);
			}
			else
				e.Effect	= DragDropEffects.None;
		}

		//=======================================================================
		protected override void OnDragLeave(EventArgs e)
		{
			// Tells the manager the drag left this dock so it can clear its drop feedback.
			bandDockManager.DragLeaveDock();
		}

		//=======================================================================
		protected override void OnDragOver(DragEventArgs e)
		{
			// Repeats the OnDragEnter test on every move so the effect follows the pointer.
			Point ptLocalDock	= Point.Empty;
			ptLocalDock.X	= e.X;
			ptLocalDock.Y	= e.Y;

			if (e.Data.GetDataPresent(typeof(Command).FullName))
			{
				TbmDragObject objDragCommand	= e.Data.GetData(typeof(Command).FullName) as TbmDragObject;
				e.Effect		= bandDockManager.DragOverDock(ptLocalDock, objDragCommand, this);
			}
			else if (e.Data.GetDataPresent(typeof(Tool).FullName))
			{
				TbmDragObject objDragTool		= e.Data.GetData(typeof(Tool).FullName) as TbmDragObject;
				e.Effect		= bandDockManager.DragOverDock(ptLocalDock, objDragTool, this);
			}
			else
				e.Effect	= DragDropEffects.None;
		}

		//=======================================================================
		protected override void OnDragDrop(DragEventArgs e)
		{
			// A drop without a Command or Tool object is ignored; a Copy effect is passed on as a
			// copy request, any other effect as a move.
			TbmDragObject objDragObject	= null;
			if (e.Data.GetDataPresent(typeof(Command).FullName))
			{
				objDragObject			= e.Data.GetData(typeof(Command).FullName) as TbmDragObject;
			}
			else if (e.Data.GetDataPresent(typeof(Tool).FullName))
			{
				objDragObject			= e.Data.GetData(typeof(Tool).FullName) as TbmDragObject;
			}

			if (objDragObject==null)
				return;

			Point ptLocalDock	= Point.Empty;
			ptLocalDock.X	= e.X;
			ptLocalDock.Y	= e.Y;

			bandDockManager.DropOnDock(ptLocalDock, objDragObject, this, e.Effect==DragDropEffects.Copy);
		}
		//=======================================================================
		internal DragDropEffects DoDragCommand(Command cmd)
		{
			// create drag item
			TbmDragObject itm	= new TbmDragObject(cmd);

			// start drag
			return DoDragDrop(new DataObject(typeof(Command).FullName, itm), DragDropEffects.Copy | DragDropEffects.Move);
		}
		/// <summary>
		/// Wraps the tool under its type name, matching the key the drag handlers test; DoDragDrop
		/// blocks until the drop ends and returns the final effect.
		/// </summary>
		internal DragDropEffects DoDragTool(Tool tool)
		{
			// create drag item
			TbmDragObject itm	= new TbmDragObject(tool);

			// start drag
			return DoDragDrop(new DataObject(typeof(Tool).FullName, itm), DragDropEffects.Copy | DragDropEffects.Move);
		}

		//=======================================================================
		protected override void OnGiveFeedback(GiveFeedbackEventArgs e)
		{
			// A null cursor from GetDragCursor, for example for a combined effect, hands cursor
			// choice back to the system.
			Cursor curSelf	= ((IToolDragHandler)this).GetDragCursor(e.Effect);
			if (curSelf==null)
			{
				e.UseDefaultCursors	= true;
			}
			else
			{
				e.UseDefaultCursors			= false;
				Cursor.Current				= curSelf;
			}
		}

		//=======================================================================
		internal void RecalcLayout()
		{
			// Always counts as a tool change, so rows are brought up to date before the size is
			// taken.
			UpdateDockSize(true);
		}

		//=======================================================================
		internal void UpdateDockSize(bool bResizeRow)
		{
			// Nothing is sized for a disposing dock or one whose manager chain is missing.
			if (this.Disposing || this.IsDisposed)
				return;
			if (BandDockManager==null)
				return;
			if (BandDockManager.ToolbarManager==null)
				return;
			if (Parent==null)
			{
				// A dock without a parent is attached to the manager's host and sizing waits for a
				// later call; a UserControl host makes the dock count as floating.
				Parent				= BandDockManager.HostControl;
				if (Parent is UserControl)
					dockArea=DockAreaTypes.Floating;
				return;
			}

			// vertical spacing
			int iVertBorder;
			// Border per row depends on style: two spacings for the Office2003 and OfficeXP
			// styles, none for Office2000 and IE, one for the rest.
			switch (bandDockManager.ToolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.Office2003:
				case ToolbarStyles.OfficeXP:
					iVertBorder				= 2 * BandRow.Spacing;
					break;
				case ToolbarStyles.Office2000:
				case ToolbarStyles.IE:
					iVertBorder				= 0;
					break;
				default:
					iVertBorder				= BandRow.Spacing;
					break;
			}

			switch (dockArea)
			{
				case DockAreaTypes.Bottom:
				case DockAreaTypes.Top:
				{
					if (bResizeRow)
					{
						// only resize if tools changed, not due to parent size change
						Graphics g	= CreateGraphics();
						Rows.PaintBands(g);
						g.Dispose();
					}
					// set height
					int iPreviousHeight	= Height;
					// Example: with TotalHeight 50, two rows and a border of 4, the height is 58;
					// a status bar in the first row makes it 54.
					int iNewHeight		= Rows.TotalHeight + Rows.Count * iVertBorder; // don't count first (implicit) row spacing
					// A status bar in the first row supplies its own spacing, so one border is
					// taken off. The height is set once: each change resizes the dock again.
					if (rows.FirstRowIsStatusbar)
						iNewHeight		-= iVertBorder; // tool right aligned, client will act as spacer
					Height				= iNewHeight;
					
					// Rows are placed, the dock repainted and the parent laid out only when the
					// height actually changed, and the parent layout is skipped while the manager
					// suspends layout.
					if(iPreviousHeight != Height)
					{
						// we changed our height
						// if we are at the bottom, fix the top
                        if (dockArea == DockAreaTypes.Bottom)
						{
							// A bottom dock keeps its bottom edge on the parent's client bottom,
							// so growth extends upward.
							Top							= Parent.ClientRectangle.Bottom - Height;
						}
                        PositionRows();
						Invalidate();
						Update();
                        if(!bandDockManager.IsLayoutSuspended)
                            toolbarManager.UpdateParentLayout();
					}
					break;
				}
				case DockAreaTypes.Right:
				case DockAreaTypes.Left:
				{
					if (bResizeRow)
					{
						// only resize if tools changed, not due to parent size change
						Graphics g	= CreateGraphics();
						Rows.PaintBands(g);
						g.Dispose();
					}
					// set width
					int iShouldBeWidth	= Rows.TotalHeight + Rows.Count * iVertBorder;  // don't count first (implicit) row spacing

					int iPreviousWidth		= Width;

					if(iPreviousWidth != iShouldBeWidth)
					{
						// we changed our width
						// if we are at the right, fix the left
						// The row index is counted outward from the edge the dock is attached to.
						// A right dock keeps its right edge; place and width are set in one step,
						// since each change resizes the dock again.
                        if (dockArea == DockAreaTypes.Right)
                            SetBounds(Parent.ClientRectangle.Right - iShouldBeWidth, Top, iShouldBeWidth, Height);
                        else
							Width				= iShouldBeWidth;
                        PositionRows();

						Invalidate();
                        if(!bandDockManager.IsLayoutSuspended)
                            toolbarManager.UpdateParentLayout();
					}
					break;
				}
			}
		}

		//=======================================================================
		internal void PositionRows()
		{
			// Row origins are spaced by the same per-style border as UpdateDockSize; the
			// Office2003 and OfficeXP styles also start one pixel in.
			int iVertBorder;
			int iHorizOffset = 0;
			int iVertOffset = 0;
			switch (bandDockManager.ToolbarManager.ToolbarStyle)
			{
				case ToolbarStyles.Office2003:
				case ToolbarStyles.OfficeXP:
					iVertBorder				= 2 * BandRow.Spacing;
					iHorizOffset			= 1;
					iVertOffset				= 1;
					break;
				case ToolbarStyles.Office2000:
				case ToolbarStyles.IE:
					iVertBorder				= 0;
					iHorizOffset			= 0;
					iVertOffset				= 0;
					break;
				default:
					iVertBorder				= BandRow.Spacing;
					break;
			}

			// horizontal
			int iNextLineY		= iVertOffset;
			// Row 0 always sits against the docked edge: a top or left dock places rows from index
			// 0, a bottom or right dock from the last index, so row 0 ends up last. Example:
			// offset 1, rows of 24 and 20, border 4 in a top dock gives Y 1 and 29.
			int iCount			= Rows.Count;
			
			// setting line locations implicitly causes windows to rearrange stuff
			if (isHorizontal)
			{
				// horizontal
				if (dockArea == DockAreaTypes.Top)
				{
					// from top to bottom
					for (int i=0;i<iCount;i++)
					{
						Point ptLoc		= Point.Empty;
						ptLoc.Y			=  iNextLineY;
						BandRow lyLoc		= Rows[i];
						{
							lyLoc.Origin	= ptLoc;
						}
						iNextLineY		+= lyLoc.RowHeight + iVertBorder;
					}
				}
				else
				{
					// from bottom to top
					for (int i=iCount-1;i>=0;i--)
					{
						Point ptLoc		= Point.Empty;
						ptLoc.Y			=  iNextLineY;
						BandRow lyLoc		= Rows[i];

						// In a bottom dock, a row led by a status bar is moved up one pixel.
						if (lyLoc.Count>0 && lyLoc[0] is Statusbar)
							ptLoc.Y -= 1;

						{
							lyLoc.Origin	= ptLoc;
						}
						iNextLineY		+= lyLoc.RowHeight + iVertBorder;
					}
				}
			}
			else
			{
				// vertical
				if (dockArea == DockAreaTypes.Left)
				{
					// from left to right
					for (int i=0;i<iCount;i++)
					{
						Point ptLoc		= Point.Empty;
						ptLoc.X			=  iHorizOffset;
						BandRow lyLoc		= Rows[i];
						// Vertical rows are only given a new origin when it differs, since setting
						// it makes windows rearrange.
						if (!lyLoc.Origin.Equals(ptLoc))
						{
							// only if changed!
							lyLoc.Origin	= ptLoc;
						}
						iHorizOffset	+= lyLoc.RowHeight + iVertBorder;
					}
				}
				else
				{
					// from right to left
					for (int i=iCount-1;i>=0;i--)
					{
						Point ptLoc		= Point.Empty;
						ptLoc.X			=  iHorizOffset;
						BandRow lyLoc		= Rows[i];
						if (!lyLoc.Origin.Equals(ptLoc))
						{
							// only if changed!
							lyLoc.Origin	= ptLoc;
						}
						iHorizOffset	+= lyLoc.RowHeight + iVertBorder;
					}
				}
			}
		}
		
		//=======================================================================
		internal Band BandAtPoint(Point pt)
		{
			// what band/tool are we pointing to?
			//
			// Remember: all CTools also exist in DockableBands as physical reference.
			// we are only adding them in appropriate rows but setting their containers'
			// reference positions accordingly!
			//
			pt.X			+= Location.X;
			// Location is added to the point and, below, to each band area, so the test gives the
			// same result as in client coordinates.
			pt.Y			+= Location.Y;
			// Returns the first visible band, in collection order, whose area holds the point, or
			// null when the point is over empty dock space.
			int iCount			= DockedBands.Count;
			for (int i=0;i<iCount;i++)
			{
				DockableBand dl		= (DockableBand)DockedBands[i];

				if (!dl.Visible) continue;

				Rectangle rHit		= dl.BandArea;
				rHit.X				+= Location.X;
				rHit.Y				+= Location.Y;
				if (rHit.Contains(pt))
				{
					// we have a hit!
					return dl;
				}
			}
			return null;
		}
		//=======================================================================
		internal void FloatDraggingBand()
		{
			// Only a band being dragged that may float is released; otherwise nothing changes.
			if (draggingBand != null && draggingBand.AllowFloat)
			{
				draggingBand.DockingAreaInternal	= DockAreaTypes.Floating;
				BandDockManager.ActiveBand					= null;
				// The grab offset is rescaled from the docked display length to the band's actual
				// length; offset 30 on a display length of 100 with actual length 150 becomes 45.
				decimal z = draggingBand.GrabBandOffset;
				decimal adjusted = draggingBand.LengthHorizActual;
				decimal floatWidth = draggingBand.LengthHorizDisplay;

				z = z/floatWidth * adjusted;
				draggingBand.GrabBandOffset = Convert.ToInt32(z);
				// The band becomes the manager's floating band and the drag switches to floating
				// mode before it leaves the rows.
				BandDockManager.FloatingBand				= draggingBand;
				BandDockManager.IsFloatingDrag				= true;
				// remove from the row
				RemoveBand(draggingBand);
				// adjust tools
				int iCount						= draggingBand.Tools.Count;
				for (int i=0;i<iCount;i++)
				{
					// Every tool is marked visible, then the band is re-parented and flagged for
					// new size and tool positions before it repaints.
					draggingBand.Tools[i].InternalVisibleTool	= true;
				}
				// get new dimensions because of visibility changes
				draggingBand.ReparentAllTools();
				draggingBand.NeedsCalcSize	= true;
				// position tools
				draggingBand.NeedsLocationSet = true;
				draggingBand.Refresh();
				draggingBand					= null;
			
				Invalidate();
			}
		}

		//=======================================================================
		internal void SetMouseCapture(bool bCapture)
		{
			// Capture is handled by the manager rather than by this control directly.
			bandDockManager.CaptureMouse(bCapture);
		}

		//=======================================================================
		/// <summary>
		/// make arrow keys work
		/// </summary>
		//=======================================================================
		protected override bool IsInputKey(Keys keyData)
		{
			// Arrow keys, Tab and Shift+Tab reach this control instead of moving focus; Escape
			// does so only at design time.
			if (keyData == Keys.Left
				|| keyData == Keys.Right
				|| keyData == Keys.Up
				|| keyData == Keys.Down
				|| keyData == Keys.Tab
				|| keyData == (Keys.Tab | Keys.Shift)
				)
				return true;
			if (DesignTimeMode && keyData==Keys.Escape)
				return true;
			return base.IsInputKey(keyData);
		}

		protected override void WndProc(ref System.Windows.Forms.Message msg)
		{
			// Applies only to a bottom dock on a non-maximized form while no drag runs, so a
			// status bar's sizer can resize the form.
			if (msg.Msg == (int) LayoutWinMessages.WM_NCHITTEST
				&& bandDockManager != null && !bandDockManager.IsDragActive
				&& dockArea==DockAreaTypes.Bottom && Parent != null
				&& Parent is Form && ((Form)Parent).WindowState != FormWindowState.Maximized)
			{
				// The WM_NCHITTEST screen point comes packed in LParam, x in the low word and y in
				// the high word.
				int x = msg.LParam.ToInt32() & 0xFFFF;
				if ((x & 0x8000) > 0)
				{
					x ^= 0xFFFF;
					x *= -1;
				}
				int y = msg.LParam.ToInt32() >> 16;
				Point pt = Point.Empty;
				pt.X = x;
				pt.Y = y;
				pt = PointToClient(pt);
				Band band = BandAtPoint(pt);
				if (band != null && band is Statusbar)
				{
					Rectangle sizer = ((Statusbar)band).SizerArea;
					// The sizer is widened by one pixel on each side so its edge also counts as a
					// hit.
					sizer.Inflate(1, 1);
					if (sizer.Contains(pt))
					{
						msg.Result = new System.IntPtr(17); //Specifies the bottom-right corner of the window.
						return;
					}
				}
			}

			base.WndProc(ref msg);
		}

		#region IToolDragHandler
		/// <summary>
		/// Setting the flag repaints only on an actual change, and PaintContents then draws or
		/// removes the indicator.
		/// </summary>
		bool IToolDragHandler.IsDragging
		{
			get
			{
				return showDragIndicator;
			}
			set
			{
				// we don't usually set this to the same, saving paint time
				if (showDragIndicator==value)
					return;
				showDragIndicator			= value;
				Invalidate();
			}
		}

		/// <summary>
		/// Bounds are in this dock's client coordinates and repaint only when they change.
		/// </summary>
		Rectangle IToolDragHandler.DragBounds
		{
			get
			{
				return dragIndicator;
			}
			set
			{
				// we don't usually set this to the same, saving paint time
				if (dragIndicator.Equals(value))
					return;
				dragIndicator			= value;
				Invalidate();
			}
		}

		/// <summary>
		/// Drops are allowed only on horizontal docks, that is top and bottom.
		/// </summary>
		bool IToolDragHandler.CanDrop
		{
			get
			{
				return isHorizontal;
			}
		}

		/// <summary>
		/// Returns the band under the point, or null with bBefore set to true. tl receives the
		/// target tool, and bBefore says whether to insert before it: before when the point lies
		/// ahead of the tool's midpoint, so a tool at X 40 with width 24 gives before for X 50.
		/// </summary>
		Band IToolDragHandler.HitTestDrag(Point ptDock, ref Tool tl, ref bool bBefore)
		{
			// default insert arrow if nothing hit
			bBefore					= true;

			// hit the dock
			Band bnd				= BandAtPoint(ptDock);
			if (bnd==null)
				return bnd;

			// hit the band?
			bnd.HitTestInternal(ptDock, ref tl);

			if (isHorizontal)
			{
				// horizontal
				if (tl!=null)
				{
					// hit a tool, now test for before/after
					bBefore			= (tl.Location.X + (tl.Size.Width / 2) > ptDock.X);
				}
				else
				{
					// no hit! maybe right or left of leftmost, rightmost?
					Tool tmpFirstTool 	= null;
					// When no tool is hit, the first and last visible tools decide: a point before
					// the first inserts before it, one past the last inserts after it.
					Tool tmpLastTool	= null;
					int iCnt			= bnd.Tools.Count;
					for (int i=0;i<iCnt;i++)
					{
						if (bnd.Tools[i].Visible)
						{
							tmpLastTool	= bnd.Tools[i];
							if (tmpFirstTool==null)
								tmpFirstTool	= tmpLastTool;
						}
					}

					bBefore			= true;
					if (tmpFirstTool!=null)
					{
						if (ptDock.X<tmpFirstTool.Location.X)
						{
							bBefore	= true;
							tl		= tmpFirstTool;
						}
						else if (ptDock.X>tmpLastTool.Location.X + tmpLastTool.Size.Width)
						{
							bBefore	= false;
							tl		= tmpLastTool;
						}
						else
						{
							// inside, hit middle of a line?
							iCnt		= bnd.Tools.Count;
							// Between them, the first visible tool whose far edge reaches the
							// point and whose line, plus band spacing, still contains it is taken,
							// which finds the tool on a wrapped second line.
							Tool ctlV;
							for (int i=0;i<iCnt;i++)
							{
								ctlV	= bnd.Tools[i];
								if (ctlV.Visible)
								{
									if (ptDock.X <= ctlV.Location.X + ctlV.Size.Width)
									{
										if (ptDock.Y <= ctlV.Location.Y + ctlV.Size.Height + bnd.ToolsVSpacing)
										{
											// line 2! take this one!
											bBefore			= (ctlV.Location.X + (ctlV.Size.Width / 2) > ptDock.X);
											tl				= ctlV;
											break;
										}
									}
								}
							}
						}
					}
				}
			}
			else
			{
				// vertical
				if (tl!=null)
				{
					// hit a tool, now test for before/after
					bBefore			= (tl.Location.Y + (tl.Size.Height / 2) > ptDock.Y);
				}
				else
				{
					// no hit! maybe top or bottom of leftmost, rightmost?
					Tool tmpFirstTool 	= null;
					// Vertical docks repeat the horizontal test with X and Y swapped and
					// horizontal tool spacing.
					Tool tmpLastTool	= null;
					int iCnt		= bnd.Tools.Count;
					for (int i=0;i<iCnt;i++)
					{
						if (bnd.Tools[i].Visible)
						{
							tmpLastTool	= bnd.Tools[i];
							if (tmpFirstTool==null)
								tmpFirstTool	= tmpLastTool;
						}
					}

					bBefore			= true;
					if (tmpFirstTool!=null)
					{
						if (ptDock.Y<tmpFirstTool.Location.Y)
						{
							bBefore	= true;
							tl		= tmpFirstTool;
						}
						else if (ptDock.Y>tmpLastTool.Location.Y + tmpLastTool.Size.Height)
						{
							bBefore	= false;
							tl		= tmpLastTool;
						}
						else
						{
							// inside, hit middle of a line?
							iCnt		= bnd.Tools.Count;
							Tool ctlV;
							for (int i=0;i<iCnt;i++)
							{
								ctlV	= bnd.Tools[i];
								if (ctlV.Visible)
								{
									if (ptDock.Y <= ctlV.Location.Y + ctlV.Size.Height)
									{
										if (ptDock.X <= ctlV.Location.X + ctlV.Size.Width + bnd.ToolsHSpacing)
										{
											// line 2! take this one!
											bBefore			= (ctlV.Location.Y + (ctlV.Size.Height / 2) > ptDock.Y);
											tl				= ctlV;
											break;
										}
									}
								}
							}
						}
					}
				}
			}

			return bnd;
		}

		/// <summary>
		/// The dock itself is the control that shows the drag indicator.
		/// </summary>
		Control IToolDragHandler.DragControl
		{
			get
			{
				return this;
			}
		}
		#endregion

		/// <summary>
		/// No effect gives the drop cursor, Copy the copy cursor, Move the drag cursor; any other
		/// value gives null.
		/// </summary>
		Cursor IToolDragHandler.GetDragCursor(DragDropEffects dde)
		{
			DragDropEffects effect	= dde;
			switch(effect)
			{
				case DragDropEffects.None:
					return ToolDropCursor;
				case DragDropEffects.Copy:
					return ToolCopyCursor;
				case DragDropEffects.Move:
					return ToolDragCursor;
				default:
					return null;
			}
		}
        
		protected override void Dispose( bool disposing )
		{
			// in design mode we share images and cursors of the Dock type designer.
			// therefore we must not dispose these shared bitmaps
			if (DesignTimeMode)
				return;
			// The Escape handler hooked in LoadResources is removed from the parent before
			// references are dropped.
			if (Parent!=null)
				Parent.KeyDown		-= new KeyEventHandler(OnKeyDown);
			// components
			//
			if( dockedBands != null )
			{
				dockedBands.Clear();
				dockedBands			= null;
			}
			// gdiobjs
			//
			if( rows != null )
			{
				rows.Clear();
				rows		= null;
			}

			bandDockManager	= null;

			// bitmaps
			// only remove scaled one
			if( backgroundCache != null )
			{
				// Only the per-dock tiled picture is disposed; the static images stay for the
				// other docks.
				backgroundCache.Dispose();
				backgroundCache	= null;
			}

			// others
			toolbarManager			= null;
			draggingBand			= null;
			
			if( Events != null )
                Events.Dispose();

			base.Dispose( disposing );
		}
        /// <summary>
        /// Returns true for messages handled here so the designer does not process them itself, and
        /// false for all other messages. Left presses capture the mouse before forwarding.
        /// </summary>
        [DesignOnly(true)]
        public bool DesignTimeWndProc(ref System.Windows.Forms.Message msg)
        {
            BandLayoutManager bdm;
            if (msg.Msg == WM_LBUTTONDOWN)
            {
                int x = msg.LParam.ToInt32() & 0xFFFF;
                if ((x & 0x8000) > 0)
                {
                    x ^= 0xFFFF;
                    x *= -1;
                }
                int y = msg.LParam.ToInt32() >> 16;
                Point pt = Point.Empty;
                pt.X = x;
                pt.Y = y;
                bdm = this.BandDockManager;
                this.Capture = true;
                bdm.DockMouseDown(this, pt);
                return true;
            }
            // Right presses are forwarded as presses, and right releases and context menu requests
            // are answered without further handling.
            if (msg.Msg == WM_RBUTTONDOWN)
            {
                int x = msg.LParam.ToInt32() & 0xFFFF;
                if ((x & 0x8000) > 0)
                {
                    x ^= 0xFFFF;
                    x *= -1;
                }
                int y = msg.LParam.ToInt32() >> 16;
                Point pt = Point.Empty;
                pt.X = x;
                pt.Y = y;
                bdm = this.BandDockManager;
                bdm.DockMouseDown(this, pt);
                msg.Result = System.IntPtr.Zero;
                return true;
            }
            if (msg.Msg == WM_RBUTTONUP)
            {
                msg.Result = System.IntPtr.Zero;
                return true;
            }
            if (msg.Msg == WM_MOUSEMOVE)
            {
                int x = msg.LParam.ToInt32() & 0xFFFF;
                if ((x & 0x8000) > 0)
                {
                    x ^= 0xFFFF;
                    x *= -1;
                }
                int y = msg.LParam.ToInt32() >> 16;
                Point pt = Point.Empty;
                pt.X = x;
                pt.Y = y;
                // Same remapping as OnMouseMove; with no event arguments, the button state is read
                // from Control.MouseButtons.
                if (base.Capture)
                {
                    if (!BandDockManager.IsFloatingDrag && BandDockManager.ActiveBand !=null && BandDockManager.ActiveBand is DockableBand)
                    {
                        // mouse is captured because of dragging a toolbar
                        // we need to remap the coordinates to the toolbar manager's
                        // client coordinates because dragging can leave the dock
                        Dock ld = BandDockManager.GetDock(((DockableBand)BandDockManager.ActiveBand).DockingArea);
                        if (ld != null)
                        {
                            Point ptScreen = PointToScreen(pt);
                            Point ptDock = ld.PointToClient(ptScreen);
                            ld.MouseDrag	= MouseDrag;
                            BandDockManager.DockMouseMove(ld, ptDock);
                            return true;
                        }
                    }
                }
                if ((System.Windows.Forms.Control.MouseButtons & MouseButtons.Left)==0)
                {
                    // Mouse up occurred outside the toolbar or while in other window
                    MouseDrag	= false;
                }
                BandDockManager.DockMouseMove(this, pt);
                return true;
            }
            if (msg.Msg == WM_LBUTTONUP)
            {
                int x = msg.LParam.ToInt32() & 0xFFFF;
                if ((x & 0x8000) > 0)
                {
                    x ^= 0xFFFF;
                    x *= -1;
                }
                int y = msg.LParam.ToInt32() >> 16;
                Point pt = Point.Empty;
                pt.X = x;
                pt.Y = y;
                // Capture is released before forwarding, and the release is passed on without
                // mouse event arguments.
                if (base.Capture)
                {
                    this.Capture = false;
                    if (!this.BandDockManager.IsFloatingDrag && this.BandDockManager.ActiveBand !=null && this.BandDockManager.ActiveBand is DockableBand)
                    {
                        // mouse is captured because of dragging a toolbar
                        // we need to remap the mouse coordinates to the local toolbar manager's
                        // client coordinates because dragging can leave the dock
                        Dock ld = this.BandDockManager.GetDock(((DockableBand)this.BandDockManager.ActiveBand).DockingArea);
                        if (ld != null)
                        {
                            Point ptScreen = this.PointToScreen(pt);
                            Point ptDock = ld.PointToClient(ptScreen);
                            ld.MouseDrag	= this.MouseDrag;
                            this.BandDockManager.DockMouseUp(ld, ptDock,null);
                            return true;
                        }
                    }
                }
                this.BandDockManager.DockMouseUp(this, pt,null);
                return true;
            }
            if (msg.Msg == WM_CONTEXTMENU)
            {
                return true;//ignore context menu
            }
            return false;
        }
        /// <summary>
        /// Accessibility requests for the dock are answered by a DockAccessibleObject built on this
        /// dock.
        /// </summary>
        protected override AccessibleObject CreateAccessibilityInstance()
        {
            return new DockAccessibleObject(this);
        }
	}
}
