/*
 * Presents a drop-down list of style names for a property grid and returns the chosen UiStyle.
 * EditValue fills one shared StyleNameListBox from the style manager of the style being edited and
 * opens it through the editor service. It then reads the name that ListBoxClick or an Enter key
 * press left in _objectResult. That name is looked up in the manager to produce the returned
 * value.
 */
namespace DataDynamics.Shared
{
	using System;

	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Windows.Forms;

	using System.Windows.Forms.Design;


	using DataDynamics.Shared.Design;


	/// <summary>
	/// StyleNameUITypeEditor
	/// </summary>
	public class StyleNameUITypeEditor : UITypeEditor 
	{
		/// <summary>
		/// Looked up again on each EditValue call and used by ListBoxClick to close the drop-down.
		/// </summary>
		private IWindowsFormsEditorService _editorService;
		/// <summary>
		/// Name picked by the user; it starts equal to the current name, so a dismissed drop-down
		/// looks the current style up again.
		/// </summary>
		private string _objectResult;
		private string _objectString;

		private StyleNameListBox _lbox;

		public StyleNameUITypeEditor() 
		{
			_lbox = new StyleNameListBox(this);
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// The drop-down is offered only when there is an instance to read the style manager
			// from; otherwise the base style applies.
			if (context != null && context.Instance != null)
				return UITypeEditorEditStyle.DropDown;

			return base.GetEditStyle (context);
		}

		public override bool GetPaintValueSupported(ITypeDescriptorContext context) 
		{
            return false;
		}

		public override void PaintValue(PaintValueEventArgs e)
		{
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider,object value) 
		{
			if (value != null)
				_objectString = (value as UiStyle).Name;
			else
				_objectString="";

			_objectResult = _objectString;

			if (context != null && context.Instance != null && provider != null) 
			{
				_editorService = (IWindowsFormsEditorService)provider.GetService(typeof(System.Windows.Forms.Design.IWindowsFormsEditorService));

				if (_editorService != null) 
				{
					UiStyle style = context.Instance as UiStyle;
				
					if (style != null)
					{
						_lbox.Height = 160;
						_lbox.IntegralHeight = true;
						_lbox.BorderStyle = System.Windows.Forms.BorderStyle.None;
						// The handler is removed first so the same list box never holds it twice.
						_lbox.Click -= new System.EventHandler(this.ListBoxClick);
						_lbox.Click += new System.EventHandler(this.ListBoxClick);
					
						UiStyleManagerBase manager = style.StyleManager;
					
						if (manager != null)
						{
							_lbox.Items.Clear();

							for (int i=0, nLen = manager.Styles.Count; i < nLen; i++)
							{
								UiStyle mstyle = manager.Styles[i];
								
								// The style being edited is left out, so a style cannot pick
								// itself.
								if (mstyle.Name != style.Name)
								{
                                    _lbox.Items.Add(mstyle.Name);
								}
							}

							// DropDownControl blocks until the drop-down closes, so _objectResult
							// is final on the next line.
							_editorService.DropDownControl(_lbox);


							//Select result
							if (_objectResult != null && _objectResult.Length > 0)
							{
								value = manager[_objectResult];
							}	
						}
					}
				}
			}
			return value;
		}

		public void ListBoxClick(object sender, EventArgs e) 
		{
			if (_lbox != null)
			{			
				// A click on empty space leaves SelectedItem null, so _objectResult becomes null
				// and EditValue returns value as passed in.
				_objectResult = _lbox.SelectedItem as string;
				_editorService.CloseDropDown();
				
				//Reinit control
				_lbox = new StyleNameListBox(this);
			}
		}

		private class StyleNameListBox : ListBox 
		{
			private StyleNameUITypeEditor _editor;

			public StyleNameListBox(StyleNameUITypeEditor editor) 
			{
				_editor = editor;
			}

			public override bool PreProcessMessage(ref System.Windows.Forms.Message msg) 
			{
				// Enter on a selected item records its name in the owning editor before normal key
				// handling runs.
				if (msg.Msg == Win32.WM_KEYDOWN && (int)msg.WParam == (int)Keys.Enter && this.SelectedItem != null) 
					_editor._objectResult  = this.SelectedItem.ToString();

				return base.PreProcessMessage (ref msg);
			}
		}
	}
}
