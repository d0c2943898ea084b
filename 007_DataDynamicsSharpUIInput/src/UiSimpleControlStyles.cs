using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	#region UiSimpleControlStyles
	/// <summary>
	/// The styles of a control drawn from one background style, such as a button, a label or a
	/// bar code. The collection is named by the control it serves ("UiButtonStyles",
	/// "UiLabelStyles", ...), and its style by the control ("Button", "Label", ...).
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	[Description("The UiSimpleControlStyles is a collection of the styles of a control drawn with a background style.")]
	public class UiSimpleControlStyles : UiControlStylesBase, ISerializable
	{
		private string className;
		private string styleName;
		private UiControlStyle backgroundStyle;

		internal UiSimpleControlStyles(string className) : base()
		{
			this.className = className;
			Initialize();
		}

		protected UiSimpleControlStyles(SerializationInfo info, StreamingContext context) : base()
		{
			className = info.GetString("ClassName");
			Initialize();
			FromXml(info.GetString("UiSimpleControlStyles"));
		}

		private void Initialize()
		{
			styleName = className;
			if (styleName.StartsWith("Ui"))
				styleName = styleName.Substring(2);
			if (styleName.EndsWith("Styles"))
				styleName = styleName.Substring(0, styleName.Length - "Styles".Length);
			backgroundStyle = new UiControlStyle(styleName, new UiProcessStyleDefaultValues(ProcessBackground));
		}

		/// <summary>
		/// A button has a raised face that lights up while hot and pressed (focused); a label
		/// and a bar code take their back color from the control and have no border.
		/// </summary>
		private void ProcessBackground(UiStyle style, DrawState drawState)
		{
			if (styleName == "Button")
			{
				UiComboBoxStyles.ProcessUpperButtonDefaultValues(style, drawState);
			}
			else
			{
				switch (drawState)
				{
					case DrawState.Normal:
						style.ForeColor = SystemColors.ControlText;
						style.BackOptions.Style = FillStyle.Solid;
						style.Border.Style = BorderStyle.None;
						break;
					case DrawState.Disabled:
						style.ForeColor = SystemColors.GrayText;
						break;
				}
			}
			OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}

		protected override string ClassName
		{
			get { return className; }
		}

		/// <summary>
		/// Styles associated with the control.
		/// </summary>
		[Description("Styles associated with the control.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public UiControlStyle BackgroundStyle
		{
			get { return backgroundStyle; }
			set { backgroundStyle = value; }
		}

		[Browsable(false)]
		[Description("Returns the number of styles in the collection.")]
		public override int Count
		{
			get { return 1; }
		}

		public override UiControlStyle this[int index]
		{
			get
			{
				if (index != 0)
					throw new Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
				return backgroundStyle;
			}
			set
			{
				if (index != 0)
					throw new Exception(index.ToString(System.Globalization.CultureInfo.CurrentCulture) + " is out of range!");
				backgroundStyle = value;
			}
		}

		public override UiControlStyle this[string name]
		{
			get
			{
				switch (name.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						return backgroundStyle;
				}
				return null;
			}
			set
			{
				switch (name.ToLower(System.Globalization.CultureInfo.InvariantCulture))
				{
					case "background":
					case "backgroundstyle":
						backgroundStyle = value;
						break;
				}
			}
		}

		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			ConnectStyleToManager(backgroundStyle, styleManager, styleName);
		}

		protected void SerializeStyles(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("ClassName", className);
			info.AddValue("UiSimpleControlStyles", ToXml());
		}

		#region ISerializable Members
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			SerializeStyles(info, context);
		}
		#endregion
	}
	#endregion
}
