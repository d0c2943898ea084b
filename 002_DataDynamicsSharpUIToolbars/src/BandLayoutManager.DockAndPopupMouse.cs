using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;


namespace DataDynamics.SharpUI.Toolbars
{
  /// <summary>
  /// Holds the four docks and manages everything concerning change of
  /// docking location of bands.
  /// </summary>
  internal partial class BandLayoutManager : System.Collections.CollectionBase
  {
    /// <summary>
    /// Choosing the tool that is already active only forces it back into Customize state; the
    /// band/tool selection is left unchanged.
    /// </summary>
    internal void SetActiveTool (Tool t)
    {
      if (t == activeTool)
      {
        if (activeTool.State != ToolState.Customize)
          activeTool.State = ToolState.Customize;
      }
      else
      {
        if (InMenuMode)
        {
          // In customize mode, choosing a tool on a dockable band clears the whole selection. On
          // other bands only the previous tool is reset.
          if (t.ParentBand is DockableBand)
            ResetSelection();
          else
          {
            if (activeTool != null && activeTool.State != ToolState.Normal)
              activeTool.State = ToolState.Normal;
          }
        }
        else
        {
          if (activeBand != null && activeBand.State != PaneContentKind.Normal)
            activeBand.State = PaneContentKind.Normal;
          if (activeTool != null && activeTool.State != ToolState.Normal)
            activeTool.State = ToolState.Normal;
        }

        activeTool = t;
        activeTool.State = ToolState.Customize;
      }

      // The active band always follows the parent band of the active tool.
      if (activeTool != null)
        activeBand = activeTool.ParentBand;
    }


    /// <summary>
    /// In customize mode the previous selection is cleared only when the new band is dockable. The
    /// chosen band is then marked Wasd.
    /// </summary>
    internal void SelectBand (Band b)
    {
      if (InMenuMode)
      {
        if (b is DockableBand)
          ResetSelection();
      }
      else
      {
        if (activeBand != null && activeBand.State != PaneContentKind.Normal)
          activeBand.State = PaneContentKind.Normal;
        if (activeTool != null && activeTool.State != ToolState.Normal)
          activeTool.State = ToolState.Normal;
      }

      activeBand = b;
      activeBand.State = PaneContentKind.Wasd;
    }


    /// <summary>
    /// Returns null outside design mode or without a designer host. Callers must handle null and
    /// commit or cancel any transaction they get.
    /// </summary>
    internal DesignerTransaction BeginDesignerTransaction ()
    {
      if (toolbarManager.DesignTimeMode)
      {
        IDesignerHost host = toolbarManager.Site.GetService (
          typeof (IDesignerHost)) as IDesignerHost;
        if (host != null)
        {
          return host.CreateTransaction ();
        }
      }

      return null;
    }


    /// <summary>
    /// Changing and Changed calls come in pairs around the same edit, so the designer sees the
    /// Tools property change.
    /// </summary>
    internal void NotifyBandChanging (Band band)
    {
      if (toolbarManager.DesignTimeMode)
      {
        IComponentChangeService cc = toolbarManager.Site.GetService (
          typeof (IComponentChangeService)) as IComponentChangeService;
        if (cc != null)
        {
          MemberDescriptor descr = TypeDescriptor.GetProperties (band)["Tools"];
          cc.OnComponentChanging (band, descr);
        }
      }
    }


    internal void NotifyToolChanging (Tool tool, string property)
    {
      if (toolbarManager.DesignTimeMode)
      {
        IComponentChangeService cc = toolbarManager.Site.GetService (
          typeof (IComponentChangeService)) as IComponentChangeService;
        if (cc != null)
        {
          MemberDescriptor descr = TypeDescriptor.GetProperties (tool)[property];
          cc.OnComponentChanging (tool, descr);
        }
      }
    }


    internal void NotifyBandCollectionChanging ()
    {
      if (toolbarManager.DesignTimeMode)
      {
        IComponentChangeService cc = toolbarManager.Site.GetService (
          typeof (IComponentChangeService)) as IComponentChangeService;
        if (cc != null)
        {
          MemberDescriptor descr = TypeDescriptor.GetProperties (toolbarManager)["BandCollection"];
          cc.OnComponentChanging (toolbarManager, descr);
        }
      }
    }


    internal void NotifyBandCollectionChanged ()
    {
      if (toolbarManager.DesignTimeMode)
      {
        IComponentChangeService cc = toolbarManager.Site.GetService (
          typeof (IComponentChangeService)) as IComponentChangeService;
        if (cc != null)
        {
          MemberDescriptor descr = TypeDescriptor.GetProperties (toolbarManager)["BandCollection"];
          // Old and new values are passed as null; only the fact of a change on BandCollection is
          // reported.
          cc.OnComponentChanged (toolbarManager, descr, null, null);
        }
      }
    }


    internal void NotifyBandChanged (Band band)
    {
      if (toolbarManager.DesignTimeMode)
      {
        IComponentChangeService cc = toolbarManager.Site.GetService (
          typeof (IComponentChangeService)) as IComponentChangeService;
        if (cc != null)
        {
          MemberDescriptor descr = TypeDescriptor.GetProperties (band)["Tools"];
          cc.OnComponentChanged (band, descr, null, null);
        }
      }
    }


