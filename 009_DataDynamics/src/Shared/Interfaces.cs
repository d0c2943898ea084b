using System.Collections;
using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
	/// <summary>
	/// An object that saves itself to an XML string and loads itself back from one.
	/// </summary>
	public interface IXMLable
	{
		string ToXml();
		void FromXml(string xmlString);
	}

	/// <summary>
	/// A view of styles as a tree of nodes, as the style tree control shows it.
	/// </summary>
	internal interface IuiStyleHierarchy
	{
		ICollection RootNodes { get; }
		ICollection Children(IuiStyleHierarchyNode parent);
	}

	/// <summary>
	/// One node of a style hierarchy: its text, its style and what may be done with it.
	/// </summary>
	internal interface IuiStyleHierarchyNode
	{
		string Text { get; set; }
		UiStyle Style { get; set; }
		NodeBehaviors Behavior { get; }
	}

	/// <summary>
	/// A control that takes its look from the styles of a style manager.
	/// </summary>
	public interface IuiStyleManagerClient
	{
		UiStyleManager StyleManager { get; set; }
	}
}

namespace DataDynamics.Shared.Design
{
	/// <summary>
	/// A control that edits one property of a style.
	/// </summary>
	public interface IStyleEditor
	{
		UiStyle EditedStyle { get; set; }
		StyleProperties EditedProperty { get; set; }
	}

	/// <summary>
	/// A drop-down host that an editor in it asks to close once a value is picked.
	/// </summary>
	public interface IDropDownNotify
	{
		void OnClose();
	}

	/// <summary>
	/// A drop-down list or picker that hands back the value picked in it.
	/// </summary>
	public interface IValuePicker
	{
		int EnumValue { get; }
	}
}
