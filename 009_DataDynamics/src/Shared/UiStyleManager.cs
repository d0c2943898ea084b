/*
 * Fills a designer-placed style manager's collection with default styles. When the component is
 * sited, it tries to load a saved styles file from the user's application-data folder through the
 * base class's Load. On a security, access or XML error it shows the message in a message box and
 * falls back to built-in styles. The built-in set comes first from an embedded XML resource and,
 * only if that yields no styles, from twelve hand-built styles. The four root styles must sit at
 * positions 0 to 3, because the private Normal, Hot, Disabled and Focused properties fetch them by
 * position to serve as BaseStyle for the rest.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml;
using System.Reflection;
using System.Resources;
using System.IO;
using System.Security;

using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	#region UiStyleManager 

	/// <summary> 
	/// Defines the methods and properties to manage a collection of UiStyles.
	/// The <see cref="UiStyles"/> must be attached to an instance of the 
	/// <see cref="UiStyleManager"/> class before it can be used for styling the UI Interface.
	/// </summary>
	[
	ToolboxBitmap(typeof(UiStyleManager),"Resources.StyleManager.ico"),
	ToolboxItem(true),
	LocalizedDescription("DESC_STYLEMAN"),
	Designer("DataDynamics.Shared.UiStyleManagerDesigner")
	]
	public class UiStyleManager : UiStyleManagerBase
	{
		#region ctor and dtor

		public UiStyleManager()
		{
			InitStylesCollection();
		}

		~UiStyleManager()
		{
			// Passes false to mark the call as coming from the finalizer rather than from
			// Dispose().
			Dispose(false);
		}

		#endregion

		#region Methods ...

		protected override void Dispose(bool disposing)
		{
			base.Dispose (disposing);
		}

		public override ISite Site
		{
			get { return base.Site;}
			set
			{
				// Each assignment of a non-null site runs LoadDefaultStyles again; assigning null
				// leaves the styles untouched.
				base.Site = value;

				if (base.Site != null)
				{
					LoadDefaultStyles();
				}
			}
		}

		#endregion


		#region UiStyles Methods and Properties ...

		protected override bool CheckPredefinedStyles(UiStyles styles)
		{
			// Accepts any collection without inspecting it.
			return true;
		}

		/// <summary>
		/// Method to add predefined styles to the
		/// <see cref="UiStyleManagerBase.Styles">Styles</see> collection if the
		/// user developing the code does not
		/// explicitly create and use an external default.styles.xml file in the application data folder.
		/// </summary>
		protected override void AddPredefinedStyles()
		{
			/// if no file exists in default location
			/// let us add default styles into the style collection 
			/// they are basically what are used when the designer
			/// or a Ui derived control creates a vanilla instance 
			/// with no styles yet attached to it.
			ResourceManager rm = new ResourceManager("DataDynamics.Shared.Resources.DefaultStyles",Assembly.GetExecutingAssembly());	 
			if (rm != null)
			{
				// GetString returns null when the key is absent, and then no XML is loaded from
				// the resource.
				string xmlString = rm.GetString("SharpUI.Input.dll");
				if (xmlString != null)
				{
					IXMLable xml = this as IXMLable;
					// Parses the resource XML through this object's IXMLable implementation.
					xml.FromXml(xmlString);
				}
			}

			// The hand-built styles are added only when the resource produced nothing, for example
			// when the key is missing or its XML held no usable styles.
			if (this.Styles.Count == 0)
			{
				// Order matters: Normal, Hot, Disabled and Focused are added first so they land at
				// positions 0 to 3, where the Normal, Hot, Disabled and Focused properties read
				// them; each later style uses one of these as its BaseStyle.
				CreateNormalStyle();
				CreateHotStyle();
				CreateDisabledStyle();
				CreateFocusedStyle();
				CreateNormalHeadingStyle();
				CreateNormalButtonStyle();
				CreateHotHeadingStyle();
				CreateHotButtonStyle();
				CreateDisabledHeadingStyle();
				CreateDisabledButtonStyle();
				CreateFocusedHeadingStyle();
				CreateFocusedButtonStyle();
			}
		}

		private void CreateNormalStyle()
		{
			// Root style: the only one that sets font, fill, image and text-format values and
			// calls MarkAllAttributesChanged; its true and false texts come from localized
			// strings.
			UiStyle style = new UiStyle();
			
			//// Now set some style properties of interest..
			style.ForeColor			  = Color.FromKnownColor(KnownColor.ControlText);
			style.BackColor			  = Color.FromKnownColor(KnownColor.Control);
			style.ImageAlignment		  = ImageAlignment.CenterCenter;
			style.BackOptions.AlphaLevel = 255 ; 
			style.BackOptions.Style      = FillStyle.Solid;
			style.BackOptions.ImageAlignment = ImageAlignment.Stretch;
			style.FontData.Name			= "Tahoma";
			style.FontData.SizeInPoints  = 8.0f;
			style.TextFormat.Type		= FormatType.Default;
			style.TextFormat.TextAlignment  = Alignment.Default;
			style.TextFormat.TextTrimming   = StringTrimming.EllipsisCharacter;
			style.TextFormat.FalseText			= GetLocalizedText("IDS_DEF_FALSETEXT");
			style.TextFormat.TrueText			= GetLocalizedText("IDS_DEF_TRUETEXT");

			style.MarkAllAttributesChanged();

			AddStyleInternal(style, "Normal");
		}

		private void CreateHotStyle()
		{
			// Sets only the two colors and leaves the rest to its base, Normal, which must already
			// be at position 0.
			UiStyle style = new UiStyle();
			
			style.ForeColor			  = Color.FromKnownColor(KnownColor.HighlightText);
			style.BackColor			  = Color.FromKnownColor(KnownColor.Highlight);
			style.BaseStyle			  = Normal;

			AddStyleInternal(style, "Hot");
		}

		private void CreateDisabledStyle()
		{
			UiStyle style = new UiStyle();
			
			style.ForeColor			  = Color.FromKnownColor(KnownColor.ControlText);
			style.BackColor			  = Color.FromKnownColor(KnownColor.ControlLight); 
			style.BaseStyle			  = Normal;

			AddStyleInternal(style, "Disabled");
		}


		private void CreateFocusedStyle()
		{
			UiStyle style = new UiStyle();
			
			style.ForeColor			  = Color.FromKnownColor(KnownColor.HighlightText);
			style.BackColor			  = Color.FromKnownColor(KnownColor.Highlight);
			style.BaseStyle			  =  Normal;

			AddStyleInternal(style, "Focused");
		}


		private void CreateNormalHeadingStyle()
		{
			// Heading variants use a ThreeDLightOutset border of width 1, and button variants a
			// ThreeDOutset border of width 2.
			UiStyle style = new UiStyle();
			
			style.ForeColor			    = Color.FromKnownColor(KnownColor.ControlText);
			style.BackColor			    = Color.FromKnownColor(KnownColor.Control);
			style.TextFormat.TextAlignment =  Alignment.CenterCenter;
			style.Border.Style			   = BorderStyle.ThreeDLightOutset;
			style.Border.Width				   = 1; 
			style.Border.Color			   = Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			    = Normal;

			AddStyleInternal(style, "Normal.Heading");
		}

		private void CreateNormalButtonStyle()
		{
			UiStyle style = new UiStyle();
			
			style.ForeColor			    = Color.FromKnownColor(KnownColor.ControlText);
			style.BackColor			    = Color.FromKnownColor(KnownColor.Control);
			style.TextFormat.TextAlignment =  Alignment.CenterCenter;
			style.Border.Style			    = BorderStyle.ThreeDOutset;
			style.Border.Width				    = 2; 
			style.Border.Color			    = Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			    = Normal;

			AddStyleInternal(style, "Normal.Button");
		}

		private void CreateHotHeadingStyle()
		{
			// The state-specific heading and button styles set only border and alignment values
			// and take their colors from the Hot, Disabled or Focused root through BaseStyle.
			UiStyle style = new UiStyle();

			style.Border.Style		= BorderStyle.ThreeDLightOutset;
			style.Border.Width			= 1; 
			style.Border.Color		= Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			= Hot;

			AddStyleInternal(style, "Hot.Heading");
		}

		private void CreateHotButtonStyle()
		{
			UiStyle style = new UiStyle();
			
			style.TextFormat.TextAlignment =  Alignment.CenterCenter;
			style.Border.Style			    = BorderStyle.ThreeDOutset;
			style.Border.Width				    = 2; 
			style.Border.Color			    = Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			    = Hot;

			AddStyleInternal(style, "Hot.Button");
		}
 

		private void CreateDisabledHeadingStyle()
		{
			UiStyle style = new UiStyle();
			
			style.Border.Style			= BorderStyle.ThreeDLightOutset;
			style.Border.Width			= 1;
			style.Border.Color			= Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			= Disabled;

			AddStyleInternal(style, "Disabled.Heading");
		}

		private void CreateDisabledButtonStyle()
		{
			UiStyle style = new UiStyle();
			
			style.TextFormat.TextAlignment =  Alignment.CenterCenter;
			style.Border.Style			    = BorderStyle.ThreeDOutset;
			style.Border.Width				    = 2; 
			style.Border.Color			    = Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			    =  Disabled;

			AddStyleInternal(style, "Disabled.Button");
		}

		private void CreateFocusedHeadingStyle()
		{
			UiStyle style = new UiStyle();
			
			style.Border.Style			    = BorderStyle.ThreeDLightOutset;
			style.Border.Width				    = 1; 
			style.Border.Color			    = Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			    = Focused;

			AddStyleInternal(style, "Focused.Heading");
		}

		private void CreateFocusedButtonStyle()
		{
			UiStyle style = new UiStyle();
			
			style.TextFormat.TextAlignment = Alignment.CenterCenter;
			style.Border.Style			    = BorderStyle.ThreeDOutset	;
			style.Border.Width				    = 2; 
			style.Border.Color			    = Color.FromKnownColor(KnownColor.Control);
			style.BaseStyle			    = Focused;

			AddStyleInternal(style, "Focused.Button");
		}

		 
		private void LoadDefaultStyles()
		{
			// The path is the application-data folder, then two fixed subfolders, then this file
			// name, all joined with the platform's directory separator.
			string fileName		= "default.styles.xml";
			string storeAt		= "Data Dynamics" + Path.DirectorySeparatorChar + "SharpUI";
			string appData		= Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

			string path			= appData + Path.DirectorySeparatorChar + storeAt + Path.DirectorySeparatorChar + fileName;

			Stream st		= null;
			try
			{
				FileInfo fi = new FileInfo(path);
				// FileMode.Open throws FileNotFoundException, an IOException, when the file is
				// missing; that catch below does nothing, so in that case neither the file nor the
				// predefined styles are loaded here.
				st = File.Open(path,FileMode.Open);
				Load(st);
			}
			catch( SecurityException se )
			{
				StringResources rm = new StringResources();
				MessageBox.Show(se.Message,rm.GetString("IDS_STYLEMANAGERDESIGNER_TITLE"));
				// A security failure shows its message under the designer title and falls back to
				// the built-in styles.
				AddPredefinedStyles();
			}
			catch(UnauthorizedAccessException uae)
			{
				StringResources rm = new StringResources();
				MessageBox.Show(uae.Message,rm.GetString("IDS_STYLEMANAGERDESIGNER_TITLE"));
				AddPredefinedStyles();
			}
			catch(XmlException xe)
			{
				StringResources rm = new StringResources();
				string s = rm.GetString("IDS_STYLEMANAGERDESIGNER_INVALID_DEFAULT_FILE");
				// The localized template receives the parser's message as its {0} argument.
				s = String.Format(s,xe.Message);
				MessageBox.Show(s,rm.GetString("IDS_STYLEMANAGERDESIGNER_TITLE"));
				AddPredefinedStyles();
			}
			catch( System.IO.IOException )
			{
			}
			finally
			{
				// Closes the stream whether Load succeeded or threw.
				if(st != null)
				{
					st.Close();
					st = null;
				}
			}
		}

		#endregion


		#region Properties ... 
 
		private UiStyle Normal
		{
			// Returns whatever style is at index 0, which is Normal only when the built-in order
			// above was followed; with an empty collection the list access throws
			// ArgumentOutOfRangeException.
			get{ return this[0] ;}
		}

		private UiStyle Hot
		{
			get{ return this[1];}
		}

		private UiStyle Disabled
		{
			get{return this[2];}
		}
 
		private UiStyle Focused
		{
			get{return this[3];}
		}
	 
		#endregion
	}

	#endregion
}