    internal void NotifyToolChanged (Tool tool, string property)
    {
      if (toolbarManager.DesignTimeMode)
      {
        IComponentChangeService cc = toolbarManager.Site.GetService (
          typeof (IComponentChangeService)) as IComponentChangeService;
        if (cc != null)
        {
          MemberDescriptor descr = TypeDescriptor.GetProperties (tool)[property];
          cc.OnComponentChanged (tool, descr, null, null);
        }
      }
    }


    /// <summary>
    /// The first four list entries must be the left, right, top and bottom docks, in that order.
    /// isBlocked stops a nested call from running while this one is changing child indices; it
    /// returns without doing anything.
    /// </summary>
    internal void ReorderDocks ()
    {
      if (Count < 4 || isBlocked)
        return;

      isBlocked = true;

      Dock left = List[0] as Dock;
      Dock right = List[1] as Dock;
      Dock top = List[2] as Dock;
      Dock bottom = List[3] as Dock;

      if (!toolbarManager.TopBottomFull)
      {
        // SendToBack moves a control to the end of Controls. After the four calls below, bottom
        // sits at Count-1, right at Count-2, top at Count-3 and left at Count-4. So left already
        // at Count-4 means the order is in place, and nothing is touched.
        int bgndControlIndex = hostControl.Controls.Count - 4;

        if (hostControl.Controls.IndexOf (left) != bgndControlIndex)
        {
          left.SendToBack ();
          top.SendToBack ();
          right.SendToBack ();
          bottom.SendToBack ();
        }
      }
      else
      {
        int bgndControlIndex = hostControl.Controls.Count - 4;
        if (hostControl.Controls.Contains (left) &&
            hostControl.Controls.Contains (right) &&
            hostControl.Controls.Contains (top) &&
            hostControl.Controls.Contains (bottom))
        {
          // After the SendToBack sequence below, top ends at Count-1, left at Count-2, bottom at
          // Count-3 and right at Count-4. Checking right and left is enough to tell whether that
          // order already holds.
          if (hostControl.Controls.IndexOf (right) != bgndControlIndex ||
              hostControl.Controls.IndexOf (left) != bgndControlIndex + 2)
          {
            hostControl.Controls.SetChildIndex (top, bgndControlIndex + 3);
            hostControl.Controls.SetChildIndex (left, bgndControlIndex + 2);
            hostControl.Controls.SetChildIndex (bottom, bgndControlIndex + 1);
            hostControl.Controls.SetChildIndex (right, bgndControlIndex);

            right.SendToBack ();
            bottom.SendToBack ();
            left.SendToBack ();
            top.SendToBack ();
          }
        }
      }

      isBlocked = false;
    }


    /// <summary>
    /// Performs docking specific part of mouse move.
    /// </summary>
    /// <param name="dock">Dock area the mouse is currently beeing in.</param>
    /// <param name="ptMouse"></param>
    internal void HandleDockMouseMove (Dock dock, Point ptMouse)
    {
      // Adding dock.Location turns a dock client point into the coordinates of the dock's parent.
      // This is the space FindBandAt is given throughout this file.
      Point ptDesktop = Point.Empty;
      ptDesktop.X = ptMouse.X + dock.Location.X;
      ptDesktop.Y = ptMouse.Y + dock.Location.Y;

      // if mouse is over a band get the window point, not the client
      Band b = FindBandAt (ptDesktop);
      if (b != null)
        ptMouse = GetDockedBandReverseOffset (ptDesktop, b as DockableBand);

      if (ProcessBandMouseDown (b, ptDesktop, dock, ptMouse, (Control.MouseButtons == MouseButtons.Left)))
      {
        // Only the band's area is repainted, not the whole dock.
        if (b is DockableBand)
          dock.Invalidate (((DockableBand)b).BandArea);
      }
    }


