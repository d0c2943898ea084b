/*
 * Lets the property grid edit a UiColorCombo's ColorPanels flags through a drop-down check list.
 * EditValue builds a UiListBox and fills it through SetEditorProps with the current flags, or with
 * a merged value when several combos are selected. It then blocks in DropDownControl until the
 * drop-down closes and casts the list's Value back to ColorPanels. Two ItemCheck handlers run on
 * the same list: one closes the drop-down, and the other keeps the flag mask consistent using
 * m_checkList and m_value.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.Windows.Forms.Design;
using DataDynamics.Shared;
using DataDynamics.SharpUI;
using ListBoxView=DataDynamics.SharpUI.Input.ListBoxView;
using BorderStyle = DataDynamics.Shared.BorderStyle;

namespace DataDynamics.SharpUI.Input.Design
{
    /// <summary>
    /// Drop-down editor for choosing the color panels of a UiColorCombo.
    /// </summary>
    public class UiColorComboStyleDesigner : UITypeEditor
    {
        /// <summary>
        /// Editor service from the current EditValue call; listBox1_ItemCheck needs it to close the
        /// drop-down.
        /// </summary>
        IWindowsFormsEditorService m_editorService = null;
        /// <summary>
        /// List prepared by SetEditorProps; OnItemCheck reads and rewrites its Value as a bit mask.
        /// </summary>
        UiListBox m_checkList = null;	
        /// <summary>
        /// Mask saved when the fourth item is checked, so that unchecking it can bring back the
        /// earlier choice.
        /// </summary>
        int m_value = 0;

        /// <summary>
        /// Adds the four panel items, each carrying its enum value as an int, and subscribes
        /// OnItemCheck. Value is assigned only after the items exist, and OnItemCheck treats it as
        /// a mask tested with &amp;.
        /// </summary>
        protected virtual void SetEditorProps(ColorPanels colorPanels,UiListBox checkList)
        {
            m_checkList = checkList;     
            checkList.Size = new Size(100,56);
            checkList.Items.Clear();
            checkList.Items.Add((int)ColorPanels.Custom,"Custom");
            checkList.Items.Add((int)ColorPanels.Web,"Web");
            checkList.Items.Add((int)ColorPanels.System,"System");
            checkList.Items.Add((int)ColorPanels.HoneyComb,"HoneyComb");
            checkList.CheckOnClick = true;
            checkList.ListBoxView = ListBoxView.CheckBoxList;
            checkList.FlatStyle = UiFlatStyle.Flat;
            checkList.Styles.CheckBoxStyle.Focused.BackColor = SystemColors.Window;
            checkList.Styles.BackgroundStyle.Normal.Border.Style = BorderStyle.None;
            checkList.ItemCheck += new UiItemCheckEventHandler(OnItemCheck);
            checkList.Value = (int)colorPanels;
        }

        /// <summary>
        /// Edits the specified object's value using the editor style indicated by GetEditStyle.
        /// </summary>
        /// <param name="context">An ITypeDescriptorContext that can be used to gain additional context information.</param>
        /// <param name="provider">An IServiceProvider that this editor can use to obtain services.</param>
        /// <param name="value">The object to edit.</param>
        /// <returns>The new value of the object. If the value of the object has not changed, this should return the same object it was passed.</returns>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {	 			
            // Remembers the current FormHelper.EvaluationShown flag before forcing it to true.
            bool oldValue = FormHelper.EvaluationShown;
            FormHelper.EvaluationShown = true;			

            if ( context!=null && context.Instance != null && provider != null )
            {				
                m_editorService = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
                if ( m_editorService != null)
                {    
                    UiListBox checkList = new UiListBox();
                    // Subscribed before SetEditorProps attaches OnItemCheck, so both handlers
                    // listen to the same list's ItemCheck event.
                    checkList.ItemCheck += new UiItemCheckEventHandler(listBox1_ItemCheck);

                    if(context.Instance is UiColorCombo)
                    {
                        UiColorCombo colorCombo = (UiColorCombo)context.Instance;
                        SetEditorProps(colorCombo.ColorPanels,checkList);
                    }
                    else if(context.Instance is object[])
                    {
                        // Merges a multi-selection. The first combo's flags are kept while every
                        // later combo matches them. At the first difference the loop stops and
                        // shows Web, Custom and System together, so two combos set to Web and
                        // System give that three-flag mix. An empty array leaves Custom.
                        ColorPanels colorPanels = ColorPanels.Custom;
                        object[] colorCombos = (object[])context.Instance;
                        for(int i=colorCombos.GetLowerBound(0);i<=colorCombos.GetUpperBound(0);i++)
                        {
                            // Every element is cast to UiColorCombo, so an element of another type
                            // throws InvalidCastException here.
                            UiColorCombo colorCombo = (UiColorCombo)colorCombos[i];
                            if(i==colorCombos.GetLowerBound(0))
                            {
                                colorPanels = colorCombo.ColorPanels;
                            }
                            else
                            {
                                if(colorCombo.ColorPanels!=colorPanels)
                                {
                                    colorPanels = ColorPanels.Web | ColorPanels.Custom | ColorPanels.System;
                                    break;
                                }
                            }
                        }
                        SetEditorProps(colorPanels,checkList);
                    }
                    
                    // DropDownControl returns only after CloseDropDown or a dismissal, so the
                    // Value read next is the user's final choice.
                    m_editorService.DropDownControl(checkList);
                    return (ColorPanels)checkList.Value;
                }
            }
            // Reached only when the context, instance, provider or editor service is missing; the
            // incoming value is returned unchanged.
            FormHelper.EvaluationShown = oldValue;

            return value;            
        }

        /// <summary>
        /// Gets the editor style used by the EditValue method.
        /// </summary>
        /// <returns>A UITypeEditorEditStyle indicating the provided style of editor.</returns>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // Drop-down only when there is an instance to edit; otherwise the base UITypeEditor
            // style applies.
            if(context != null && context.Instance!=null)
            {
                return UITypeEditorEditStyle.DropDown;                
            }
            return base.GetEditStyle (context);
        }

        /// <summary>
        /// Closes the drop-down on any check change, so each click finishes one edit.
        /// </summary>
        private void listBox1_ItemCheck(object sender, UiItemCheckEventArgs e)
        {			
            if (m_editorService != null)
                m_editorService.CloseDropDown();
        }

        private void OnItemCheck(object sender, UiItemCheckEventArgs e)
        {
            // Index 3 is the fourth item added in SetEditorProps, HoneyComb, which this handler
            // keeps apart from the other panels.
            if(e.Index==3)
            {
                if(e.NewValue)
                {
                    // Saves the mask as it was and then shows HoneyComb alone.
                    m_value = m_checkList.Value;
                    m_checkList.Value = (int)ColorPanels.HoneyComb;                    
                }
                else
                {
                    // Restores the saved mask without the HoneyComb bit. If nothing remains, it
                    // falls back to 7 (Custom, Web, System).
                    if((m_value & (int)ColorPanels.HoneyComb) != 0)
                    {
                        m_value = m_value- (int)ColorPanels.HoneyComb ;
                    }
                    m_checkList.Value = m_value == 0 ? 7 : m_value;                    
                }
            }
            else
            {
                // For the other items, an empty mask falls back to 7 and a set bit 8 is removed.
                // For example, a Value of 9 becomes 1.
                if(m_checkList.Value == 0)
                {
                    m_checkList.Value = 7;// Custom,Web,System
                }
                else if((m_checkList.Value & 8) != 0)
                {
                    m_checkList.Value -= 8;
                }
            }
        }
    }

}
