/*
 * Design-time support for panels. The type converter lets the Windows Forms designer write a
 * PanelButton into generated code as a call to its eleven-argument constructor. The UiPanel
 * designer places dropped controls at the top-left of the panel's display rectangle and draws the
 * snap grid only over that rectangle, so the border and caption band stay free of grid dots.
 */
namespace DataDynamics.SharpUI.Panels.Design;

using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;

using DataDynamics.SharpUI.Panels;

public sealed class ButtonConverter : ExpandableObjectConverter
{
	public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
	{
		// Answering true for InstanceDescriptor tells code serialization that a button can be
		// emitted as a constructor call rather than as separate property assignments.
		if (destinationType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor))
		{
			return true;
		}

		return base.CanConvertTo(context, destinationType);
	}

	public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
	{
		if (destinationType == null)
		{
			throw new ArgumentNullException("destinationType");
		}

		if (destinationType == typeof (System.ComponentModel.Design.Serialization.InstanceDescriptor) && value is PanelButton)
		{
			var button = (PanelButton) value;
			// The type array has to match a PanelButton constructor exactly and in order; if none
			// matches, GetConstructor returns null and conversion falls to the base converter.
			var ctor = typeof (PanelButton).GetConstructor(new Type[] {typeof (string), typeof (Font), typeof (Color), typeof (bool), typeof (string), typeof (Color), typeof (object), typeof (Image), typeof (string), typeof (int), typeof (ButtonPosition)});

			if (ctor != null)
			{
				// Argument values follow the same order as the type array above, one per
				// constructor parameter.
				return new System.ComponentModel.Design.Serialization.InstanceDescriptor(ctor, new object[] {button.Name, button.Font, button.ForeColor, button.Enabled, button.Caption, button.BackColor, button.Tag, button.Image, button.Tooltip, button.Index, button.Position});
			}
		}

		return base.ConvertTo (context, culture, value, destinationType);
	}

}

public class UiPanelDesigner : System.Windows.Forms.Design.ParentControlDesigner
{

	protected override Point DefaultControlLocation
	{
		get
		{
			var panel = (UiPanel) Control;
			return panel.DisplayRectangle.Location;
		}
	}

	protected override void OnPaintAdornments(PaintEventArgs pe)
	{
		if (DrawGrid)
		{
			var c = Control;
			var displayRectangle = c.DisplayRectangle;
			// The grid area is grown by one pixel in each dimension before drawing, so grid points
			// on the right and bottom edge of the display rectangle are included.
			displayRectangle.Width += 1;
			displayRectangle.Height += 1;
			ControlPaint.DrawGrid(pe.Graphics, displayRectangle, GridSize, c.BackColor);
		}
	}

}
