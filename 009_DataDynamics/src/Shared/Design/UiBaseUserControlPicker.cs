/*
 * Base user control shared by style pickers. It holds the style and property being edited, raises
 * StylePropertyChanged when a subclass reports a change, and then asks a parent implementing
 * IDropDownNotify to close. Subclasses call NotifyStyleChanged, which does nothing while
 * EditedStyle is null. They override OnEditedStyleChanged or SelectEnumValue to refresh themselves
 * when those inputs are set.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	//Hide this class
	[ToolboxItem(false)]
	public class UiBaseUserControlPicker : UserControl, IStyleEditor, IValuePicker
	{
		private UiStyleChangedEventHandler StylePropertyChangedEvent;
		private System.ComponentModel.Container components = null;

		public UiBaseUserControlPicker()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Common Picker Properties

		[Browsable(false)]
		public StyleProperties EditedProperty
		{
			get { return m_EditedProperty; }
			set { m_EditedProperty = value; }
		}

		[Browsable(false)]
		public UiStyle EditedStyle
		{
			get { return m_EditedStyle; }
			set 
			{ 
				// The refresh hook runs on every assignment, even when the same instance is
				// assigned again.
				m_EditedStyle = value;
				OnEditedStyleChanged(); 
			}
		}

		UiStyle m_EditedStyle;
		StyleProperties m_EditedProperty;
		protected virtual void OnEditedStyleChanged()
		{
			this.Invalidate();
		}

		#endregion

		#region Common Picker Events

		public event UiStyleChangedEventHandler StylePropertyChanged
		{
			add {StylePropertyChangedEvent += value;}
			remove {StylePropertyChangedEvent -= value;}
		}

		/// <summary>
		/// The parent is closed after the handlers run, and it is closed even when nobody
		/// subscribed.
		/// </summary>
		protected virtual void OnStylePropertyChanged(UiStyleChangedEventArgs e) 
		{
			if (StylePropertyChangedEvent != null) 
			{
				StylePropertyChangedEvent(this, e);
			}

			IDropDownNotify dd = Parent as IDropDownNotify;
			if (dd != null)
				dd.OnClose();
		}

		protected void NotifyStyleChanged()
		{
			if (EditedStyle == null) return;
			UiStyleChangedEventArgs e = new UiStyleChangedEventArgs(EditedStyle, EditedProperty);
			this.OnStylePropertyChanged(e);
		}

		#endregion
		
		#region Common Helper methods

		[Browsable(false)]
		public int EnumValue
		{
			get { return m_EnumValue; }
			set 
			{ 
				// The field is stored first, so an override of SelectEnumValue that reads
				// EnumValue sees the new value.
				m_EnumValue = value;
				this.SelectEnumValue(m_EnumValue);
			}
		}


		private int m_EnumValue;
		protected virtual void SelectEnumValue(int enumValue) {}

		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// UiBaseUserControlPicker
			// 
			this.Name = "BaseUserControlPicker";
			this.Size = new System.Drawing.Size(150, 144);
		}
		#endregion
	}
}
