/*
 * Extends the property grid with a context menu whose single Reset item resets the selected
 * property of the UiStyle being shown. It then raises BaseStyleReset when the property's display
 * name is BaseStyle, and PropertyReset otherwise. ProcessCmdKey notes whether the menu was opened
 * with the Apps key. The Popup handler uses that flag to decide whether to check the mouse
 * position against the view area found by GetPropertyGridViewRectangle before enabling Reset. The
 * click handler treats SelectedObject as a UiStyle and walks from it to the nested object that
 * owns the property, since that owner is what ResetValue receives.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

namespace DataDynamics.Shared
{
	internal class ResettablePropertyGrid : PropertyGrid
	{
		/// <summary>
		/// Used as the insertion index for the Reset item, so the item sits at position 0, where
		/// both handlers look for it.
		/// </summary>
		private const int IDM_RESET = 0;
		private EventHandler EVT_PropertyReset;
		private EventHandler EVT_BaseStyleReset;
		private System.Windows.Forms.ContextMenu popupMenu1;
		private StringResources rm;
		/// <summary>
		/// True only between an Apps key press and the next menu popup, which clears it.
		/// </summary>
		private bool _keyboard_press=false;
		private UiStyles _styles;
		public ResettablePropertyGrid(UiStyles styles)
		{
			rm = new StringResources();

			_keyboard_press = false;
			_styles = styles;
			popupMenu1 = new ContextMenu();
			popupMenu1.MenuItems.Add(IDM_RESET, new MenuItem(rm.GetString("IDS_PROPGRIDEX_RESET")));
			popupMenu1.Popup+=new EventHandler(MyContextMenuPopup);
			popupMenu1.MenuItems[0].Click +=new EventHandler(MyContextMenuItemClick);
			this.ContextMenu = popupMenu1;
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			_keyboard_press=false;
			if(keyData==Keys.Apps)
			{
				_keyboard_press = true;
			}
			return base.ProcessCmdKey (ref msg, keyData);
		}

		private void MyContextMenuPopup(object sender, EventArgs e)
		{
			bool disableReset = false;
			bool showContext =false;

			// When opened by mouse, Reset is offered only if the cursor lies inside the view
			// rectangle, which excludes the scroll bars.
			if(!_keyboard_press)
			{
				Rectangle propertyGridViewRectangle = GetPropertyGridViewRectangle();
				Point cpt = System.Windows.Forms.Cursor.Position;
				cpt = this.PointToClient(cpt);
				if(propertyGridViewRectangle.Contains(cpt))
				{
                    showContext = true;
				}
			}

			if(showContext || _keyboard_press)
			{
				GridItem curSelect = this.SelectedGridItem;
				// Category rows and other non-property items leave Reset disabled.
				if(curSelect != null && curSelect.GridItemType==GridItemType.Property)
				{
					disableReset = true;
				}
			}
			// disableReset is true exactly when Reset should be usable, so it is assigned to
			// Enabled unchanged.
			popupMenu1.MenuItems[0].Enabled = disableReset;
			_keyboard_press = false;
		}	

		private void MyContextMenuItemClick(object sender, EventArgs e)
		{
			GridItem gi = this.SelectedGridItem;
			if(gi != null && gi.GridItemType == GridItemType.Property)
			{
				PropertyDescriptor pd = gi.PropertyDescriptor;
				if(pd != null)
				{
					object valueToReset =null;
					string propName="";
					if(pd.ComponentType == typeof(UiStyle))
					{
						valueToReset = this.SelectedObject;						
					}
					else if(pd.ComponentType == typeof(BackgroundOptions))
					{
						valueToReset = ((UiStyle)this.SelectedObject).BackOptions;
					}
					else if( pd.ComponentType == typeof(GradientOptions))
					{
						valueToReset = ((UiStyle)this.SelectedObject).BackOptions.GradientOptions;
					}
					else if(pd.ComponentType == typeof(BorderInfo))
					{
						// Several UiStyle properties share the BorderInfo type, so the parent
						// row's property name picks which instance owns the field. An unmatched
						// name leaves valueToReset null.
						propName = gi.Parent.PropertyDescriptor.Name;
						switch(propName)
						{
							case "Border":
								valueToReset = ((UiStyle)this.SelectedObject).Border;
							break;
							case "BorderLeft":
								valueToReset = ((UiStyle)this.SelectedObject).BorderLeft;
							break;
							case "BorderTop":
								valueToReset = ((UiStyle)this.SelectedObject).BorderTop;
							break;
							case "BorderRight":
								valueToReset = ((UiStyle)this.SelectedObject).BorderRight;
							break;
							case "BorderBottom":
								valueToReset = ((UiStyle)this.SelectedObject).BorderBottom;
							break;
						}
					}
					else if(pd.ComponentType == typeof(MarginInfo))
					{
						propName = gi.Parent.PropertyDescriptor.Name;
						switch(propName)
						{
							case "Margin":
								valueToReset = ((UiStyle)this.SelectedObject).Margin;
							break;
							case "MarginLeft":
								valueToReset = ((UiStyle)this.SelectedObject).MarginLeft;
							break;
							case "MarginTop":
								valueToReset = ((UiStyle)this.SelectedObject).MarginTop;
							break;
							case "MarginRight":
								valueToReset = ((UiStyle)this.SelectedObject).MarginRight;
							break;
							case "MarginBottom":
								valueToReset = ((UiStyle)this.SelectedObject).MarginBottom;
							break;

						}
					}
					else if(pd.ComponentType == typeof(FontData))
					{
						valueToReset = ((UiStyle)this.SelectedObject).FontData;
					}
					else if(pd.ComponentType == typeof(FormatInfo))
					{
						valueToReset = ((UiStyle)this.SelectedObject).TextFormat;
					}

					// A null here, from an unknown owner type or an unmatched parent name, skips
					// the reset and both events.
					if(valueToReset !=null)
					{
						try
						{
							// An exception from ResetValue is caught and ignored, so a failed
							// reset raises neither event.
							pd.ResetValue(valueToReset);	
							// The grid is refreshed to show the reset value before listeners are
							// told.
							this.Refresh();
                            if (pd.DisplayName == "BaseStyle")
                            {
                                CallOnBaseStyleReset();
                            }
                            else
                            {
                                CallOnPropertyReset();
                            }
						}
						catch(Exception)
						{
						}
					}
				}
			}
		}

		private Rectangle GetPropertyGridViewRectangle()
		{
			Rectangle rec = new Rectangle(0,0,0,0);
			int numCtrls = Controls.Count;
			string typeName;
			Control aCtrl;
			for(int i=0;i<numCtrls;i++)
			{
				aCtrl = this.Controls[i];
				typeName = aCtrl.GetType().ToString();
				// Only the first child whose type name contains PropertyGridView is used. If none
				// exists, the empty rectangle is returned and a mouse-opened menu never enables
				// Reset.
				if(typeName.IndexOf("PropertyGridView") >= 0) 
				{
					rec = aCtrl.DisplayRectangle;
					// The display rectangle is in the child's own coordinates, so it is converted
					// through screen coordinates into this grid's client coordinates, matching the
					// cursor point in the Popup handler.
					rec = aCtrl.RectangleToScreen(rec);
					rec = this.RectangleToClient(rec);

					int numChildCtrls = aCtrl.Controls.Count;
					Control sCtrl;
					for(int j=0;j<numChildCtrls;j++)
					{
						sCtrl = aCtrl.Controls[j];
						typeName = sCtrl.GetType().ToString();
						if(typeName.IndexOf("VScrollBar") >= 0)
						{
							// A child whose type name contains VScrollBar narrows the area, and
							// one containing HScrollBar shortens it, so the cursor over them does
							// not count.
							rec.Width -= sCtrl.Width;
						}
						else if (typeName.IndexOf("HScrollBar") >= 0)
						{
							rec.Height -= sCtrl.Height;
						}
					}
					break;
				}
			}
			return rec;
		}
		#region events for Design

		[Description("Occurs when Reset method for a property was called.")]
		public event EventHandler PropertyReset
		{
			add
			{
				EVT_PropertyReset += value;
			}
			remove
			{
				EVT_PropertyReset -= value;
			}
		}
		/// <summary>
		/// Protected virtual so a subclass can react to a reset; the event is raised only when a
		/// handler is attached.
		/// </summary>
		protected virtual void OnPropertyReset(EventArgs e)
		{
			if(EVT_PropertyReset != null)
			{
				EVT_PropertyReset(this, e);
			}
		}

		private void CallOnPropertyReset()
		{
			OnPropertyReset(new EventArgs());
		}


		[Description("Occurs when Reset method for a BaseStyle property was called.")]
		public event EventHandler BaseStyleReset
		{
			add
			{
				EVT_BaseStyleReset += value;
			}
			remove
			{
				EVT_BaseStyleReset -= value;
			}
		}
		protected virtual void OnBaseStyleReset(EventArgs e)
		{
			if(EVT_BaseStyleReset != null)
			{
				EVT_BaseStyleReset(this, e);
			}
		}

		private void CallOnBaseStyleReset()
		{
			OnBaseStyleReset(new EventArgs());
		}

		#endregion //end events
	}
}