    /// <summary>
    /// Performs docking specific part of mouse move.
    /// </summary>
    /// <param name="dock">Dock area the mouse is currently beeing in.</param>
    /// <param name="ptDock"></param>
    internal void HandleDockMouseDrag (Dock dock, Point ptDock)
    {
      if (IsDragging)
      {
        // While a floating drag is running, the point goes through screen coordinates into host
        // client coordinates. This is because the popup handlers work relative to the host, not
        // this dock.
        Point ptScreen;
        Point ptHost;

        // Determine the mouse position, in terms of the manager windows.
        ptScreen = dock.PointToScreen (ptDock);
        ptHost = hostControl.PointToClient (ptScreen);

        // And perform the move from the manager, not the child dock.
        HandlePopupMouseMove (ptHost);
        return;
      }

      // Determine if the client resized the dock.
      if (dock.JustResized)
      {
        dock.GrabPoint = dock.Horizontal ? ptDock.Y : ptDock.X;
        dock.JustResized = false;
      }

      // The move that follows a band drag is swallowed once.
      if (isDraggingBand)
      {
        isDraggingBand = false;
        return;
      }

      // initiate dragging the dockable band out if necessary
      // this is for distinguishing dragging and pressing buttons
      if (isDragArmed)
      {
        // A press only arms the drag. The first move with the left button still down starts it,
        // which keeps plain button clicks from moving the band.
        isDragArmed = false;

        if ((Control.MouseButtons & MouseButtons.Left) != 0)
        {
          CurrentBand = dock.DraggingBand;
          dock.GrabPoint = (dock.Horizontal) ? ptDock.Y : ptDock.X;

          // handle the offset of the mouse with respect to the bands top left corner
          // eliminates jump of band (corner of band to mouse)
          dock.DraggingBand.GrabBandOffset = (dock.Horizontal) ?
            ptDock.X - dock.DraggingBand.BandArea.Left :
            ptDock.Y - dock.DraggingBand.BandArea.Top;

          dock.MouseDrag = true;

          // the new control must send the drag events back to us
          dock.SetMouseCapture (true);

          dock.DraggingBand.SaveCachedDockState ();
        }
      }

      // Are we currenty dragging the band out of the dock?
      if (dock.MouseDrag && dock.DraggingBand != null)
      {
        // and set the cursor to allow for indication of moving to free space
        if (Cursor.Current != Cursors.SizeAll)
          Cursor.Current = Cursors.SizeAll;

        // Ignore docking snapping, if the "CONTROL" key is down.
        if ((Control.ModifierKeys & Keys.Control) != 0)
        {
          dock.FloatDraggingBand ();
          return;
        }

        int threshold = dock.DraggingBand.DragThreshold;

        if (dock.Horizontal)
        {
          // if mouse "leaves" the band of docks, then prepare for floating
          if (ptDock.X < -threshold || ptDock.X > dock.ClientRectangle.Width + threshold)
          {
            dock.FloatDraggingBand ();
          }
          else
          {
            // update the docking offset of the dragged band if necessary
            dock.DraggingBand.DockingOffset = Math.Max (0, ptDock.X - dock.DraggingBand.GrabBandOffset);

            int sidewaysMove = ptDock.Y - dock.GrabPoint;
            bool docksFromTopOrRight = dock.DockedAt == DockAreaTypes.Top;

            // if offset is greater then threshold, and the direction
            // is upwards or downwards (depends on docked position)
            if (Math.Abs (sidewaysMove) > threshold)
            {
              // docksFromTopOrRight is true only for the Top dock here. A positive move on Top, or
              // a negative move on Bottom, points away from the form edge and counts as out of the
              // dock.
              if ((sidewaysMove > 0 && docksFromTopOrRight == true) ||
                  (sidewaysMove < 0 && docksFromTopOrRight == false))
              {
                // out of dock
                int outOfDock = (docksFromTopOrRight) ? threshold : -threshold;

                // if its the last row, do nothing
                if (dock.DraggingBand.RowLocation.Count == 1)
                {
                  // A band alone in the outermost row cannot shift further. It only floats once
                  // the pointer is more than threshold beyond the dock's height.
                  if (dock.DraggingBand.RowsIndex == dock.Rows.Count - 1)
                  {
                    if (ptDock.Y < -threshold ||
                        ptDock.Y > dock.ClientRectangle.Height + threshold)
                    {
                      dock.FloatDraggingBand ();
                    }
                  }
                  else
                  {
                    dock.ShiftBand (dock.DraggingBand, true);
                    dock.GrabPoint += outOfDock;
                  }
                }
                else
                {
                  dock.ShiftBand (dock.DraggingBand, true);
                  dock.GrabPoint += outOfDock;
                }
              }
              else
              {
                // into dock
                int intoDock = (docksFromTopOrRight) ? -threshold : threshold;

                // if its the last row, do nothing
                if (dock.DraggingBand.RowLocation.Count == 1)
                {
                  // When the dock holds a status bar, row 0 belongs to it. Ordinary bands then
                  // treat row 1 as the innermost row, while the status bar itself still uses row
                  // 0.
                  int bottomRow = 0;
                  if (dock.Rows.FirstRowIsStatusbar && !(dock.DraggingBand is Statusbar))
                    bottomRow = 1;

                  if (dock.DraggingBand.RowsIndex == bottomRow)
                  {
                    if (ptDock.Y < -threshold ||
                        ptDock.Y > dock.ClientRectangle.Height + threshold)
                    {
                      dock.FloatDraggingBand ();
                    }
                  }
                  else
                  {
                    dock.ShiftBand (dock.DraggingBand, false);
                    dock.GrabPoint += intoDock;
                  }
                }
                else
                {
                  dock.ShiftBand (dock.DraggingBand, false);
                  dock.GrabPoint += intoDock;
                }
              }
            }
            else
            {
              // Prepare to float.
              if (ptDock.Y < -threshold ||
                  ptDock.Y > dock.ClientRectangle.Height + threshold)
              {
                dock.FloatDraggingBand ();
              }
            }
          }
        }
        else
        {
          // if mouse "leaves" the band of docks, then prepare for floating
          if (ptDock.Y < -threshold || ptDock.Y > dock.ClientRectangle.Height + threshold)
          {
            dock.FloatDraggingBand ();
          }
          else
          {
            // update the docking offset of the dragged band if necessary
            dock.DraggingBand.DockingOffset = Math.Max (0, ptDock.Y - dock.DraggingBand.GrabBandOffset);

            int sidewaysMove = ptDock.X - dock.GrabPoint;
            // Every vertical dock except Right counts as docking from the left. This decides which
            // sign of sidewaysMove means out of the dock.
            bool docksFromLeft = (dock.DockedAt != DockAreaTypes.Right);

            // if offset is greater then threshold, and the direction
            // is upwards or downwards (depends on docked position)
            if (Math.Abs (sidewaysMove) > threshold)
            {
              if ((sidewaysMove > 0 && docksFromLeft == true) ||
                  (sidewaysMove < 0 && docksFromLeft == false))
              {
                if (dock.DraggingBand.RowLocation.Count == 1)
                {
                  // snap outwards
                  if (dock.DraggingBand.RowsIndex == dock.Rows.Count - 1)
                  {
                    if (ptDock.X < -threshold ||
                        ptDock.X > dock.ClientRectangle.Width + threshold)
                    {
                      dock.FloatDraggingBand ();
                    }
                  }
                  else
                  {
                    dock.ShiftBand (dock.DraggingBand, true);
                    // Unlike the horizontal case, GrabPoint jumps to the mouse position after a
                    // shift. The next shift therefore needs another full threshold of movement
                    // from here.
                    dock.GrabPoint = ptDock.X;
                  }
                }
                else
                {
                  dock.ShiftBand (dock.DraggingBand, true);
                  dock.GrabPoint = ptDock.X;
                }
              }
              else
              {
                // if its the last row, do nothing
                if (dock.DraggingBand.RowLocation.Count == 1)
                {
                  if (dock.DraggingBand.RowsIndex == 0)
                  {
                    if (ptDock.X < -threshold ||
                        ptDock.X > dock.ClientRectangle.Width + threshold)
                    {
                      dock.FloatDraggingBand ();
                    }
                  }
                  else
                  {
                    dock.ShiftBand (dock.DraggingBand, false);
                    dock.GrabPoint = ptDock.X;
                  }
                }
                else
                {
                  dock.ShiftBand (dock.DraggingBand, false);
                  dock.GrabPoint = ptDock.X;
                }
              }
            }
          }
        }

        if (dock.DraggingBand != null)
        {
          Point pt = Point.Empty;
          pt.X = ptDock.X;
          pt.Y = ptDock.Y;
          dock.DraggingBand.RaiseMouseMove (
            Control.MouseButtons, 1, pt.X, pt.Y, 0);
        }
      }
      else
      {
        // get the point in desktop coordinates
        Point ptDesktop = Point.Empty;
        ptDesktop.X = ptDock.X + dock.Location.X;
        ptDesktop.Y = ptDock.Y + dock.Location.Y;

        // if the mouse is over a band of the manager, get the
        // point relative to the top left corner of that band
        Band b = FindBandAt (ptDesktop);
        Point ptBand = ptDock;
        if (b != null)
        {
          if (b is DockableBand)
            ptBand = GetDockedBandReverseOffset (ptDesktop, b as DockableBand);
          else
            ptBand = GetPopupBandPoint (ptDesktop, b as PopupBand);
        }

        bool mouseMoved = true;


        if (isToolDragging)
        {
          HandleBandMouseDown (ptDesktop);
        }
        else
        {
          mouseMoved = ProcessHitTest (b, ptDesktop, dock, ptBand);
        }

        if (mouseMoved && dock != null)
        {
          if (b is DockableBand)
            dock.Invalidate (((DockableBand)b).BandArea);
          else
            dock.Invalidate ();
        }
      }
    }


