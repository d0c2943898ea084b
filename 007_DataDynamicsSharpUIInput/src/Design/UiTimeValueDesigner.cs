/*
 * Edits the time of a UiTimePicker at design time in a drop-down TimeValueSliderPanel. EditValue
 * seeds the panel from the picker's Value through the overridable SetEditorProps and shows the
 * panel through the editor service. When the drop-down closes, it returns the panel's Time,
 * whether or not any slider moved.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using DataDynamics.SharpUI.Input;

namespace DataDynamics.SharpUI.Input.Design
{
	/// <summary>
	/// Drop-down editor for the time value of UiTimePicker.
	/// </summary>
	public class UiTimeValueDesigner : UITypeEditor
	{
		/// <summary>
		/// Set parameters to current editor
		/// </summary>
		/// <param name="time">current time</param>
		/// <param name="slider">current slider panel</param>
		protected virtual void SetEditorProps (DateTime time, Control slider)
		{
			TimeValueSliderPanel customSlider= (TimeValueSliderPanel) slider;
			// Setting Time moves all three sliders; the time the panel returns keeps this value's
			// date and milliseconds.
			customSlider.Time=time;
		}

		/// <summary>
		/// Edit value of UiTimePicker
		/// </summary>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider,
			object value)
		{
            bool oldValue=FormHelper.EvaluationShown;
			FormHelper.EvaluationShown=true;

			if ((context != null) && (context.Instance != null) && (provider != null)) 
			{
				try
				{
					m_editorService = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
					if (m_editorService != null)
					{
						// When the instance is neither a UiTimePicker nor an array, the panel is
						// not seeded and returns the moment at which it was created.
						TimeValueSliderPanel customSlider= new TimeValueSliderPanel();
						customSlider.ValueChanged+=new EventHandler(customSlider_ValueChanged);
						if(context.Instance is UiTimePicker)
						{
							UiTimePicker timePicker=(UiTimePicker) context.Instance;;
							SetEditorProps(timePicker.Value,customSlider);
						}
						else if (context.Instance is object []) 
						{
							object[] values=(object []) context.Instance;
							// Each pass overwrites the panel's time, so the panel ends with the
							// time of the last picker the loop visits.
							for(int i= values.GetLowerBound(0);i<values.GetUpperBound(0);i++)
							{
								UiTimePicker timePicker=(UiTimePicker)values[i];
								SetEditorProps(timePicker.Value,customSlider);
							}
						}

						m_editorService.DropDownControl (customSlider);
						// DropDownControl returns only after the drop-down closes, so this reads
						// the final slider positions.
						return customSlider.Time;
					}
				}
				catch(Exception e )
				{
					throw e ;
				}
			}

			FormHelper.EvaluationShown=oldValue;
			return value;
		}

		/// <summary>
		/// Retern current edit style
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// Uses the drop-down style only when a component is being edited; otherwise the base
			// style applies.
			if ((context != null) && (context.Instance != null))
				return UITypeEditorEditStyle.DropDown;
			return base.GetEditStyle(context);
		}

        private void customSlider_ValueChanged(object sender, EventArgs e)
        {
        }

        IWindowsFormsEditorService m_editorService = null;
    }
}
