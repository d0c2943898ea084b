using System.Collections;
using System.Drawing;
using System.Windows.Forms;

using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	/// <summary>
	/// The version of a cell's value that a cell editor hands over or takes.
	/// </summary>
	public enum ValueVersion
	{
	}
}

namespace DataDynamics.Shared.SharpGrid
{
	/// <summary>
	/// A control that edits the value of a grid cell: the grid (the host) attaches it, hands it
	/// the value and takes it back, and draws the cells it does not edit with its painter.
	/// </summary>
	public interface ICellEditor
	{
		void Dispose();
		void AttachTo(ICellEditorHost host, object initData);
		Value GetData(ValueVersion version);
		void SetData(Value data, ValueVersion version);
		ICellEditorPainter CellPainter { get; }
		Control Control { get; }
		ValueItems ValueItems { get; set; }
	}

	/// <summary>
	/// The grid that hosts a cell editor.
	/// </summary>
	public interface ICellEditorHost
	{
		ICellEditorEventsSink CellEditorEventsSink { get; }
		GDIObjectCache GDIObjectCache { get; }
		UiFlatStyle CurrentCellFlatStyle { get; }
		UiStyle CurrentCellStyle { get; }
		bool WillProcessKey(Keys keyData);
	}

	/// <summary>
	/// Takes the events a cell editor hands on to its host.
	/// </summary>
	public interface ICellEditorEventsSink
	{
		void OnCellEditorCreated();
		void OnCellEditorKeyDown(KeyEventArgs e);
		void OnCellEditorKeyPress(KeyPressEventArgs e);
		void OnCellEditorKeyUp(KeyEventArgs e);
	}

	/// <summary>
	/// Draws a cell's value the way its editor shows it.
	/// </summary>
	public interface ICellEditorPainter
	{
		void Draw(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, Rectangle rc);
		ICellEditorPaintLayout PaintLayout { get; }
	}

	/// <summary>
	/// Measures a cell's value the way its painter draws it.
	/// </summary>
	public interface ICellEditorPaintLayout
	{
		Size GetSize(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle);
		int GetWidth(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int height);
		int GetHeight(Graphics gr, Value data, object displayValue, UiStyle style, UiFlatStyle flatStyle, int width);
	}

	/// <summary>
	/// How a cell shows its value items: the item's value or its display value.
	/// </summary>
	public enum ValueItemsTranslate
	{
		Translate,
		TranslateValue
	}

	/// <summary>
	/// A stored value of a cell with the text and picture shown for it.
	/// </summary>
	public class ValueItem
	{
		private object value;
		private object displayValue;
		private Image displayPicture;

		public ValueItem(object value, object displayValue)
		{
			this.value = value;
			this.displayValue = displayValue;
		}

		public object Value
		{
			get { return value; }
			set { this.value = value; }
		}

		public object DisplayValue
		{
			get { return displayValue; }
			set { displayValue = value; }
		}

		public Image DisplayPicture
		{
			get { return displayPicture; }
			set { displayPicture = value; }
		}
	}

	/// <summary>
	/// The value items of a cell; a list that controls can bind to.
	/// </summary>
	public class ValueItemCollection : CollectionBase
	{
		public ValueItem this[int index]
		{
			get { return (ValueItem)List[index]; }
		}

		public int Add(ValueItem item)
		{
			return List.Add(item);
		}

		/// <summary>
		/// The item that stands for a stored value, or null.
		/// </summary>
		public ValueItem FromDataValue(object value)
		{
			foreach (ValueItem item in List)
			{
				if (Equals(item.Value, value))
					return item;
			}
			return null;
		}
	}

	/// <summary>
	/// The value items of a cell editor and how they are shown.
	/// </summary>
	public class ValueItems
	{
		private ValueItemCollection items = new ValueItemCollection();
		private ValueItemsTranslate translate = ValueItemsTranslate.Translate;

		public ValueItemCollection Items
		{
			get { return items; }
		}

		public ValueItemsTranslate Translate
		{
			get { return translate; }
			set { translate = value; }
		}
	}
}