    /// <summary>
    /// Performs docking specific part of mouse up.
    /// </summary>
    /// <param name="dock">Dock area the mouse click is relative to.</param>
    /// <param name="ptDockMouse">Point the click was on dock's area.</param>
    /// <param name="e">Further information about the event.</param>
    internal void HandleDockMouseUp (Dock dock, Point ptDockMouse,
      System.Windows.Forms.MouseEventArgs e)
    {
      // In this mode the cursor changed during the gesture is put back to the saved one.
      if (toolbarManager.CurrentMode == CurrentModeTypes.WhatsThisHelp &&
        Cursor.Current != Cursors.Default)
      {
        Cursor.Current = savedCursor;
      }

      if (IsDragging)
      {
        // Ignore all right mouse button presses
        if (Control.MouseButtons == MouseButtons.Right)
          return;

        // Determine the mouse position, in terms of the manager windows.
        Point ptScreen;
        Point ptHost;
        ptScreen = dock.PointToScreen (ptDockMouse);
        ptHost = hostControl.PointToClient (ptScreen);

        // And perform the move from the manager, not the child dock.
        HandlePopupMouseUp (ptHost);
        return;
      }

      // are we currently moving a dockable band bounced out of the dock?
      if (dock.MouseDrag)
      {
        dock.MouseDrag = false;

        if (CurrentBand != null)
        {
          // The temporary floating window of the dragged band is removed from the owner form and
          // OwnedPopupForms before it is disposed.
          FloatingWindow sff = FindFloatingForm (CurrentBand);
          if (sff != null)
          {
            if (hostControl.FindForm () != null)
              hostControl.FindForm ().RemoveOwnedForm (sff);
            toolbarManager.OwnedPopupForms.Remove (sff);
            sff.Dispose ();
            sff = null;
          }


          CurrentBand.RaiseMouseUp (
            Control.MouseButtons, 1, ptDockMouse.X, ptDockMouse.Y, 0);

          // if state is not "Wasd", then the new control will be handling the mouseup.
          if (CurrentBand.State != PaneContentKind.Wasd)
          {
            CurrentBand = null;
            return;
          }
        }
      }
      else
      {
        // get the point in desktop coordinates
        Point ptDesktop = Point.Empty;
        ptDesktop.X = ptDockMouse.X + dock.Location.X;
        ptDesktop.Y = ptDockMouse.Y + dock.Location.Y;

        // if the mouse is over a band of the manager, get the
        // point relative to the top left corner of that band
        Band b = FindBandAt (ptDesktop);
        Point ptBand = ptDockMouse;
        if (b != null)
        {
          if (b is DockableBand)
          {
            Dock d = GetDock (((DockableBand)b).DockingArea);

            if (d != null)
            {
              // find the relative point to the nearest dock area
              ptBand.Y = ptBand.Y - (d.Location.Y - dock.Location.Y);
              ptBand.X = ptBand.X - (d.Location.X - dock.Location.X);
            }
            else
            {
              FloatingWindow form = FindFloatingForm (b);
              if (form != null)
              {
                ptBand.X = ptDesktop.X - (form.Location.X - Host.Location.X);
                ptBand.Y = ptDesktop.Y - (form.Location.Y - Host.Location.Y);
              }
            }
          }
        }

        // The button defaults to Left when no real event arguments are given.
        MouseButtons button = MouseButtons.Left;
        if (e != null && e != EventArgs.Empty)
          button = e.Button;

        if (isToolDragging)
        {
          HandlePopupMouseUp (ptDesktop);
        }
        else
        {
          ProcessToolHit (b, ptDesktop, dock, ptBand, (button == MouseButtons.Left));
        }

        // set redraw for the bands
        InvalidateDocks ();
      }
    }


