using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// A keyboard shortcut of a Command: one key, or a chord of two keys, with the Alt, Shift and
	/// Control modifiers. KeyStrokes names the keys ("S", or "K, C" for a chord); Text, when set,
	/// is shown instead of the generated display text.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class ShortcutKey
	{
		private int firstKeyCode = -1;
		private int secondKeyCode = -1;
		private bool alt;
		private bool shift;
		private bool control;
		private string text = string.Empty;

		public ShortcutKey()
		{
		}

		public ShortcutKey(string keyStrokes, string text, bool alt, bool shift, bool control)
		{
			this.KeyStrokes = keyStrokes;
			this.text = text;
			this.alt = alt;
			this.shift = shift;
			this.control = control;
		}

		[DefaultValue(false)]
		public bool Alt
		{
			get { return alt; }
			set { alt = value; }
		}

		[DefaultValue(false)]
		public bool Shift
		{
			get { return shift; }
			set { shift = value; }
		}

		[DefaultValue(false)]
		public bool Control
		{
			get { return control; }
			set { control = value; }
		}

		/// <summary>
		/// The text shown for the shortcut in menus and tooltips; empty for the generated text.
		/// </summary>
		[DefaultValue("")]
		public string Text
		{
			get { return text; }
			set { text = value; }
		}

		/// <summary>
		/// The key names, the second key of a chord after a comma.
		/// </summary>
		public string KeyStrokes
		{
			get
			{
				if (firstKeyCode == -1)
				{
					return string.Empty;
				}
				string strokes = ((Keys)firstKeyCode).ToString();
				if (secondKeyCode != -1)
				{
					strokes += ", " + ((Keys)secondKeyCode).ToString();
				}
				return strokes;
			}
			set
			{
				firstKeyCode = -1;
				secondKeyCode = -1;
				if (value == null || value.Trim().Length == 0)
				{
					return;
				}
				string[] keys = value.Split(',');
				firstKeyCode = (int)(Keys)Enum.Parse(typeof(Keys), keys[0].Trim(), true);
				if (keys.Length > 1 && keys[1].Trim().Length > 0)
				{
					secondKeyCode = (int)(Keys)Enum.Parse(typeof(Keys), keys[1].Trim(), true);
				}
			}
		}

		[Browsable(false)]
		public int FirstKeyCode
		{
			get { return firstKeyCode; }
			set { firstKeyCode = value; }
		}

		[Browsable(false)]
		public int SecondKeyCode
		{
			get { return secondKeyCode; }
			set { secondKeyCode = value; }
		}

		/// <summary>
		/// Text when set, otherwise the modifiers and keys, as "Ctrl+Shift+S" or "Ctrl+K, C";
		/// empty while no key is set.
		/// </summary>
		[Browsable(false)]
		public string DisplayText
		{
			get
			{
				if (text != null && text.Length > 0)
				{
					return text;
				}
				if (firstKeyCode == -1)
				{
					return string.Empty;
				}
				string display = string.Empty;
				if (control)
				{
					display += "Ctrl+";
				}
				if (shift)
				{
					display += "Shift+";
				}
				if (alt)
				{
					display += "Alt+";
				}
				display += KeyName(firstKeyCode);
				if (secondKeyCode != -1)
				{
					display += ", " + KeyName(secondKeyCode);
				}
				return display;
			}
		}

		private static string KeyName(int keyCode)
		{
			Keys key = (Keys)keyCode;
			if (key >= Keys.D0 && key <= Keys.D9)
			{
				return ((char)keyCode).ToString();
			}
			return key.ToString();
		}

		/// <summary>
		/// Forgets the keys, the modifiers and the text.
		/// </summary>
		public void Clear()
		{
			firstKeyCode = -1;
			secondKeyCode = -1;
			alt = false;
			shift = false;
			control = false;
			text = string.Empty;
		}

		/// <summary>
		/// True when sk presses the same keys with the same modifiers.
		/// </summary>
		internal bool LooseMatch(ShortcutKey sk)
		{
			return sk != null && firstKeyCode != -1 && firstKeyCode == sk.firstKeyCode && secondKeyCode == sk.secondKeyCode
				&& alt == sk.alt && shift == sk.shift && control == sk.control;
		}

		/// <summary>
		/// True when this is a chord whose first key, with the same modifiers, is sk's key.
		/// </summary>
		internal bool StrictMatch(ShortcutKey sk)
		{
			return sk != null && secondKeyCode != -1 && firstKeyCode == sk.firstKeyCode
				&& alt == sk.alt && shift == sk.shift && control == sk.control;
		}

		internal void LoadXml(XmlElement elm)
		{
			string strokes = string.Empty;
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "KeyStrokes", ref strokes);
			KeyStrokes = strokes;
			ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Text", ref text);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Alt", ref alt);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Shift", ref shift);
			ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Control", ref control);
		}

		internal void SaveXml(XmlElement elm)
		{
			ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "KeyStrokes", KeyStrokes);
			if (text != null && text.Length > 0)
			{
				ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Text", text);
			}
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Alt", alt);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Shift", shift);
			ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Control", control);
		}

		public override string ToString()
		{
			return DisplayText;
		}
	}

	/// <summary>
	/// The shortcuts of a Command. A change refreshes the command's tools, which show the first
	/// shortcut.
	/// </summary>
	public class ShortcutKeyCollection : CollectionBase, IDisposable
	{
		private Command owner;

		internal ShortcutKeyCollection(Command owner)
		{
			this.owner = owner;
		}

		public ShortcutKey this[int index]
		{
			get { return (ShortcutKey)List[index]; }
		}

		public int Add(ShortcutKey key)
		{
			return List.Add(key);
		}

		public void Remove(ShortcutKey key)
		{
			List.Remove(key);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			RefreshOwner();
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			RefreshOwner();
		}

		protected override void OnClearComplete()
		{
			RefreshOwner();
		}

		private void RefreshOwner()
		{
			if (owner != null)
			{
				owner.RefreshBands(false);
			}
		}

		public void Dispose()
		{
			owner = null;
			InnerList.Clear();
		}
	}
}
