using System;
using System.Globalization;
using System.Runtime.Serialization;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing.Design;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Styles for the <see cref="UiNumericEditBox"/> control.
	/// </summary>
	[Serializable]
	[TypeConverter(typeof(UiStylesTypeConverter))]
	[Description("The UiSpinBoxStyles is a collection of styles used by the the UiNumericEditBox and the UiTimePicker.")]
	public class UiSpinBoxStyles : UiControlStylesBase, ISerializable
	{
		private UiControlStyle backgroundStyle = null;
		private UiControlStyle upperButtonStyle = null;
		private UiControlStyle lowerButtonStyle = null;

		#region Construction
		internal UiSpinBoxStyles()
		{
			CreateControlStyle();
		}

		/// <summary>
		/// Initializes a new instance of this class from serialized data.
		/// </summary>
		protected UiSpinBoxStyles(SerializationInfo info, StreamingContext context)
			: this()
		{
			try
			{
				// The same key is written by SerializeStyles, so the two names must match.
				string xmlMarkup = info.GetString("UiSpinBoxStyles");
				// The styles are created again before FromXml reads into them.
				CreateControlStyle();
				FromXml(xmlMarkup);
			}
			catch (Exception)
			{
				throw;
			}
		}

		void CreateControlStyle()
		{
			// Both buttons share the ComboButton default values and the base style name used in
			// ConnectToStyleManager.
			backgroundStyle = new UiControlStyle("Window", new UiProcessStyleDefaultValues(ProcessBackgroundStyleBorder));
			upperButtonStyle = new UiControlStyle("ComboButton", new UiProcessStyleDefaultValues(ProcessButtonStyle));
			lowerButtonStyle = new UiControlStyle("ComboButton", new UiProcessStyleDefaultValues(ProcessButtonStyle));
		}

		private void ProcessButtonStyle(UiStyle style, DrawState drawState)
		{
			// The default values come from the combo box styles, and listeners are notified for
			// each created style.
			UiComboBoxStyles.ProcessUpperButtonDefaultValues(style, drawState);
			OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}
			
		private void ProcessBackgroundStyleBorder(UiStyle style, DrawState drawState)
		{
			UiComboBoxStyles.ProcessBackgroundDefaultValues(style, drawState);
			OnStylesCreated(new UiControlStyleEventArgs(style, drawState));
		}

		#endregion

		#region Properties
		/// <summary>
		/// Control style for the control background. 
		/// Used in display mode, when the control is not being edited.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiControlStyle BackgroundStyle 
		{
			get { return backgroundStyle;	}
			set { backgroundStyle = value;	}
		}

		/// <summary>
		/// Control style for the upper spin button.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiControlStyle UpperButtonStyle
		{
			get{ return upperButtonStyle; }
			set{ upperButtonStyle = value; }
		}
		
		/// <summary>
		/// Control style for the lower spin button.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[Description("")]
		public UiControlStyle LowerButtonStyle
		{
			get{ return lowerButtonStyle; }
			set{ lowerButtonStyle = value; }
		}
		
		/// <summary>
		/// Control style by name.
		/// </summary>
		public override UiControlStyle this[string styleName]
		{
			get
			{
				// Name lookup ignores case under the invariant culture, so "BackgroundStyle" and
				// "background" map to the same style. Unknown names return null on read and are
				// ignored on write.
				switch (styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background": case "backgroundstyle":
						return backgroundStyle;

					case "upperbuttonstyle":
						return upperButtonStyle;

					case "lowerbuttonstyle":
						return lowerButtonStyle;

					default:
						return null;
				}
			}
			set
			{
				switch (styleName.ToLower(CultureInfo.InvariantCulture))
				{
					case "background": case "backgroundstyle":
						backgroundStyle = value;
						break;

					case "upperbuttonstyle":
						upperButtonStyle = value;
						break;

					case "lowerbuttonstyle":
						lowerButtonStyle = value;
						break;

					default:
						break;
				}
			}
		}

		/// <summary>
		/// Control collection count
		/// </summary>
		[Browsable(false)]
		public override int Count
		{
			// Fixed at three; must match the indexes handled by the integer indexer.
			get { return 3; }
		}

		/// <summary>
		/// Control style from control style collection.
		/// </summary>
		public override UiControlStyle this[int index] 
		{
			get
			{
				// Index order is background 0, upper button 1, lower button 2; any other index
				// throws.
				switch(index)
				{
					case 0: 
						return backgroundStyle;

					case 1:
						return upperButtonStyle;

					case 2:
						return lowerButtonStyle;

					default:
						throw new Exception(index.ToString(CultureInfo.CurrentCulture) + " is out of range!");
				}
			}
			set 
			{
				switch(index)
				{
					case 0: 
						backgroundStyle = value;
						break;

					case 1:
						upperButtonStyle = value;
						break;

					case 2:
						lowerButtonStyle = value;
						break;

					default:
						throw new Exception(index.ToString(CultureInfo.CurrentCulture) + " is out of range!");
				}
			}
		}

		/// <summary>
		/// Name of this style collection.
		/// </summary>
		protected override string ClassName
		{
			get { return "UiSpinBoxStyles"; }
		}

		#endregion

		#region MethodImpl
		/// <summary>
		/// Associates this group of control styles with the <see cref="UiStyleManager"/>.
		/// </summary>
		/// <param name="styleManager">The <see cref="UiStyleManager"/> to conncet to.</param>
		protected internal override void ConnectToStyleManager(UiStyleManager styleManager)
		{
			UiControlStylesBase.ConnectStyleToManager(backgroundStyle, styleManager, "Window");
			UiControlStylesBase.ConnectStyleToManager(upperButtonStyle, styleManager, "ComboButton");
			UiControlStylesBase.ConnectStyleToManager(lowerButtonStyle, styleManager, "ComboButton");
		}
		#endregion

		#region ISerializable Implementation
		/// <summary>
		/// Writes the styles as XML markup into the serialization info.
		/// </summary>	
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected void SerializeStyles( SerializationInfo info, StreamingContext context)
		{
			try
			{
				// The whole collection is written as one XML string under the key read back by the
				// serialization constructor.
				string xmlMarkup = ToXml();
				info.AddValue("UiSpinBoxStyles", xmlMarkup);
			}
			catch (Exception exc)
			{
				throw exc;
			}
		}

		/// <summary>
		/// ISerializable GetObjectData Implementation
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		void ISerializable.GetObjectData(
			SerializationInfo info,
			StreamingContext context )
		{
			SerializeStyles( info, context );
		}
		#endregion
	}
}