    /// <summary>
    /// Performas docking specific part of mouse up.
    /// </summary>
    /// <param name="pt"></param>
    internal void HandlePopupMouseUp (Point pt)
    {
      HandlePopupMouseUp (pt, Control.MouseButtons == MouseButtons.Left);
    }

    /// <summary>
    /// bLeftButton tells whether the release is the left button's; the menu loop knows it from
    /// the message, where the window system may already report the button up.
    /// </summary>
    internal void HandlePopupMouseUp (Point pt, bool bLeftButton)
    {
      // A press on a floating window that never turned into a move ends here. The band gets the
      // mouse up and the press state is cleared.
      if (dragPending)
      {
        dragPending = false;

        if (dragForm != null)
        {
          if (dragForm.ControlDockableBand != null)
          {
            dragForm.ControlDockableBand.RaiseMouseUp (Control.MouseButtons, 1, pt.X, pt.Y, 0);
          }

          dragForm.IsPressed = false;
          dragForm = null;
        }

        return;
      }

      if (isDragging)
      {
        if (ToolbarManager.ShowWindowContentsForBand)
        {// Window contents: find dock, attempt to drop the band.
          IsDragging = false;

          // A band that may not float is put back where it was docked before the drag, using the
          // cached dock state.
          if (!dragForm.ControlDockableBand.AllowFloat)
          {
            DockAreaTypes TempDockingArea;
            int TempRowIndex;
            bool TempDockFromTopOrRight;

            dragForm.ControlDockableBand.RestoreCachedDockState (out TempDockingArea, out TempRowIndex, out TempDockFromTopOrRight);
            Dock cachedDock = GetDock (TempDockingArea);
            if (cachedDock != null)
            {
              // make sure that row index is not set to -1
              if (TempRowIndex == -1)
                TempRowIndex = 0;

              // drop
              cachedDock.AddBandToRow (
                dragForm.ControlDockableBand,
                TempRowIndex,
                TempDockFromTopOrRight
                );
            }
          }

          // invoke end mouse up on the new control
          dragForm.ControlDockableBand.RaiseMouseUp (
            Control.MouseButtons, 1, pt.X, pt.Y, 0);

          // init the local vars
          dragForm.IsMoving = false;
          dragForm = null;
        }
        else if (draggedBand != null)
        {// No window contents: create control, set location, show.

          // show the form if floatable
          if (draggedBand.AllowFloat)
          {
            // The floating window is owned by the host's form and listed in OwnedPopupForms. The
            // owned-form removal in HandleDockMouseUp undoes this before disposing.
            FloatingWindow popup = new FloatingWindow (ToolbarManager, Host);
            if (Host.FindForm () != null)
              Host.FindForm ().AddOwnedForm (popup);
            ToolbarManager.OwnedPopupForms.Add (popup);
            // The window is fully set up while hidden and only shown at the end.
            popup.Visible = false;
            popup.IsMoving = false;
            popup.TopLevel = true;

            Point locOffset = Point.Empty;
            locOffset.X = draggedBand.GrabBandOffset;
            locOffset.Y = 5;
            popup.GrabOffset = locOffset;
            Point locPopup = Point.Empty;
            // The window is placed so the grab point stays under the mouse. Example: pt.X 300,
            // GrabBandOffset 20 gives window X 280; Y uses the mouse directly, with a fixed grab
            // offset of 5 px.
            locPopup.X = pt.X - popup.GrabOffset.X;
            locPopup.Y = pt.Y;

            popup.Location = locPopup;
            popup.ControlDockableBand = draggedBand;
            popup.Show ();
          }
          else
          {
            DockAreaTypes TempDockingArea;
            int TempRowIndex;
            bool TempDockFromTopOrRight;

            draggedBand.RestoreCachedDockState (out TempDockingArea, out TempRowIndex, out TempDockFromTopOrRight);
            Dock dock = GetDock (TempDockingArea);
            if (dock != null)
            {
              // make sure that row index is not set to -1
              if (TempRowIndex == -1)
                TempRowIndex = 0;

              DockableBand orgBand = draggedBand;
              dock.AddBandToRow (orgBand, TempRowIndex, TempDockFromTopOrRight);
            }
          }

          // invoke end mouse up on the new control
          draggedBand.RaiseMouseUp (
            Control.MouseButtons, 1, pt.X, pt.Y, 0);


          // init the local vars
          IsDragging = false;
        }
      }
      else
      {
        // Update the cursor if necessary.
        if (toolbarManager.CurrentMode == CurrentModeTypes.WhatsThisHelp &&
          Cursor.Current != Cursors.Default)
        {
          Cursor.Current = savedCursor;
        }

        // get the bands and button and button point information
        Band b = FindBandAt (pt);
        Point ptBand = pt;
        Control dock = Host;
        if (b != null)
        {
          if (b is DockableBand)
          {
            ptBand = GetDockedBandReverseOffset (pt, b as DockableBand);
            dock = GetDock (((DockableBand)b).DockingArea);

            // if dock is null, the band is in a vessel
            if (dock == null)
              dock = FindControlAt (pt);
          }
          else
          {
            ptBand = GetPopupBandPoint (pt, b as PopupBand);
            dock = FindControlAt (pt);
          }
        }
        else
          dock = FindControlAt (pt);

        ProcessToolHit (b, pt, dock, ptBand, bLeftButton);
      }

      // The grabbed band is kept while either customize mode is active and cleared otherwise.
      if (!InMenuMode && !isKeyboardNavigating)
      {
        GrabbedBand = null;
      }
    }


