/*
 * Keeps a named, ordered collection of UiStyle objects and converts it to and from XML. Three
 * stores move in lockstep: a style list, a name list at the same positions, and a name-to-position
 * hash that removal renumbers and that follows each style's NameChanging and NameChanged events.
 * Changes raise StyleAdded, StyleRemoved, StylesCleared, StyleDisposing and StylesLoaded, each
 * gated by a flag in EnabledEvents. The XML holds every style's own XML under Items and base-style
 * links under UiStylesInheritance, resolved by name after the styles exist; binary serialization
 * and the type converter both go through this XML string.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Runtime.Serialization;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Text;
using System.Runtime.CompilerServices;
using System.Drawing.Design;
using System.Drawing;
using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	#region UiStyles		 -- public  class

	[TypeConverter(typeof(UiStylesTypeConverter))]
	[LocalizedDescription("DESC_UISTYLES")]
	[Editor(typeof(StylesUITypeEditor),typeof(UITypeEditor))]
	[Serializable]
	public class UiStyles : DisposableObject, IEnumerable,ISerializable,IXMLable
	{
		#region Initial Values
		/// <summary>
		/// Starting capacity of the style and name lists; they grow past it as needed.
		/// </summary>
		private const int	INITIAL_DATA_SIZE			= 32;
		/// <summary>
		/// Starting capacity of the name-to-position hash.
		/// </summary>
		private const int	INITIAL_NAMES_INDEX_SIZE	= 37;

		#endregion

		#region Event Handlers ...

		private UiStyleEventHandler	onStyleAdded;
		private UiStyleEventHandler	onStyleRemoved;
		private EventHandler		onStylesCleared;
		private UiStyleEventHandler	onStyleDisposing;
		private EventHandler		onStylesLoaded;

		#endregion

		#region ctor

		[LocalizedDescription("DESC_UISTYLES_CTR")]
		public UiStyles()
		{
			// All events start enabled.
			m_enabledEvents			= UiStyleEvents.All;

			// Storage must exist before any Add, Contains or Count call.
			CreateStorage();
		}

		#endregion

		#region Dispose Methods ...

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				// Disposes every style without StyleDisposing events and leaves the storage null,
				// so Count then reports 0.
				DestroyStorage();
			}

			base.Dispose (disposing);
		}

		#endregion

		#region  Data Access Methods and Properties

		[
		LocalizedDescription("DESC_UISTYLES_COUNT"),
		Browsable(false)
		]
		public int Count
		{
			// Falls back to 0 once the storage has been destroyed by Dispose.
			get{if(m_styles != null)	return m_styles.Count;	return 0;}
		}

		[LocalizedDescription("DESC_UISTYLES_CONTAINS")]
		public bool Contains(string styleName)
		{
			if(styleName == null)		return false;
			if(m_namesIndex == null)	return false;
			// Lookup is by exact key in the hash; a null name or destroyed storage answers false.
			return m_namesIndex.ContainsKey(styleName);
		}

		[LocalizedDescription("DESC_UISTYLES_ITEM1")]
		public UiStyle this[int index]
		{
			// Throws ArgumentOutOfRangeException from the list for a bad index.
			get{return GetByIndex(index);}
		}

		[LocalizedDescription("DESC_UISTYLES_ITEM2")]
		public UiStyle this[string styleName]
		{
			get
			{
				// Unknown names give null rather than throwing.
				if(!Contains(styleName))	return null;
				int i		= m_namesIndex[styleName];
				UiStyle st	= this[i];
				return st;
			}
		}

		/// <summary>
		/// Use the given styleName to place it in collection
		/// </summary>
		[LocalizedDescription("DESC_UISTYLES_ADD1")]
		public void Add(UiStyle style,string styleName)
		{
			if(style == null)					throw new ArgumentNullException();
			if(styleName == null || styleName.Length == 0)		throw new InvalidUiStyleNameException(styleName) ;
			// Names are unique: a second style under an existing name is rejected before anything
			// changes.
			if(m_namesIndex.ContainsKey(styleName))		throw new UiStyleNameExistsException(styleName) ;

			DoAdd(style,styleName);
		}


		/// <summary>
		/// Use the Style.Name to place it in collection
		/// </summary>
		[LocalizedDescription("DESC_UISTYLES_ADD2")]
		public void Add(UiStyle style)
		{
			if(style == null)					throw new ArgumentNullException();
			// The style's current Name is the key; a null or empty name is rejected by the
			// overload above.
			Add(style, style.Name);
		}

		[LocalizedDescription("DESC_UISTYLES_REMOVE")]
		public bool Remove(string styleName)
		{
			// Unknown, null or empty names return false instead of throwing.
			if(styleName == null || styleName.Length == 0 || ! m_namesIndex.ContainsKey(styleName))	
			{
				return false;
			}
			int iPos 			= m_namesIndex[styleName];
			return RemoveAt(iPos);
		}


		[LocalizedDescription("DESC_UISTYLES_REMOVEAT")]
		public bool RemoveAt(int index)
		{
			if(index < 0 || index >= Count)		throw new ArgumentOutOfRangeException() ;

			// Name and style are read before removal so their links can be undone afterwards.
			string sName		= m_namesList[index] as String;
			UiStyle stBase		= null;
			UiStyle st			= m_styles[index] as UiStyle;

			if(st != null)
			{
				stBase			= st.BaseStyle;
				// Detaching stops later renames of the removed style from touching this
				// collection's index.
				st.NameChanging		-= new UiStyleNameChangeEventHandler(this.HandleStyleNameChanging);
				st.NameChanged		-= new UiStyleNameChangeEventHandler(this.HandleStyleNameChanged);
			}

			// remove stuffs
			m_namesIndex.Remove(sName);
			// Both lists drop the entry at the same index, keeping names and styles paired by
			// position.
			m_styles.RemoveAt(index);
			m_namesList.RemoveAt(index);


			// renumber index
			int iCount			= m_namesList.Count;
			// Positions after the removed one shift down by one, so their hash entries are
			// rewritten; e.g. removing index 1 from A, B, C moves C from 2 to 1 and sets the hash
			// entry for C to 1.
			for(int i = index ; i < iCount ; i++)
			{
				string s = (string)m_namesList[i];
				if(s != null)
				{
					m_namesIndex[s] = i;
				}
			}

			iCount = m_styles.Count;
			// Styles that inherited from the removed one are re-pointed at its base; e.g. removing
			// Hot makes Hot.Heading inherit from Normal.
			for(int i = 0 ; i < iCount ; i++)
			{
				UiStyle stTmp		= m_styles[i] as UiStyle;
				if(stTmp.BaseStyle == st)		
				{
					stTmp.BaseStyle = stBase;
				}
			}

			// Listeners hear of the removal first, then StyleDisposing fires and the style is
			// disposed, so handlers still see a live object.
			RaiseStyleRemoved(st);
			NotifyDestroyStyle(st, true);

			// Reaching here always yields true; a bad index throws earlier.
			return true;
		}


		[LocalizedDescription("DESC_UISTYLES_CLEAR")]
		public void Clear()
		{
			// Destroying first disposes the old styles and raises StylesCleared only if there were
			// any; fresh empty storage follows.
			DestroyStorage();
			CreateStorage();
		}

		#endregion

		#region UiStyleEvents Support !!! ...

		[
		LocalizedDescription("DESC_UISTYLES_ENABLEDEVENTS"),
		Browsable(false)
		]
		public UiStyleEvents EnabledEvents
		{
			// Bit flags; an event fires only when all bits of its value are set here.
			get{ return m_enabledEvents;}
			set{ m_enabledEvents = value;}
		}


		#region Style Added ...

		[LocalizedDescription("DESC_UISTYLE_STYLEADDED")]
		public event UiStyleEventHandler StyleAdded
		{
			// Synchronized on an instance accessor locks the instance, so concurrent subscribe and
			// unsubscribe calls run one at a time.
			[MethodImpl(MethodImplOptions.Synchronized)]

			add
			{
				onStyleAdded	+= value;
			}

			/// now remove delegates
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				onStyleAdded	-= value;
			}
		}


		protected virtual void OnStyleAdded(UiStyleEventArgs e)
		{
			// Virtual so subclasses can intercept; the delegate is null until someone subscribes.
			if(onStyleAdded != null)		onStyleAdded(this,e);
		}


		protected void RaiseStyleAdded(UiStyle style)
		{
			// The flag is checked before building the event arguments, so a disabled event
			// allocates nothing.
			if(IsEventEnabled(UiStyleEvents.StyleAdded))
			{
				UiStyleEventArgs e = new UiStyleEventArgs(style);
				OnStyleAdded(e);
			}
		}

		#endregion

		#region Style Removed ...

		[LocalizedDescription("DESC_UISTYLE_STYLEREMOVED")]
		public event UiStyleEventHandler StyleRemoved
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				onStyleRemoved	+= value;
			}

			/// now remove delegates
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				onStyleRemoved	-= value;
			}
		}


		protected virtual void OnStyleRemoved(UiStyleEventArgs e)
		{
			if(onStyleRemoved != null)		onStyleRemoved(this,e);
		}


		protected void RaiseStyleRemoved(UiStyle style)
		{
			if(IsEventEnabled(UiStyleEvents.StyleRemoved))
			{
				UiStyleEventArgs e = new UiStyleEventArgs(style);
				OnStyleRemoved(e);
			}
		}

		#endregion

		#region Styles Cleared ...

		[LocalizedDescription("DESC_UISTYLE_STYLESCLEARED")]
		public event EventHandler	StylesCleared
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				onStylesCleared	+= value;
			}

			/// now remove delegates
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				onStylesCleared	-= value;
			}
		}


		protected virtual void OnStylesCleared(EventArgs e)
		{
			if(onStylesCleared != null)		onStylesCleared(this,e);
		}

		protected void RaiseStylesCleared()
		{
			// StylesCleared carries no style, only an empty EventArgs.
			if(IsEventEnabled(UiStyleEvents.StylesCleared))
			{
				EventArgs e = new EventArgs();
				OnStylesCleared(e);
			}
		}
		
		#endregion

		#region Style Disposing ...

		[LocalizedDescription("DESC_UISTYLE_STYLEDISPOSING")]
		public event UiStyleEventHandler StyleDisposing
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				onStyleDisposing	+= value;
			}

			/// now remove delegates
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				onStyleDisposing	-= value;
			}
		}


		protected virtual void OnStyleDisposing(UiStyleEventArgs e)
		{
			if(onStyleDisposing != null)		onStyleDisposing(this,e);
		}


		internal void RaiseStyleDisposing(UiStyle style)
		{
			// Internal rather than protected so it can be called from within the assembly;
			// NotifyDestroyStyle calls it only when fireEvent is true.
			if(IsEventEnabled(UiStyleEvents.StyleDisposing))
			{
				UiStyleEventArgs e = new UiStyleEventArgs(style);
				OnStyleDisposing(e);
			}
		}

		#endregion

		#region Styles Loaded ...

		[LocalizedDescription("DESC_UISTYLE_STYLESLOADED")]
		public event EventHandler	StylesLoaded
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				onStylesLoaded	+= value;
			}

			/// now remove delegates
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				onStylesLoaded	-= value;
			}
		}


		protected virtual void OnStylesLoaded(EventArgs e)
		{
			if(onStylesLoaded != null)		onStylesLoaded(this,e);
		}

		protected void RaiseStylesLoaded()
		{
			// FromXml raises this from a finally block, so it fires even when parsing fails.
			if(IsEventEnabled(UiStyleEvents.StylesLoaded))
			{
				EventArgs e = new EventArgs();
				OnStylesLoaded(e);
			}
		}
		
		#endregion

		#endregion

		#region Serialization / XML Methods

		protected UiStyles(SerializationInfo info, StreamingContext context) : this()
		{
			// Chaining to this() creates the storage before FromXml clears and refills it; the
			// styles travel as one XML string under the Items key.
			try
			{
				string xmlString		= info.GetString("Items");
				this.FromXml(xmlString);
			}
			catch(Exception)
			{
				throw;
			}
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			try
			{
				// Stores exactly what ToXml produces under Items, the key the deserializing
				// constructor reads.
				string s = ToXml();
				info.AddValue("Items", s); 
			}
			catch(Exception)
			{
				throw;
			}
		}

		#endregion

		#region IXmlable Support Methods ...

		#region General IXmlable Support Methods ...
		
		[LocalizedDescription("DESC_UISTYLES_TOXML")]
		public string				ToXml()
		{
			int				iCount			= this.Count;

			StringBuilder	sb				= new StringBuilder(1024);
			StringWriter	sw				= new StringWriter(sb);
			UiXmlWriter	writer			= new UiXmlWriter(sw);

			
			//Sets the format of the output produced through XmlTextWriter.
			writer.Formatting			= Formatting.None;
			// No indentation and no namespace handling, keeping the string compact.
			writer.Namespaces			= false;

			// write the outerXML tag - <UiStyles>
			writer.WriteStartElement("UiStyles");

			// write the outerXML tag - <Items> and individual
			// iterated <UiStyle Name = 'XXX'>...

			WriteStyles(writer);

			// write the outerXML tag - <UiStylesInheritance>
			WriteStylesInheritance(writer);
			


			// write the outerXML tag </UiStyles>
			writer.WriteEndElement();
			// Flushing pushes buffered output into the StringBuilder before it is read.
			writer.Flush();

			return sb.ToString();
		}
		
		[LocalizedDescription("DESC_UISTYLES_FROMXML")]
		public void				FromXml(string  xmlString)
		{
			// Loading replaces rather than merges: existing styles are disposed first.
			this.Clear();

			StringReader	sr				= new StringReader(xmlString);
			UiXmlReader	reader			= new UiXmlReader(sr);

			try
			{
				UiStyle		style		= null;
				while(reader.Read())
				{
					XmlNodeType nt		= reader.NodeType;

					if(nt == XmlNodeType.Element)
					{
						// Only element nodes are examined; the current style is passed by
						// reference so the helper can hand back the one it created.
						ReadXmlElement(reader,ref style);
					}
				}
			}
			finally
			{
				if(reader != null)
				{
					reader.Close();
				}

				// Listeners hear of the load even when the XML is malformed and the exception
				// propagates.
				RaiseStylesLoaded();
			}
		}


		private void ReadXmlElement(UiXmlReader reader,ref UiStyle currStyle)
		{
			if(reader.Name == "UiStyle")
			{
				// A UiStyle element without a Name attribute is skipped.
				string sName		= reader.GetAttribute("Name");

				if(sName != null)
				{
					currStyle		= new UiStyle();
					currStyle.Name	= sName;
					// ReadOuterXml hands the whole element to the style and moves the reader past
					// it.
					currStyle.FromXml(reader.ReadOuterXml());
					// DoAdd is called directly, so the empty-name and duplicate-name checks of Add
					// are not applied here.
					DoAdd(currStyle,currStyle.Name);
				}
			}
			else if(reader.Name == "Data")
			{}
			else if(reader.Name == "UiStyleManager")
			{}
			else if(reader.Name == "UiStyles")
			{}
			else if(reader.Name == "UiStylesInheritance")
			{
				// Links are applied after the styles they name exist, since ToXml writes this
				// section after Items.
				ProcessStylesInheritance(reader.ReadOuterXml());
			}
		}

		private void WriteStyles(UiXmlWriter writer)
		{
			int				iCount			= this.Count;

			writer.WriteStartElement("Items");

			string s;
			for(int i = 0 ; i < iCount ; i++)
			{
				UiStyle	si = this.GetByIndex(i); 
				s = si.ToXml();
				// Each style's XML is inserted raw, without escaping, so it must already be well
				// formed.
				writer.WriteRaw(s);
			}

			writer.WriteEndElement();
		}
		
		/// <summary>
		/// Each link is written as &lt;Inhrt Name='x' Base='y'/&gt;, with the names escaped for the
		/// attribute values.
		/// </summary>
		private void WriteStylesInheritance(UiXmlWriter writer)
		{
			int				iCount			= this.Count;

			writer.WriteStartElement("UiStylesInheritance");

			StringBuilder	sb				= new StringBuilder(64);

			for(int i = 0 ; i < iCount ; i++)
			{
				UiStyle	si = this.GetByIndex(i); 

				if(si.BaseStyle != null)	
				{
					#region inlined xml

					sb.Append('<');
					sb.Append("Inhrt");
					sb.Append(' ');
					sb.Append("Name");
					sb.Append("='");
					// Escape turns characters such as ' and < into entities so a name cannot break
					// the attribute quoting.
					sb.Append(System.Security.SecurityElement.Escape(si.Name));
					sb.Append('\'');

					sb.Append(' ');

					sb.Append("Base");
					sb.Append("='");
					sb.Append(System.Security.SecurityElement.Escape(si.BaseStyle.Name));
					sb.Append('\'');
					sb.Append("/>\n");

					string s = sb.ToString();
					writer.WriteRaw(s);

					// Clearing the builder after each link lets one buffer serve every iteration;
					// e.g. Hot.Heading with base Hot writes one Inhrt element followed by a
					// newline, and the next link starts from an empty builder.
					sb.Remove(0,s.Length);


					#endregion
				}
			}

			writer.WriteEndElement();
		}

		private void ProcessStylesInheritance(string xmlString)
		{
			#region Expatriate

			StringReader	sr				= new StringReader(xmlString);
			UiXmlReader	reader			= new UiXmlReader(sr);

			try
			{
				while(reader.Read())
				{
					XmlNodeType nt		= reader.NodeType;
					if(nt == XmlNodeType.Element)
					{
						string sName	= reader.GetAttribute("Name");
						string sBase	= reader.GetAttribute("Base");

						// Any element is examined, the wrapper included; a link is applied only
						// when both names are non-empty and both styles exist, and is skipped
						// silently otherwise.
						if(sName != null && sName.Length >0 && sBase != null && sBase.Length >0)
						{
							UiStyle sSt		= this[sName];

							// get its base relative
							if(sSt != null)
							{
								UiStyle sBsBase	= this[sBase];

								if(sBsBase != null)
								{
									sSt.BaseStyle	= sBsBase;
								}
							}
						}
					}
				}

			}
			finally
			{
				if(reader != null)
				{
					reader.Close();
				}
			}
			#endregion
		}

		#endregion

		#endregion


		#region Styles Methods

		IEnumerator IEnumerable.GetEnumerator()
		{
			// Enumerates the style list directly; changing the collection during a foreach makes
			// the ArrayList enumerator throw InvalidOperationException.
			return m_styles.GetEnumerator();
		}


		/// <summary>
		/// Swaps the style and name at a position and returns the old style, or null if that slot
		/// had no name; no events are raised and no name-change handlers are attached or detached.
		/// </summary>
		internal UiStyle ReplaceAt(int index, UiStyle newStyle, string newStyleName)
		{
			if(newStyle == null || newStyleName == null)		throw new ArgumentNullException();
			if(newStyleName.Length == 0)		throw new ArgumentException();

			UiStyle oldStyle	= null;
			
			// An index outside the list throws ArgumentOutOfRangeException.
			string name = m_namesList[index] as string;

			if(name != null)
			{
				m_namesIndex.Remove(name);
				
				oldStyle			= m_styles[index] as UiStyle;
				m_styles[index]	= newStyle;
				m_namesList[index]	= newStyleName;
				m_namesIndex.Add(newStyleName, index);
			}

			return oldStyle;
		}



		private void 			RenameStyle(string oldStyleName,string newStyleName)
		{
			if(oldStyleName == null || oldStyleName.Length == 0 )			return ;
			if(newStyleName == null || newStyleName.Length == 0 )			return ;
 
			// The rename is applied only if the old name is present and the new one free;
			// otherwise the index stays as it is.
			if(Contains(oldStyleName) && ! Contains(newStyleName))
			{ 
				int i = m_namesIndex[oldStyleName];
				if(i >= 0)
				{
					m_namesIndex.Remove(oldStyleName);
					m_namesIndex.Add(newStyleName, i);
					// The position does not change, so only the name list and hash are updated,
					// not the style list.
					m_namesList[i] = newStyleName;
				}
			}
		}


		private void DoAdd(UiStyle style, string styleName)
		{
			if(style == null)			throw new ArgumentNullException() ;

			// This rename happens before the collection subscribes to the style's name events, so
			// it does not pass through HandleStyleNameChanging.
			if(style.Name != styleName)		style.Name = styleName;
 
			int iStyle		= m_styles.Add(style);

			int i			= m_namesList.Add(styleName);
			// The style list's index is stored; it equals the name list's index because both
			// always grow together.
			m_namesIndex.Add(styleName, iStyle);

			// StyleAdded fires before the name-change handlers are hooked up.
			RaiseStyleAdded(style);

			style.NameChanging		+= new UiStyleNameChangeEventHandler(HandleStyleNameChanging);
			style.NameChanged		+= new UiStyleNameChangeEventHandler(HandleStyleNameChanged);
		}


		private void HandleStyleNameChanging(object sender, UiStyleNameEventArgs e)
		{
			// Cancelling keeps names unique: a style cannot take a name any entry already holds.
			if(this.Contains(e.NewName))			e.CancelNameChange = true;
		}

		private void 		    HandleStyleNameChanged(object sender, UiStyleNameEventArgs e)
		{
			// Moves the hash entry from the old to the new name once the style has accepted the
			// change.
			RenameStyle(e.OldName, e.NewName);
		}



		internal int 			IndexOfName(string styleName)
		{ 
			// -1 means absent, for a null name too.
			if(styleName == null)			return -1;
			if(m_namesIndex.ContainsKey(styleName))	return m_namesIndex[styleName];

			return -1;
		}
		 
		private  int		GetIndexOfStyle(UiStyle style)
		{
			int iCount		= Count;
			int i			= 0;
			
			// Linear search by reference, not by name; -1 when the style is not in the list.
			for(; i < iCount ; i++)
			{
				UiStyle stTmp		= m_styles[i] as UiStyle;
				if(stTmp == style)
				{
					break;
				}
			}

			if(i >= iCount)		return -1;

			return i;
		}


		private UiStyle GetByIndex(int index)
		{
			// The as-cast yields null for an entry that is not a UiStyle; a bad index throws from
			// the list.
			return m_styles[index] as UiStyle;
		}

		private void 			NotifyDestroyStyle(UiStyle style, bool fireEvent)
		{
			if(style != null)
			{
				// DestroyStorage passes false and RemoveAt passes true, so only single removals
				// announce StyleDisposing.
				if(fireEvent)
				{
					RaiseStyleDisposing(style);
				}
				// Disposed after the event so handlers can still read the style.
				style.Dispose();
			}
		}


		#endregion

		#region Data Manipulation Methods

		private void 		CreateStorage()
		{
			// Replaces all three stores with empty ones without touching old contents, which is
			// why Clear destroys them first.
			m_styles			= new ArrayList(INITIAL_DATA_SIZE);           
			m_namesList			= new ArrayList(INITIAL_DATA_SIZE);
			m_namesIndex		= new StringIntHash(INITIAL_NAMES_INDEX_SIZE);
		}


		private void 		DestroyStorage()
		{
			int iCount = 0;

			if(m_styles != null)
			{
				iCount	= m_styles.Count;
				for (int i = 0 ; i < iCount ; i ++)
				{
					UiStyle	st	= m_styles[i] as UiStyle;

					if(st != null)
					{
						// Handlers are detached before disposal so the disposed style no longer
						// calls back into this collection.
						st.NameChanging		-= new UiStyleNameChangeEventHandler(this.HandleStyleNameChanging);
						st.NameChanged		-= new UiStyleNameChangeEventHandler(this.HandleStyleNameChanged);
						
						NotifyDestroyStyle(st,false);
					}
				}
			}

			// Nulling the fields makes Count return 0 and Contains return false until
			// CreateStorage runs again.
			m_styles			= null;
			m_namesList			= null;
			m_namesIndex		= null;

			// Clearing an already empty collection raises no StylesCleared.
			if(iCount > 0)	RaiseStylesCleared();
		}

		#endregion

		#region Event Support Methods and Properties ...
		
		private bool             IsEventEnabled(UiStyleEvents eventId)
		{
			// Every bit of eventId must be set; a combined value passes only if each event in it
			// is enabled.
			if((m_enabledEvents & eventId) == eventId)
			{
				return true;
			}

			return false;
		}

		#endregion  

		// Fields
		private ArrayList			    m_styles;
		/// <summary>
		/// Name of the style at the same position in m_styles.
		/// </summary>
		private ArrayList			    m_namesList;
		/// <summary>
		/// Maps each name to its position; must be rewritten whenever positions shift.
		/// </summary>
		private StringIntHash      m_namesIndex;
		/// <summary>
		/// Bit flags read by IsEventEnabled.
		/// </summary>
		private UiStyleEvents							        m_enabledEvents;
	}

	#endregion

	#region UiStylesTypeConverter
	#region Documentation Region ...
	/// <summary>
	/// Provides a type converter to convert UiStyle objects to and from various other representations.
	/// </summary>
	#endregion
	public sealed class UiStylesTypeConverter : ExpandableObjectConverter
	{
		/// <summary>
		/// The ClassName attribute of the XML's root element (as a style collection writes it), or
		/// null when there is none.
		/// </summary>
		public static string GetClassNameFromXml(string xml)
		{
			// Null or empty input returns null without parsing.
			if (xml == null || xml.Length == 0)
				return null;
			using (System.Xml.XmlTextReader reader = new System.Xml.XmlTextReader(new System.IO.StringReader(xml)))
			{
				// DTDs are refused and no resolver is set, so no external entities are loaded.
				reader.DtdProcessing = System.Xml.DtdProcessing.Prohibit;
				reader.XmlResolver = null;
				// MoveToContent skips the declaration, comments and whitespace to reach the root
				// element, whose ClassName attribute is returned, or null if it has none.
				reader.MoveToContent();
				return reader.GetAttribute("ClassName");
			}
		}

		#region UiStylesTypeConverter Overrides

		#region Conversion from a specified type
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			if (sourceType == typeof(string)) { return true; }
			// Byte arrays hold the XML as UTF-16 text, the form ConvertTo writes.
			if (sourceType == typeof(byte[])) { return true; }

			return base.CanConvertFrom (context, sourceType);
		}
		#endregion

		#region Conversion to a specified type

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			//'Do not allow string type conversion
			if (destinationType == typeof(string)) { return false; }
			// Byte arrays are accepted here; other types go to the base converter.
			if (destinationType == typeof(byte[])) { return true; }

			return base.CanConvertTo (context, destinationType);
		}

		#endregion

		#region Expatriate to the specified type

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, Object value, Type destinationType)
		{
			object oRetval = null;
			if(destinationType == typeof(string) || destinationType == typeof(byte[]))
			{
				UiStyles styles	= value as UiStyles;

				if (destinationType == typeof(string) && styles != null)
				{
					IXMLable xml = styles as IXMLable;
					oRetval		= xml.ToXml();
					oRetval		= null;
				} 
				else if (destinationType == typeof(byte[]) && styles != null)
				{
					// The XML becomes UTF-16 little-endian bytes without a byte-order mark;
					// GetUpperBound(0) + 1 is the array length, so a 4-character string yields 8
					// bytes.
					string	sTmp				= styles.ToXml();
					char [] arTmp				= sTmp.ToCharArray();
					int		icArTmpSize			= arTmp.GetUpperBound(0) + 1;

					Encoder encCoder				= new UnicodeEncoding().GetEncoder();
					byte [] bArray				= new byte[encCoder.GetByteCount(arTmp,0,icArTmpSize,false)]; 

					encCoder.GetBytes(			arTmp,0,icArTmpSize,bArray,0,true);
					oRetval						= bArray;
				}
			} 
			else
			{
				// Types other than string and byte arrays are handled by the base converter.
				oRetval			= base.ConvertTo(context, culture, value, destinationType);
			}

			// Null when value is not a UiStyles.
			return oRetval;
		}		
		#endregion

		#region Conversion from the specified representation

		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, Object value)
		{
			object objRetVal			= null;

			// A null value, or a type other than string or byte[], returns null rather than going
			// to the base converter.
			if(value != null)
			{
				// #1 oxml
				if(value.GetType() == typeof(string))
				{
					// A new collection is filled from the XML; the cast succeeds because UiStyles
					// implements IXMLable.
					IXMLable xml	= new UiStyles() as IXMLable;

					if(xml != null)
					{
						xml.FromXml(value as string);
						objRetVal			= xml;
					}
				}

				// #2 bytes from string
				else if(value.GetType() == typeof(byte[]))
				{
					byte[] bArray		= value as byte[];
					if(bArray != null)
					{
						Decoder decDecoder	= new UnicodeEncoding().GetDecoder();
						int		iBArraySz	= bArray.GetUpperBound(0) + 1;
				
						// Decoding reverses ConvertTo: e.g. 8 bytes of UTF-16 give 4 characters,
						// which are then parsed as XML into a new collection.
						int		iSzOf		= decDecoder.GetCharCount(bArray, 0, iBArraySz);
						char [] carray		= new char[iSzOf];

						decDecoder.GetChars(bArray,0,iBArraySz,carray,0);
						UiStyles styles			= new UiStyles();

						styles.FromXml(new string(carray));
						objRetVal			= styles;
					}
				}
			}

			return objRetVal;
		}
		#endregion
		#endregion
	}

	#endregion
}
