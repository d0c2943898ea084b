/*
 * Base list box for the style pickers: it holds the style and property being edited and an integer
 * value, and raises StylePropertyChanged when a pick is made. Setting EnumValue calls the
 * SelectEnumValue hook so subclasses can move the selection; NotifyStyleChanged stays silent while
 * ManualSelectionChanged is set or no style is attached.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	[ToolboxItem(false)]
	public class UiListBoxCtrl : System.Windows.Forms.ListBox, IStyleEditor, IValuePicker
	{
		public UiListBoxCtrl()
		{
			m_bManualSelectionChanged = false;
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		[Browsable(false)]
		public StyleProperties EditedProperty
		{
			get
			{
				return m_editedProperty;
			}
			set
			{
				m_editedProperty = value;
			}
		}

		[Browsable(false)]
		public UiStyle EditedStyle
		{
			get
			{
				return m_editedStyle;
			}
			set
			{
				m_editedStyle = value;
				OnEditedStyleChanged();
			}
		}

		[Browsable(false)]
		public int EnumValue
		{
			get
			{
				return m_enumValue;
			}
			set
			{
				m_enumValue = value;
				SelectEnumValue( m_enumValue );
			}
		}

		public event UiStyleChangedEventHandler StylePropertyChanged;

		protected virtual void OnStylePropertyChanged(UiStyleChangedEventArgs e)
		{
			if (StylePropertyChanged != null)
				StylePropertyChanged(this, e);
			// After listeners run, a parent that implements IDropDownNotify, such as DropDownHost,
			// is told to close, so each reported pick ends the drop-down.
			if( Parent is IDropDownNotify )
			{
				((IDropDownNotify)Parent).OnClose();
			}
		}

		protected void NotifyStyleChanged()
		{
			if(m_editedStyle != null && m_bManualSelectionChanged==false)
			{
				UiStyleChangedEventArgs e = new UiStyleChangedEventArgs( m_editedStyle, m_editedProperty );
				OnStylePropertyChanged(e);
			}
		}

		/// <summary>
		/// Delegate that UiLabelListBoxCtrl uses to draw a sample in each row; when it is null,
		/// rows are drawn without a sample.
		/// </summary>
		internal UiButtonCtrl.ItemSamplePainter samplePainter = null;

		protected override void OnPaint(PaintEventArgs pe)
		{
			base.OnPaint (pe);
		}
	
		protected virtual void OnEditedStyleChanged()
		{
			Invalidate();
		}

		/// <summary>
		/// Does nothing here; subclasses that list items override it to select the matching row.
		/// </summary>
		protected virtual void SelectEnumValue( int enumValue )
		{
		}

		protected bool ManualSelectionChanged
		{
			get
			{
				return m_bManualSelectionChanged;
			}
			set
			{
				m_bManualSelectionChanged = value;
			}
		}

		//** Members

		private StyleProperties		m_editedProperty=StyleProperties.None;
		private UiStyle				m_editedStyle=null;
		private int					m_enumValue;
		private bool				m_bManualSelectionChanged;
	}
}