    /// <summary>
    /// Performs docking specific part of mouse move if a control is in dragging mode.
    /// </summary>
    /// <param name="pt"></param>
    internal void HandlePopupMouseMove (Point pt)
    {
      // Window contents: move now.
      if (ToolbarManager.ShowWindowContentsForBand)
      {
        // snapping is overwritten while control key is pressed
        Point TempDrag = pt;

        if (dragForm != null)
        {
          Band TempDragging = dragForm.ControlDockableBand;
          // don't snap if control is pressed
          if ((Control.ModifierKeys & Keys.Control) == 0)
          {
            DockableBand bandDrag = TempDragging as DockableBand;

            // if the bands can be docked, don't drag form now
            if (TryDockHorizontal (TempDrag.X, TempDrag.Y, ref bandDrag))
            {
              // if we were succesful in docking, make the band viewable
              if (bandDrag != null)
                bandDrag.Refresh ();
              return;
            }
            else if (TryDockVertical (TempDrag.X, TempDrag.Y, ref bandDrag))
            {
              // if we were succesful in docking, make the band viewable
              if (bandDrag != null)
                bandDrag.Refresh ();
              return;
            }
          }

          Point np = Point.Empty;
          // dragForm is top level, so its location is in screen coordinates: the screen mouse
          // position minus the grab offset. FloatLocation keeps that position for the band.
          np.X = Control.MousePosition.X - dragForm.GrabOffset.X;
          np.Y = Control.MousePosition.Y - dragForm.GrabOffset.Y;
          dragForm.Location = np;
          // if the band can't be dropped, just move the form
          ((DockableBand)TempDragging).FloatLocation = np;
        }
      }
      else if ((Control.ModifierKeys & Keys.Control) == 0)
      {
        // don't perform this if control is pressed
        // if the mouse would allow dropping, surpress the
        // window and draw a drop rectangle instead
        if (ToolbarManager.TopBottomFull)
        {
          if (TryDockHorizontal (pt.X, pt.Y, ref draggedBand))
          {
            RefreshLayout ();
            return;
          }
          else if (TryDockVertical (pt.X, pt.Y, ref draggedBand))
          {
            RefreshLayout ();
            return;
          }
        }
        else
        {
          if (TryDockVertical (pt.X, pt.Y, ref draggedBand))
          {
            RefreshLayout ();
            return;
          }
          else if (TryDockHorizontal (pt.X, pt.Y, ref draggedBand))
          {
            RefreshLayout ();
            return;
          }
        }
      }

      // draw drag tracker
      if (draggedBand != null)
      {
        Rectangle outerRect = Rectangle.Empty;
        outerRect.Location = pt;
        outerRect.Width = draggedBand.LengthHorizActual;
        outerRect.Height = draggedBand.HeightHorizActual;
        draggedBand.BandArea = outerRect;

        bandFrameRect.Size = outerRect.Size;
        bandFrameRect.X = draggedBand.BandArea.Location.X - draggedBand.GrabBandOffset;
        bandFrameRect.Y = draggedBand.BandArea.Location.Y;

        // The order matters: DrawDragFrame runs while dragFrameRect still holds the previous
        // frame's rectangle. The copy below then stores the new one.
        DrawDragFrame ();

        dragFrameRect.Location = bandFrameRect.Location;
        dragFrameRect.Size = bandFrameRect.Size;

        DrawBandFrame ();
      }
    }


