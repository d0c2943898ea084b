/*
 * A type converter lets the designer write a task bar group into code as a parameterless
 * constructor call, and a typed CollectionBase holds a UiTaskBar's groups. When the collection has
 * an owner, each insert or replacement points the group's TaskBar back at it. Outside design mode,
 * inserts, replacements, removals and clears also call owner.UpdateLayout(true). Removals and
 * replacements take the departing group's hosted control out of owner.Controls.
 */
namespace DataDynamics.SharpUI.Panels;

using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;


public class UiTaskBarGroupTypeConverter : TypeConverter
{
	public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
	{
		if (destinationType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
		{
			return true;
		}

		return base.CanConvertTo(context, destinationType);
	}

	public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
	{
		if (destinationType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor) && value is UiTaskBarGroup)
		{
			var ctor = typeof (UiTaskBarGroup).GetConstructor(new Type[] {});

			if (ctor != null)
			{
				// Passing false marks the descriptor as incomplete, so the designer also
				// serializes the group's properties after the constructor call.
				return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ctor, new object[] {}, false);
			}
		}
		return base.ConvertTo(context, culture, value, destinationType);
	}

}

//class for collectionEditor
public class UiTaskBarGroupCollection : CollectionBase
{
	/// <summary>
	/// The owner is null for collections built with the public constructor. While it is null, every
	/// change hook skips back-reference and layout work.
	/// </summary>
	private UiTaskBar owner;

	internal UiTaskBarGroupCollection(UiTaskBar taskBar)
	{
		owner = taskBar;
	}

	public UiTaskBarGroupCollection()
	{
	}

	public UiTaskBarGroup this[int index]
	{


		// The element is read through as, so an element that is not a UiTaskBarGroup comes back as
		// null.
		get { return List[index] as UiTaskBarGroup; }


		set { List[index] = value; }
	}

	public int IndexOf(UiTaskBarGroup value)
	{
		return List.IndexOf(value);
	}

	public void CopyTo(UiTaskBarGroup[] values, int index)
	{
		try
		{
			((ICollection) List).CopyTo(values, index);
		}
		catch (Exception ex)
		{
			throw ex;
		}
	}


	public int Add(UiTaskBarGroup value)
	{
		return List.Add(value);
	}

	public void Insert(int index, UiTaskBarGroup value)
	{
		List.Insert(index, value);
	}

	public bool Contains(UiTaskBarGroup value)
	{
		return List.Contains(value);
	}

	public void Remove(UiTaskBarGroup value)
	{
		List.Remove(value);
	}


	internal UiTaskBar TaskBar
	{


		get { return owner; }


		// Setting the owner does not update the TaskBar of groups already in the list.
		set { owner = value; }
	}


	protected override void OnInsertComplete(int index, object value)
	{
		if (owner != null)
		{
			((UiTaskBarGroup) value).TaskBar = owner;
			// A null Site means the owner has no designer, so layout runs. In design mode, layout
			// updates are skipped.
			if (owner.Site == null || !owner.Site.DesignMode)
			{
				owner.UpdateLayout(true);
			}
		}
		base.OnInsertComplete(index, value);
	}
	protected override void OnSetComplete(int index, object oldValue, object newValue)
	{
		if (owner != null)
		{
			if (newValue is UiTaskBarGroup)
			{
				((UiTaskBarGroup) newValue).TaskBar = owner;
			}
			if (owner.Site == null || !owner.Site.DesignMode)
			{
				// The old hosted control is removed only when a different object replaced the
				// group.
				if (oldValue != newValue && oldValue is UiTaskBarGroup && ((UiTaskBarGroup) oldValue).HostedControl != null)
				{
					owner.Controls.Remove(((UiTaskBarGroup) oldValue).HostedControl);
				}
				owner.UpdateLayout(true);
			}
		}
		base.OnSetComplete(index, oldValue, newValue);
	}

	protected override void OnRemoveComplete(int index, object value)
	{
		if (owner != null)
		{
			if (owner.Site == null || !owner.Site.DesignMode)
			{
				if (value != null && value is UiTaskBarGroup && ((UiTaskBarGroup) value).HostedControl != null)
				{
					owner.Controls.Remove(((UiTaskBarGroup) value).HostedControl);
				}
				owner.UpdateLayout(true);
			}
		}
		base.OnRemoveComplete(index, value);
	}

	protected override void OnClearComplete()
	{
		if (owner != null)
		{
			if (owner.Site == null || !owner.Site.DesignMode)
			{
				// This clears every control of the owner, not only the controls hosted by groups.
				owner.Controls.Clear();
				owner.UpdateLayout(true);
			}
		}
		base.OnClearComplete();
	}

}
