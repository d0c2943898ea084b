using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	///		Transparent control to handle mouse events
	/// </summary>
	internal class PaneDragCapture: Control
	{
		private const int WM_CAPTURECHANGED = 0x0215;

		// Fields
		private Control		_parentCtrl;
		private PaneDockManager			_pmgrDesktop;

		#region Construction
		/// <summary>
		///		Constructor
		/// </summary>
		internal PaneDragCapture(Control ctrl, PaneDockManager pm): base()
		{
			_parentCtrl = ctrl;
			_pmgrDesktop = pm;

			// Transparent back color is only honoured once this style is enabled; without it the
			// control would paint over the pane being dragged.
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			BackColor = Color.Transparent;
			// The handle must exist before Capture is set, since capture is held by a window
			// handle.
			CreateControl();
			// Capturing at construction routes every mouse message to this control until the drag
			// ends, wherever the pointer goes on screen.
			Capture = true;
			TabStop = false;
		}
		#endregion

		/// <summary>
		/// A popup of one pixel, shown just off the screen: under Mono the X server grabs the
		/// pointer only for a window that shows, which a control without a parent does not.
		/// </summary>
		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;
				cp.Style = unchecked((int)0x90000000); // WS_POPUP | WS_VISIBLE
				cp.ExStyle = 0x80; // WS_EX_TOOLWINDOW
				cp.X = cp.Y = -1;
				cp.Width = cp.Height = 1;
				return cp;
			}
		}

		#region Properties
		/// <summary>
		///		Return _parentCtrl to caller
		/// </summary>
		internal Control HostControl
		{
			get { return _parentCtrl; }
			set {_parentCtrl = value;}
		}
		#endregion

		#region Overrides & Member methods
		protected override void OnMouseMove(MouseEventArgs e)
		{
			Point	pos;

			Pane p = _parentCtrl as Pane;

			pos = new Point(e.X, e.Y);
			// Event coordinates are relative to this control, so they go through screen
			// coordinates before being mapped into the target window's client space.
			pos = this.PointToScreen(pos);

			// A floating pane's tool window is used as the coordinate frame only while it is
			// alive, the pane is floating and the pointer is inside it; otherwise the point is
			// mapped to the host control.
			if(p.FloatToolWindow != null &&
				p.FloatToolWindow.IsDisposed == false &&
				p.FloatToolWindow.Disposing == false &&
				p.PaneState == PaneStates.Floating &&
				p.FloatToolWindow.Bounds.Contains(pos))
				pos = p.FloatToolWindow.PointToClient(pos);
			else
				pos = _parentCtrl.PointToClient(pos);

			// The docking logic assumes the host control is a Pane; a host of any other type
			// leaves p null and the state checks above throw.
			_pmgrDesktop.HandlePaneMouseMove(pos, p);
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			Point	pos;

			Pane p = _parentCtrl as Pane;

			pos = new Point(e.X, e.Y);
			pos = this.PointToScreen(pos);

			if(p.FloatToolWindow != null &&
				p.FloatToolWindow.IsDisposed == false &&
				p.FloatToolWindow.Disposing == false &&
				p.PaneState == PaneStates.Floating &&
				p.FloatToolWindow.Bounds.Contains(pos))
				pos = p.FloatToolWindow.PointToClient(pos);
			else
				pos = _parentCtrl.PointToClient(pos);

			// The last argument is true only for the left button, so other buttons still reach the
			// handler but are marked as such.
			_pmgrDesktop.HandlePaneMouseUp(pos, p, e.Button == MouseButtons.Left);
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			Point	pos;

			Pane p = _parentCtrl as Pane;

			pos = new Point(e.X, e.Y);
			pos = this.PointToScreen(pos);

			if(p.FloatToolWindow != null &&
				p.FloatToolWindow.IsDisposed == false &&
				p.FloatToolWindow.Disposing == false &&
				p.PaneState == PaneStates.Floating &&
				p.FloatToolWindow.Bounds.Contains(pos))
				pos = p.FloatToolWindow.PointToClient(pos);
			else
				pos = _parentCtrl.PointToClient(pos);

			_pmgrDesktop.HandlePaneMouseDown(pos, p, e.Button == MouseButtons.Left);
		}

		/// <summary>
		/// Reclaims mouse capture whenever Windows reports it lost, so drag tracking keeps
		/// receiving moves and the button release even if another window briefly takes capture.
		/// </summary>
		protected override void WndProc(ref Message msg)
		{
			if(msg.Msg == WM_CAPTURECHANGED)
				Capture = true;

			base.WndProc (ref msg);
		}

		#endregion
	}
	/// <summary>
	///		SubClass for holding and managing a collection of Panes
	/// </summary>
	[Editor(typeof(ToolbarLayoutTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
	internal class PaneCollection: System.Collections.CollectionBase
	{
		// Fields
		private EventHandler		_collectionChanged;
		private PaneDockManager				_panemgr;
		private ClientPaneLayout			_panes;

		// Properties
		internal event EventHandler CollectionChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add{_collectionChanged += value;}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove{_collectionChanged -= value;}
		}
		internal void NotifyCollectionChanged()
		{
			OnCollectionChanged();
		}
		protected virtual void OnCollectionChanged()
		{
			if(_collectionChanged != null)
				_collectionChanged(this, EventArgs.Empty);
		}
		/// <summary>
		/// This flag is never read within this class.
		/// </summary>
		internal bool raiseChangeEvents = true;
		#region Construction
		/// <summary>
		///		Construction
		/// </summary>
		/// <param name="pm"></param>
		internal PaneCollection(PaneDockManager pm)
		{
			_panemgr = pm;
		}
		#endregion

		#region Member methods
		/// <summary>
		///		Removes the specified pane from the collection.
		///	</summary>
		///	<param name="value">Instance of Pane to be removed.</param>
		///	<remarks>This method does not destroy the pane, it only removes it from the collection.
		///	</remarks>
		///	<seealso cref="RemovePane"/>
		internal void RemovePaneInternal(Pane value)
		{
			//	Do normal logic
			InnerList.Remove(value);

			// Force event
			OnCollectionChanged();
		}

		public void CopyPanesTo(Array array, int index)
		{
			this.List.CopyTo(array, index);
		}
		
		public void InsertPane(int index, Pane pane)
		{
			this.List.Insert(index, pane);
		}

		/// <summary>
		///		Removes the specified pane from the collection and hides it.
		///	</summary>
		///	<param name="value">Instance of Pane to be removed.</param>
		///	<seealso cref="ClearPanes"/>
		public void RemovePane(Pane value)
		{
			try
			{
				InnerList.Remove(value);
			}
			catch(Exception ex)
			{
				throw(ex);
			}

			// With no manager the pane leaves the list but is not hidden, is not removed from
			// splits, and no change event fires.
			if(_panemgr != null)
			{
				//	Remove from notifiction list
				_panes.RemovePaneFromSplits(value);

				//	Redraw if necessary				
				if( _panemgr.ToolbarManager.AutoRedraw == true)
					_panemgr.RefreshDockLayout();

				//	Hide
				Control p = value;
				// Hidden, not disposed, so the caller can still reuse the pane.
				p.Hide();

				// Force event
				OnCollectionChanged();
			}
		}
		/// <summary>
		/// Silent counterpart of AddPane: a duplicate is ignored rather than rejected, and no
		/// docking or redraw takes place.
		/// </summary>
		internal void AddPaneInternal(Pane value)
		{
			if(ContainsPane(value) == true)
				return;
			InnerList.Add(value);

			if(_panemgr == null)
				return;

			// Only panes with a nonzero identity get wired to the manager, layout and host;
			// zero-identity panes are stored as they are.
			if(value.IdentityId != 0)
			{
				//	Set refrence to parent managers
				value.PaneManager = _panemgr;
				value.Panes = _panes;

				//	Set name to default
				if(value.Name == null || value.Name.Length == 0)
					value.Name = _panemgr.MakeUniquePaneName("pane");

				if(value.PaneState == PaneStates.Normal)
					value.Parent = _panemgr.HostControl;
			}
			OnCollectionChanged();
		}
		/// <summary>
		///		Adds a new instance of pane to the collection
		///	</summary>
		///	<param name="value">Instance of Pane</param>
		///	<remarks>
		///		When AutoRedraw is on, this method docks the pane and performs a full
		///		layout redraw, which can cause flickering.
		///	</remarks>
		public void AddPane(Pane value)
		{
			if(ContainsPane(value) == true)
				throw(new ArgumentException("Pane already exists in collection"));

			try
			{
				InnerList.Add(value);
			}
			catch(Exception ex)
			{
				throw(ex);
			}

			if(_panemgr == null)
				return;

			if(value.IdentityId != 0)
			{
				//	Set refrence to parent managers
				value.PaneManager = _panemgr;
				value.Panes = _panes;
				// The parent is set before the default name is assigned here, while
				// AddPaneInternal does it the other way round.
				if(value.PaneState == PaneStates.Normal)
					value.Parent = _panemgr.HostControl;

				//	Set name to default
				if(value.Name == null || value.Name.Length == 0)
					value.Name = _panemgr.MakeUniquePaneName("pane");

				if(_panemgr.ToolbarManager.AutoRedraw == true)
				{
					ToolDragState dest;

					// Any pin area other than right, top or bottom, including left, docks the pane
					// to the left side.
					switch(value.PinArea)
					{
						case PinAreaTypes.Right:
							dest = ToolDragState.DockRight;
							break;
						case PinAreaTypes.Top:
							dest = ToolDragState.DockTop;
							break;
						case PinAreaTypes.Bottom:
							dest = ToolDragState.DockBottom;
							break;
						default:
							dest = ToolDragState.DockLeft;
							break;
					}
					Rectangle bounds;
					// The pane is passed by ref, so DockPaneToSide may replace the reference held
					// in value.
					_panemgr.DockPaneToSide(ref value, null, dest, true, out bounds);
				}
			}

			// Force event
			OnCollectionChanged();
		}
		/// <summary>
		///		Return index of pane in collection by given instance
		///	</summary>
		///	<param name="value">Instance of Pane to get index for</param>
		public int IndexOfPane(Pane value)
		{
			try
			{
				return InnerList.IndexOf(value);
			}
			catch(Exception ex)
			{
				throw(ex);
			}
		}
		/// <summary>
		///		Removes all panes from parent control.
		///	</summary>
		///	<remarks>
		///		This method removes and hides panes. Make sure you don't have reference
		///		for neccessary panes before you use this method.
		///	</remarks>
		public void ClearPanes()
		{
			// Always removes the first item, as each RemovePane call shrinks the list; with no
			// manager each call still shrinks it, so the loop ends either way.
			while(PaneCount > 0)
				RemovePane(this[0]);

			// Force event
			OnCollectionChanged();
		}
		/// <summary>
		///		Checks if a given pane exists in collection
		///	</summary>
		///	<returns>
		///	True if pane exists, otherwise false
		///	</returns>
		public bool ContainsPane(Pane value)
		{
			try
			{
				return List.Contains(value);
			}
			catch(Exception ex)
			{
				throw(ex);
			}
		}

		/// <summary>
		///		Copies the entire collection to given System.Array
		///	</summary>
		///	<param name="value">System.Array to be populated with the collection</param>
		///	<remarks>
		///		You first need to create an instance of an Array. Be sure that it has
		///		enough items to hold the collection.
		///	</remarks>
		public void CopyToArray(Array value)
		{
			try
			{
				InnerList.CopyTo(value);
			}
			catch(Exception ex)
			{
				throw(ex);
			}
		}
		#endregion

		#region Properties
		/// <summary>
		///		Sets or gets an instance to pane by given index.
		///	</summary>
		///	<param name="index">Index of pane</param>
		///	<returns>Instance of Pane at specified index</returns>
		/// <exception cref="ArgumentOutOfRangeException">
		/// Thrown if index is out of range.
		/// </exception>
		public Pane this[int index]
		{
			get
			{
				try
				{
					return (Pane)InnerList[index];
				}
				catch(ArgumentException ex)
				{
					throw(ex);
				}
			}
			set
			{
				try
				{
					InnerList[index] = value;
				}
				catch(ArgumentException ex)
				{
					throw(ex);
				}

				// The manager reference and change event apply only when a manager exists; the
				// list slot is replaced either way.
				if(_panemgr != null)
				{
					value.PaneManager = _panemgr;

					// Force event
					OnCollectionChanged();
				}
			}
		}
		/// <summary>
		///		We are adding Indexer at 2 different places, one that acceptes an integer and another 
		///		that acceptes a string
		/// </summary>
		public Pane this[string name]
		{
			get
			{
				Pane	pane = FindPaneByName(name);
				if(pane == null)
					throw(new ArgumentOutOfRangeException("Invalid Pane name"));

				return pane;
			}
			set
			{
				Pane	pane = FindPaneByName(name);
				if(pane != null)
				{
					// Replacing by name swaps the list entry directly and does not set the new
					// pane's manager, unlike the integer indexer.
					InnerList[IndexOfPane(pane)] = value;

					// Force event
					OnCollectionChanged();
					return;
				}
				throw(new ArgumentOutOfRangeException("Invalid Pane name"));
			}
		}
		/// <summary>
		///Serachs through all Panes in collection for a specified Pane identity
		///</summary>
		///<param name="iIdentity">Pane identity</param>
		///<returns>instance of Pane</returns>
		internal Pane FindPaneByIdentity(int iIdentity)
		{
			// Returns the first pane with the identity, or null when there is none.
			for(int i=0, iCount = Count; i < iCount; i++)
			{
				Pane	pane = this[i];
				if(pane.IdentityId == iIdentity)
					return pane;
			}
			return null;
		}
		/// <summary>
		///Serachs through all Panes in collection for a specified Pane name
		///</summary>
		///<param name="strName">Pane name</param>
		///<returns>instance of Pane</returns>
		internal Pane FindPaneByName(string strName)
		{
			// Returns the first match in list order, so when names repeat the later panes cannot
			// be reached by name.
			for(int i=0, iCount = Count; i < iCount; i++)
			{
				Pane	pane = this[i];
				if(pane.Name == strName)
					return pane;
			}
			return null;
		}
		/// <summary>
		///		Returns the count of panes in the collection.
		///	</summary>
		///	<remarks>Wrapper property for Count</remarks>
		public int PaneCount
		{
			get{return Count;}
		}
		internal PaneDockManager OwnerManager
		{
			get{return _panemgr;}
		}
		internal ClientPaneLayout Container
		{
			get{return _panes;}
			// Every current pane is repointed to the new layout so the panes and the collection
			// keep sharing one container.
			set
			{
				//	Set the refrence for the pane layout
				_panes = value;

				//	Iterate through collection and assign to the each pane collection the new dependency
				for(int i=0, iCount = this.Count; i < iCount; i++)
					this[i].Panes = value;
			}
		}
		/// <summary>
		///		Specifies the main control where Panes should be placed
		///	</summary>
		///	<remarks>Only use (if you must) this variable</remarks>
		internal System.Windows.Forms.Control ParentControl
		{
			set
			{
				for(int i=0, iCount = this.Count; i < iCount; i++)
				{
					// Panes with a nonzero identity are re-parented only when docked normally;
					// floating ones keep their own window.
					if(this[i].IdentityId != 0)
					{
						if(this[i].PaneState == PaneStates.Normal)
							this[i].Parent = value;
					}
					else
					{
						//	Do these for autogenerated pane
						if(_panemgr.ToolbarManager.DesignTimeMode == false &&
							_panemgr.ToolbarManager.EzMdiContainer == true)
							this[i].Parent = value;
						else
							this[i].Parent = null;
					}
				}
			}
		}

		#endregion

		/// <summary>
		/// Removing and re-adding moves the pane to the end of the list, which is treated as the
		/// front; a pane not yet in the list is simply appended.
		/// </summary>
		internal void MovePaneToFront(Pane pane)
		{
			InnerList.Remove(pane);
			InnerList.Add(pane);

			//	Make sure we force tool repositioning in Pane manager Toolbars Manager
			if(pane.UiToolbarManager != null)
			{
				// Each tool window of the pane is passed back to its toolbar manager so tools get
				// repositioned after the reorder.
				int	count = pane.ToolWindowCount;
				for(int i=0; i < count; i++)
					pane.UiToolbarManager.ToolWindows.MoveToEnd(pane.ToolWindows[i]);
			}
		}
	}
}