    /// <summary>
    /// Performs docking specific part of mouse move if a control is in resizing mode.
    /// </summary>
    /// <param name="pt"></param>
    internal void AutoResizePopup (Point pt)
    {
      DockableBand band = dragForm.ControlDockableBand;
      switch (dragForm.ResizeSide)
      {
        case ChannelSide.Bottom:
          {
            Point mouse = Control.MousePosition;

            // The check uses hysteresis. Example: form Y 100, Height 50: the mouse above 140
            // removes a wrap row, below 200 adds one, and between the two nothing changes. Each
            // call changes at most one row.
            if (dragForm.Location.Y + dragForm.Height - 10 > mouse.Y)
            {
              band.AdjustWrapRows (false);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }
            else if (dragForm.Location.Y + dragForm.Height * 2 < mouse.Y)
            {
              band.AdjustWrapRows (true);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }


            break;

          }
        case ChannelSide.Top:
          {
            Point mouse = Control.MousePosition;

            // up
            if (dragForm.Location.Y < mouse.Y - 3)
            {
              band.AdjustWrapRows (false);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }
            else if (dragForm.Location.Y > mouse.Y + dragForm.Height)
            {
              band.AdjustWrapRows (true);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }



            break;

          }
        case ChannelSide.Left:
          {
            Point mouse = Control.MousePosition;

            int minSize = band.MinimumWidth;

            // Moving the left edge inward wraps into more rows, but only while the form is still
            // wider than the band's MinimumWidth.
            if (dragForm.Location.X < mouse.X - 20 && dragForm.Width > minSize)
            {
              band.AdjustWrapRows (true);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }
            else if (dragForm.Location.X > mouse.X + dragForm.Width)
            {
              band.AdjustWrapRows (false);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }


            break;

          }
        case ChannelSide.Right:
          {
            Point mouse = Control.MousePosition;
            int margin = 10;

            int minSize = band.MinimumWidth;

            // right
            if (dragForm.Location.X + dragForm.Width - 10 > mouse.X && dragForm.Width > minSize)
            {
              band.AdjustWrapRows (true);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }
            else if (dragForm.Location.X + dragForm.Width * 2 + margin < mouse.X)
            {
              band.AdjustWrapRows (false);
              band.Refresh ();
              dragForm.AdjustFormSize ();
              dragForm.Invalidate ();
            }

            break;
          }
      }
    }


    internal void HandleBandMouseDown (Point pt)
    {
      Control popup = hostControl;

      Band b = FindBandAt (pt);

      Point ptBand = pt;

      if (b != null)
      {
        // set the pt as the band point information
        if (b is PopupBand)
        {
          popup = null;
          ptBand = GetPopupBandPoint (pt, b as PopupBand);

          PopupForm popupF = FindPopupForm (b);
          if (popupF != null)
          {
            popup = popupF;

            // check if we need to do any drag out capabilities of popup
            if (!anchorPoint.IsEmpty && (Control.MouseButtons & MouseButtons.Left) != 0)
            {
              int xdiff = ptBand.X - anchorPoint.X;
              int ydiff = ptBand.Y - anchorPoint.Y;
              if (xdiff > 3 || xdiff < -3 || ydiff > 3 || ydiff < -3)
              {
                PopupBand pb = (b as PopupBand);
                popupF.isMouseLeave = false;

                pb.Detach ();
                DockableBand ndb = pb.ClonedBand;

                ExitMenuMode ();
                popupF.Capture = true;
                // The dismiss timer is stopped so the popup is not dismissed while the detached
                // copy is being dragged.
                if (fullMenuTimer.Enabled)
                  fullMenuTimer.Stop ();
                ndb.Visible = true;
                ndb.Refresh ();
                ndb.FloatGrabBandOffset = anchorPoint;
                FloatingWindow floatingWindow = FindFloatingForm (ndb);
                floatingWindow.AlignMode = ToolbarAlignMode.Dragged;
                floatingWindow.Capture = true;
                // anchorPoint is cleared so the tear-off happens once per press.
                anchorPoint = Point.Empty;
                BeginBandDrag (ndb, true);
              }
              return;
            }
          }
        }
        else
        {
          // get the dock from the band
          popup = GetDock (((DockableBand)b).DockingArea);

          // set the pt as the band point information
          ptBand = GetDockedBandReverseOffset (pt, (DockableBand)b);
        }
      }


      // if the mouse is over the desktop, get the client
      // area of the main application control
      if (popup == null)
        popup = FindControlAt (pt);

      ProcessHitTest (b, pt, popup, ptBand);
    }


