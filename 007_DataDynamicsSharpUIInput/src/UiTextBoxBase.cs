/*
 * Makes a TextBox that can also act as a grid cell editor through ICellEditor. The explicit
 * ICellEditor GetData, SetData, CellPainter and Control members forward to protected internal
 * virtual members, so subclasses change editor behavior by overriding those. AttachTo stores the
 * host and its GDI cache, strips the border, resets the text and then notifies the host's event
 * sink. Key routing checks an optional IProcessKey set through SetProcessKey; with none set,
 * IsInputKey and ProcessDialogKey fall back to the TextBox defaults.
 */
namespace DataDynamics.SharpUI.Input
{
	using System;
	using System.Drawing;
	using System.Drawing.Design;
	using System.ComponentModel;
	using System.Windows.Forms;
	using DataDynamics.Shared;
	using DataDynamics.InternalClasses;
	using DataDynamics.Shared.SharpGrid;

	[Description("Implements the basic functionality required by text controls."), ToolboxBitmap(typeof(UiTextBoxBase),"ToolboxIcons.TextBox.ico"),ToolboxItem(false)]
	public class UiTextBoxBase : System.Windows.Forms.TextBox, DataDynamics.Shared.SharpGrid.ICellEditor		
	{
		private IProcessKey m_processKey;
		private GDIObjectCache m_cache;
		private ICellEditorHost m_host;

		[Description("Initializes a new instance of the UiTextBoxBase class.")]
		public UiTextBoxBase() {}

        /// <summary>
        /// Predicts the text that typing newChar would produce, without changing the control, by
        /// splicing it over the current selection. Example: with Text "abcd", SelectionStart 2 and
        /// SelectionLength 1, typing 'X' gives "ab" + "X" + "d" = "abXd".
        /// </summary>
        internal string BuildTextWithKey(char newChar)
        {
            // compute resulting text by replacing the selected text with the input character			
            string text = this.Text; // keeps the original text
            int pos = SelectionStart;

            int n = (int) newChar;

            string textBefore = text.Substring(0, pos);
            string textAfter = text.Substring(pos + this.SelectionLength);

            // Char 8 is backspace, which deletes instead of inserting.
            if(n==8) //a backspace
            {
                // With no selection and the caret past the start, the one character before the
                // caret goes: "abcd" with the caret at 2 becomes "acd". At position 0, or with a
                // selection, only the selected text is removed.
                if(pos>0 && this.SelectionLength==0)
                    text = textBefore.Substring (0, pos - 1) + textAfter;
                else
                    text = textBefore + textAfter;
            }
            else
            {
                text = textBefore + newChar.ToString(System.Globalization.CultureInfo.CurrentCulture) + textAfter;
            }

            return text;
        }

        #region Extended Members
		
        /// <summary>
        /// Hides BorderStyle from the designer, IntelliSense and serialization, while reads and
        /// writes still pass straight to the base property.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]		
		public new System.Windows.Forms.BorderStyle BorderStyle
		{
			get{return base.BorderStyle;}
			set{base.BorderStyle = value;}
		}
        

		public event EventHandler FlatStyleChanged;
		
		#endregion
		#region Overriden Members
		
		protected virtual void OnFlatStyleChanged(EventArgs e)
		{
			if (this.FlatStyleChanged!=null)
				this.FlatStyleChanged(this,e);
		}


		protected override bool IsInputKey(Keys keyData)
		{
			// Once a key processor is set, it alone decides, and the base TextBox rule is not
			// consulted.
			if (m_processKey==null) return base.IsInputKey (keyData);
			return m_processKey.IsInputKey(keyData);
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			// Ctrl+Tab in a multiline box that accepts tabs would otherwise insert a tab. This
			// branch moves focus on instead, but only when the box sits inside a container other
			// than its form.
			if (this.AcceptsTab && this.Multiline && this.Parent != null && (Control.ModifierKeys==Keys.Control))
			{
				if ((keyData & Keys.KeyCode)==Keys.Tab)
				{
					Control activeForm = FormHelper.GetParentForm(this);

					if (activeForm != null && activeForm != this.Parent)
					{
						// Focus to the next control and report processed
						FocusNextTabControl(Parent);
						return true;
					}
				}
			}

			// The key processor gets the first chance; the base handling runs only when none is
			// set or it returns false.
			bool retVal = (m_processKey!=null && m_processKey.ProcessDialogKey(keyData));

			if (retVal==false)
				retVal = base.ProcessDialogKey (keyData);
			
			return retVal;
		}

		protected override System.Windows.Forms.AccessibleObject CreateAccessibilityInstance()
		{
			return new UiControlBase.BlankAccessibleObject();
		}
		#endregion		
		#region Default ICellEditor Implementaiton
		void ICellEditor.Dispose()
		{
			
		}

		void ICellEditor.AttachTo(ICellEditorHost host, object initData)
		{}

		Value ICellEditor.GetData(ValueVersion version)
		{
			return GetData (version);
		}

		void ICellEditor.SetData(Value data, ValueVersion version)
		{
			SetData(data,version);
		}

		ICellEditorPainter ICellEditor.CellPainter
		{
			get{return this.CellPainter;}
		}

        System.Windows.Forms.Control ICellEditor.Control
        {
            get { return this.Control; }
        }

