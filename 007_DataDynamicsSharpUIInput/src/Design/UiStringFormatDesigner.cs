/*
 * Offers a drop-down list of common .NET format strings as the design-time editor for the Format
 * of numeric, calculator, text and calendar controls. EditValue chooses the entries from the type
 * of the edited instance, or from the first instance when several are selected. It shows the list
 * through the editor service and returns the picked entry's value, or the incoming value when
 * nothing is picked. Picking an entry closes the drop-down at once through the selection handler,
 * which reaches the service through the m_editorService field.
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
	/// Represent formats which can be applyed to UiNumericEditBox and UiCalculatorCombo controls.
	/// </summary>
	public class UiStringFormatDesigner : UITypeEditor
	{
        /// <summary>
        /// Set parameters to current editor
        /// </summary>
        /// <param name="format">current format</param>
        /// <param name="listBox">current listbox</param>
        protected virtual void SetEditorProps (string format, UiListBox listBox)
        {
            m_listBox = listBox;
            // At 100 by 56 pixels only a few rows fit, so the vertical scroll bar carries the rest
            // of the up to fifteen entries.
            listBox.Size = new System.Drawing.Size (100, 56);
            listBox.ScrollBars = ScrollBars.Vertical;
            listBox.ListBoxView = DataDynamics.SharpUI.Input.ListBoxView.ListBox;
            listBox.FlatStyle = DataDynamics.Shared.UiFlatStyle.Flat;
            listBox.Styles.BackgroundStyle.Normal.Border.Style = DataDynamics.Shared.BorderStyle.None;
        }

		/// <summary>
		/// Edit value of UiNumericEditBox or UiCalculatorCombo
		/// </summary>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider,
			object value)
		{
			FormHelper.EvaluationShown = true;

			if ((context != null) && (context.Instance != null) && (provider != null)) 
			{
                string format = string.Empty;
				// Kept in a field so that UiListBox_SelectedIndexChanged can close the drop-down
				// when an entry is picked.
				m_editorService = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
				if (m_editorService != null)
				{
                    UiListBox uiListBox = new UiListBox ();
                    // Subscribed before the list is shown, so the user's first pick ends the edit.
                    uiListBox.SelectedIndexChanged += new System.EventHandler (UiListBox_SelectedIndexChanged);

                    // Numeric and calculator controls get numeric formats, calendar combos get
                    // date formats, and text boxes get both.
                    if (context.Instance is UiNumericEditBox)
                    {
                        UiNumericEditBox numericEditBox = (UiNumericEditBox)context.Instance;
                        format = numericEditBox.Format;
                        AddDefaultItemsToListBox (uiListBox, StringFormatKind.Numeric);
                        this.SetEditorProps (format, uiListBox);
                    }
                    else if (context.Instance is UiCalculatorCombo)
                    {
                        UiCalculatorCombo calculatorCombo = ( UiCalculatorCombo) context.Instance;
                        format = calculatorCombo.Format;
                        AddDefaultItemsToListBox (uiListBox, StringFormatKind.Numeric);
                        this.SetEditorProps (format, uiListBox);
                    }
                    else if (context.Instance is UiTextBox)
                    {
                        UiTextBox textBox = (UiTextBox) context.Instance;
                        format =  textBox.Format;
                        AddDefaultItemsToListBox (uiListBox, StringFormatKind.Text);
                        this.SetEditorProps (format, uiListBox);
                    }
                    else if (context.Instance is UiCalendarCombo)
                    {
                        UiCalendarCombo calendarCombo = ( UiCalendarCombo) context.Instance;
                        format = calendarCombo.Format;
                        AddDefaultItemsToListBox (uiListBox, StringFormatKind.Calendar);
                        this.SetEditorProps (format, uiListBox);
                    }
                   else if (context.Instance is object[])
                    {
                        object[] values = (object[]) context.Instance;
                        // Only the first selected object decides the entries; any type other than
                        // those tested falls back to the combined text list.
                        if (values[0] is UiCalendarCombo)
                        {
                            AddDefaultItemsToListBox (uiListBox, StringFormatKind.Calendar);
                        }
                        else if (values[0] is UiNumericEditBox || values[0] is UiCalculatorCombo)
                        {
                            AddDefaultItemsToListBox (uiListBox, StringFormatKind.Numeric);
                        }
                        else
                        {
                            AddDefaultItemsToListBox (uiListBox, StringFormatKind.Text);
                        }

                        // With several controls selected no single current format exists, so an
                        // empty string is passed and format stays empty; the incoming value is
                        // returned if nothing is picked.
                        this.SetEditorProps (string.Empty, uiListBox);
                    }

                    // Returns only after the drop-down closes, either by a pick or by the user
                    // dismissing it; an instance of none of the tested types gets an empty list.
                    m_editorService.DropDownControl (uiListBox);
                    // SelectedIndex -1 means nothing was picked, so the property keeps its
                    // incoming value.
                    if (uiListBox.SelectedIndex == -1)
                        return value;
                    else
                        return uiListBox.SelectedValue;
				}
			}

			FormHelper.EvaluationShown = true;
            return value;
		}

        private void UiListBox_SelectedIndexChanged (object sender, System.EventArgs e)
        {
            if (m_editorService != null)
                m_editorService.CloseDropDown ();
        }

		/// <summary>
		/// Retern current edit style
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// With an instance to edit, the grid shows a drop-down arrow; without one, the base
			// style, None, applies.
			if ((context != null) && (context.Instance != null))
				return UITypeEditorEditStyle.DropDown;
			return base.GetEditStyle(context);
		}

        private void AddDefaultItemsToListBox (UiListBox listBox, StringFormatKind formatType)
        {
            // Cleared first so that entries are not added twice to the same list.
            listBox.Items.Clear ();
            if (formatType==StringFormatKind.Text ||formatType == StringFormatKind.Numeric)
            {
                //Numeric formats
                listBox.Items.Add("c", "Currency");
                listBox.Items.Add("e", "Scientific");
                listBox.Items.Add("f", "Fixed-point");
                listBox.Items.Add("g", "General");
                listBox.Items.Add("n", "Number");
                listBox.Items.Add("p", "Percent");
                // The escaped percent sign is a literal, so the value is not multiplied by 100:
                // 12.5 gives 12.5%, while p turns 0.125 into 12.50 with a percent sign.
                listBox.Items.Add("0.##\\%", "Percent (0%)");
                listBox.Items.Add("r", "Round-trip");
                // Custom patterns: ###.00 gives 5 as 5.00, #,##0 gives 1234.5 as 1,235, and
                // 0.00E+00 gives 1234 as 1.23E+03, with separators from the current culture.
                listBox.Items.Add("###.00", "###.00");
                listBox.Items.Add("#,##0", "#,##0");
                listBox.Items.Add("0.00E+00", "0.00E+00");
            }

             // Not an else: the Text kind passes both tests and gets the numeric and date entries,
             // fifteen in all.
             if (formatType==StringFormatKind.Text ||formatType == StringFormatKind.Calendar)
            {
                //DateTime formats
                listBox.Items.Add("d", "Short date");
                listBox.Items.Add("D", "Long date");
                listBox.Items.Add("f", "Full date/time pattern (short time)");
                listBox.Items.Add("F", "Full date/time pattern (long time)");
            }
        }

        IWindowsFormsEditorService m_editorService = null;
        UiListBox m_listBox = null;
        int m_selectedIndex=0;
        private enum StringFormatKind
        {
            Numeric,
            Calendar,
            Text
        }
    }
}
