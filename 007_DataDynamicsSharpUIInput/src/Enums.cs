using System.ComponentModel;

namespace DataDynamics.SharpUI.Input
{
	#region TimeFormat
	/// <summary>
	/// Specifies the format for a UiTimePicker control.
	/// </summary>
	[Description("Specifies the format for a UiTimePicker control.")]
	public enum TimeFormat
	{
		/// <summary>
		/// The UiTimePicker control will show the full time: Hours, Minutes, Seconds.
		/// </summary>
		LongTime = 0,
		/// <summary>
		/// The UiTimePicker control will show the short time: Hours, Minutes. 
		/// </summary>
		ShortTime = 1
	}
	#endregion

	#region UiCollectionChangedAction
	/// <summary>
	/// Specifies how the list item collection changed.
	/// </summary>
	[Description("Specifies how the list item collection changed.")]
	public enum UiCollectionChangedAction
	{
		/// <summary>
		/// No ation performed in list item collection.
		/// </summary>
		None = 0,
		/// <summary>
		/// The list item was added to list item collection.
		/// </summary>
		Add = 1,
		/// <summary>
		/// The list item was removed from list item collection.
		/// </summary>
		Remove = 2,
		/// <summary>
		/// The list item collection was reloaded.
		/// </summary>
		Reset = 3,
		/// <summary>
		/// The list item collection was cleared.
		/// </summary>
		Clear = 4,
		/// <summary>
		/// A new data source was set to list item collection. 
		/// </summary>
		SetDataSource = 5
	}
	#endregion

	#region UiControlButtonEventHandler
	/// <summary>
	/// Represents the method that will handle the ButtonClick event.
	/// </summary>
	[Description("Represents the method that will handle the ButtonClick event.")]
	public delegate void UiControlButtonEventHandler(object sender, UiControlButtonEventArgs e);
	#endregion

	#region UiControlStyleEventHandler
	/// <summary>
	/// Represents the method that will handle the StyleChanged and the StyleCreated events of a UiControlStylesBase class.
	/// </summary>
	[Description("Represents the method that will handle the StyleChanged and the StyleCreated events of a UiControlStylesBase class.")]
    public delegate void UiControlStyleEventHandler(object sender, UiControlStyleEventArgs e);
	#endregion

	#region UiDrawItemEventHandler
	/// <summary>
	/// Represents the method that will handle the DrawItem event of a UiComboBox or UiListBox control.
	/// </summary>
	[Description("Represents the method that will handle the DrawItem event of a UiComboBox or UiListBox control.")]	
	public delegate void UiDrawItemEventHandler(object sender, UiDrawItemEventArgs e);
	#endregion

	#region UiItemCheckEventHandler
	/// <summary>
	/// Represents the method that will handle the ItemCheck event of a UiListBox control.
	/// </summary>
	[Description("Represents the method that will handle the ItemCheck event of a UiListBox control.")]
	public delegate void UiItemCheckEventHandler(object sender, UiItemCheckEventArgs e);
	#endregion

	#region UiListItemCollectionChangedEventHandler
	/// <summary>
	/// Represents the method that will handle the ListItemCollectionChanged event of a UiListBox control.
	/// </summary>
	[Description("Represents the method that will handle the ListItemCollectionChanged event of a UiListBox control.")]
	public delegate void UiListItemCollectionChangedEventHandler(object sender, UiListItemCollectionChangedEventArgs e);
	#endregion

	#region UiProcessStyleDefaultValues
	/// <summary>
	/// Represents the method that will handle initialization of style objects.
	/// </summary>
	[Description("Represents the method that will handle initialization of style objects.")]
	public delegate void UiProcessStyleDefaultValues(DataDynamics.Shared.UiStyle style, DrawState drawState);
	#endregion
}