		ValueItems m_lookupData = null;
		ValueItems ICellEditor.ValueItems
		{
			get{return m_lookupData;}
			set{m_lookupData=value;}
		}
		#endregion

		/// <summary>
		/// Picks the focusable direct child of c's form that has the smallest TabIndex above c's,
		/// stopping early on a gap of 1. Example: with c at TabIndex 3 and focusable children at 7
		/// and 5, child 5 wins because 2 &lt; 4. Returns false when c or its parent is null, no
		/// form is found, or no candidate exists.
		/// </summary>
		internal static bool FocusNextTabControl(Control c)
		{
			if (c==null || c.Parent==null) return false;
	
			int tabIndex = c.TabIndex;
			Control willFocus=null;

			int space=0;

			Control form = FormHelper.GetParentForm(c);
			if (form==null) return false;
			foreach(Control x in form.Controls)
			{
				if (x.TabIndex > tabIndex)
				{
					int dt = x.TabIndex - tabIndex;
					if (x.CanFocus)
					{
						if (dt == 1)
						{
							willFocus = x;
							break;
						}
						
						// space starts at 0, so the willFocus == null test is what admits the
						// first candidate.
						if (willFocus==null || dt < space)
						{
							space = dt;
							willFocus = x;
						}
					}
				}
			}

			if (willFocus != null)
			{
				willFocus.Focus();
				return true;
			}

			return false;
		}

		#region ICellEditorServices Members

		/// <summary>
		/// Attaches to a <see cref="ICellEditorHost"/> (a grid.)
		/// </summary>
		protected internal virtual void AttachTo(ICellEditorHost host,object initData)
		{
			m_host = host;
			// host must not be null, since it is dereferenced here.
			m_cache = host.GDIObjectCache;
			
			this.BorderStyle = System.Windows.Forms.BorderStyle.None;
			base.Name = "UiTextBoxCellEditor";
			this.TabIndex = 0;
			this.Text="";
			this.AutoSize=false;

            // The host is told about the editor only after it has been set up.
            m_host.CellEditorEventsSink.OnCellEditorCreated();
		}
		/// <summary>
		/// Gets data from the concrete <see cref="ICellEditor"/>.
		/// </summary>
		/// <param name="version">The <see cref="ValueVersion"/> of the returned data.</param>
		/// <returns>The <see cref="Value"/> representing the concrete editor's data.</returns>
		protected internal virtual Value GetData(ValueVersion version)
		{
			Value data = new Value();
			// Empty text leaves V unset, so the host gets a default Value instead of "".
			if (this.Text.Length!=0)
				data.V = this.Text;
			return data;
		}
		/// <summary>
		/// Sets data on the concrete <see cref="ICellEditor"/>.
		/// </summary>
		/// <param name="data">The data being sent to the <see cref="ICellEditor"/>.</param>
		/// <param name="version">The <see cref="ValueVersion"/> of the incoming data.</param>
		protected internal virtual void SetData(Value data, ValueVersion version)
		{
			if (data.IsNull ())
			{
				this.Text = "";
				return;
			}

			this.Text = data.V.ToString();
			// Selecting everything after loading means the first keystroke replaces the whole
			// value.
			this.SelectionStart = this.Text.Length;
			this.SelectAll();
		}

		/// <summary>
		/// Gets and sets the <see cref="ICellEditorPainter"/> being hosted by the concrete <see cref="ICellEditor"/>.
		/// </summary>
		protected internal virtual ICellEditorPainter CellPainter
		{
			// This editor has no painter by default, and the setter ignores what it is given.
			get{return null;}
			set{}
		}
		/// <summary>
		/// Gets the embedded <see cref="Control"/>.
		/// </summary>
		protected internal virtual Control Control
		{
			get {return this;}
		}
		#endregion
		

        /// <summary>
        /// Returns false for keys the editor leaves to its host and true for keys it keeps. Left is
        /// left to the host only when all text is selected (empty text included) or the caret is at
        /// 0; Right only when all text is selected or the caret is at the end. Example: with "abc"
        /// and the caret at 1 without a selection, Left returns true; with the caret at 0, it
        /// returns false.
        /// </summary>
        protected virtual bool WillProcessKey(Keys keyData)
        {
            bool bDefault = true;

            switch (keyData)
            {
                case Keys.Escape:  // in case of Escape allow default processing
                case Keys.BrowserBack:
                case Keys.BrowserForward:
                    bDefault = false;
                    break;
                case Keys.PageDown:  // in case of PageDown allow default processing
                case Keys.PageUp:	// in case of PageUp allow default processing
                    bDefault = false;
                    break;
                case Keys.Left:
                    if (SelectionLength != this.Text.Length && this.SelectionStart != 0)
                        break;
                    bDefault = false;
                    break;
                case Keys.Down:  // in case of down allow default processing
                    bDefault = false;
                    break;
                case Keys.Up:  // in case of up allow default processing
                    bDefault = false;
                    break;
                case Keys.Right:
                    if (SelectionLength != this.Text.Length && this.SelectionStart != this.Text.Length)
                        break;
                    bDefault = false;
                    break;
                case Keys.Enter:
                case Keys.Tab:
                    bDefault = false;
                    break;
                default:
                    bDefault = true;
                    break;
            }

            return bDefault;
        }

        internal void SetProcessKey(IProcessKey pk)
        {
            // Replaces any earlier processor; passing null restores the base key handling.
            m_processKey = pk;
        }
    }	
}