    /// <summary>
    /// Hit testing here uses host client coordinates taken from the current mouse position. Returns
    /// the band under the pointer, or null.
    /// </summary>
    internal Band UpdateHoverState ()
    {
      Point ptDesktop = Control.MousePosition;
      Point ptDock = hostControl.PointToClient (ptDesktop);

      Band b = FindBandAt (ptDock);
      Point ptBand = Point.Empty;

      // if the mouse is over a band of the manager, get the
      // point relative to the top left corner of that band
      if (b != null)
      {
        if (b is DockableBand)
        {
          ptBand = GetDockedBandReverseOffset (ptDock, b as DockableBand);
        }
        else
        {
          ptBand = GetPopupBandPoint (ptDock, b as PopupBand);
        }
      }

      if (InMenuMode)
      {
        // With the pointer off every band in customize mode, the active band, armed band and
        // active tool all go back to Normal and are dropped.
        if (b == null)
        {
          ExitMenuMode ();
          if (activeBand != null)
          {
            if (activeBand.State != PaneContentKind.Normal)
              activeBand.State = PaneContentKind.Normal;
            activeBand = null;
          }
          if (armedBand != null)
          {
            if (armedBand.State != PaneContentKind.Normal)
              armedBand.State = PaneContentKind.Normal;
            armedBand = null;
          }
          if (activeTool != null)
          {
            if (activeTool.State != ToolState.Normal)
              activeTool.State = ToolState.Normal;
            activeTool = null;
          }
        }
        else if (b is DockableBand)
        {
          Tool tool = null;
          BandHitTestValues type = b.HitTestInternal (ptBand, ref tool);
          // Navigation is kept only while the pointer stays on the open dropdown tool, or on the
          // MoreTools area of the docked band it belongs to. Otherwise it is reset.
          if (DropdownTool != null)
          {
            if (DropdownTool != tool)
              ExitMenuMode ();
          }
          else if (DockedBand != null &&
            DockedBand == b)
          {
            if (type != BandHitTestValues.MoreTools)
              ExitMenuMode ();
          }
          else
            ExitMenuMode ();
        }
      }

      // Navigation is always left in this mode, whatever the pointer is over.
      if (isKeyboardNavigating)
        LeaveNavigation ();

      return b;
    }


    /// <summary>
    /// Returns the previous visible band with tools in the band collection,
    /// wrapping around at the start.
    /// </summary>
    /// <param name="band">Current band.</param>
    /// <returns>Previous band if available, the current band if there is none,
    /// or <see langword="null"/> if the band is not in the collection.</returns>
    internal Band GetPreviousVisibleBand (Band band)
    {
      int index = ToolbarManager.Bands.IndexOf (band);
      if (index == -1)
        return null;

      // The search starts one step back and wraps to the end. Example: with four bands and index
      // 0, it checks 3, 2, 1. A single band returns itself without entering the loop.
      int i = index - 1;
      if (i < 0)
        i = ToolbarManager.Bands.Count - 1;
      while (i != index)
      {
        Band candidate = ToolbarManager.Bands[i];
        // Hidden, disabled, empty and popup bands are skipped.
        if (candidate != null && candidate.Visible && candidate.Enabled && candidate.Tools.Count > 0 && !(candidate is PopupBand))
          return candidate;

        i--;
        if (i < 0)
          i = ToolbarManager.Bands.Count - 1;
      }

      return band;
    }


    /// <summary>
    /// Returns the next visible band with tools in the band collection,
    /// wrapping around at the end.
    /// </summary>
    /// <param name="band">Current band.</param>
    /// <returns>Next band if available, the current band if there is none,
    /// or <see langword="null"/> if the band is not in the collection.</returns>
    internal Band GetNextVisibleBand (Band band)
    {
      int index = ToolbarManager.Bands.IndexOf (band);
      if (index == -1)
        return null;

      // The search wraps to 0 past the end and stops when it gets back to the start index. The
      // band itself is returned when no other qualifies.
      int i = index + 1;
      if (i >= ToolbarManager.Bands.Count)
        i = 0;
      while (i != index)
      {
        Band candidate = ToolbarManager.Bands[i];
        if (candidate != null && candidate.Visible && candidate.Enabled && candidate.Tools.Count > 0 && !(candidate is PopupBand))
          return candidate;

        if ((++i) >= ToolbarManager.Bands.Count)
          i = 0;
      }

      return band;
    }
  }
}
