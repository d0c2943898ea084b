/*
 * Adds two designer verbs to UiItemsView at design time. One opens the style editor dialog and
 * reports the resulting changes through the component change service. The other runs the
 * UITypeEditor registered for the type of the Items property. The designer acts as that editor's
 * service provider and as its IWindowsFormsEditorService, showing dialogs modally. The nested
 * DesignerContext supplies the type descriptor context and wraps change notifications for Items.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing.Design;

namespace DataDynamics.SharpUI.Panels
{
    [Description("Extends design-time behavior for components that extend Control.")]
    public class UiItemsViewDesigner : ControlDesigner, IWindowsFormsEditorService, IServiceProvider
    {
        #region DesignerContext
        /// <summary>
        /// Context given to the Items editor: Instance is the designed control, PropertyDescriptor
        /// is Items, and Container comes from the component's site.
        /// </summary>
        private class DesignerContext : ITypeDescriptorContext, IServiceProvider
        {
            UiItemsViewDesigner m_designer;
            PropertyDescriptor m_propDescriptor;
            public DesignerContext(UiItemsViewDesigner designer,PropertyDescriptor propDescriptor)
            {
                m_designer = designer;
                m_propDescriptor = propDescriptor;
            }
            private IComponentChangeService ComponentChangeSvc
            {
                get { return (IComponentChangeService) GetService(typeof(IComponentChangeService)); }
            }
            public object GetService(Type serviceType)
            {
                // This binds to the designer's inherited GetService, not the explicit
                // IServiceProvider implementation below, so it does not return the designer as
                // IWindowsFormsEditorService.
                return m_designer.GetService(serviceType);
            }
            IContainer ITypeDescriptorContext.Container
            {
                get { return m_designer.Component.Site.Container; }
            }

            public object Component
            {
                get { return m_designer.Component; }
            }

            public PropertyDescriptor Descriptor
            {
                get { return m_propDescriptor; }
            }

            object ITypeDescriptorContext.Instance
            {
                get { return Component; }
            }

            PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
            {
                get { return Descriptor; }
            }

            void ITypeDescriptorContext.OnComponentChanged()
            {
                if (ComponentChangeSvc != null)
                    ComponentChangeSvc.OnComponentChanged(Component, Descriptor, null,null);
            }
            /// <summary>
            /// Returns false when a canceled checkout vetoes the change, so the editor can abandon
            /// the edit. Any other checkout failure is rethrown, and with no change service the
            /// change is allowed.
            /// </summary>
            bool ITypeDescriptorContext.OnComponentChanging()
            {
                if (ComponentChangeSvc != null)
                {
                    try
                    {
                        ComponentChangeSvc.OnComponentChanging(Component, Descriptor);
                    }
                    catch (CheckoutException e)
                    {
                        if (e == CheckoutException.Canceled)
                            return false;
                        throw e;
                    }
                }
                return true;
            }
        }
        #endregion

        #region
        DesignerVerbCollection m_verbs;

        [Description("Gets the design-time verbs supported by the component that is associated with the designer.")]
        public override DesignerVerbCollection Verbs
        {
            get 
            {
                // Built once on first access and cached, so the same two verbs are returned
                // afterwards.
                if (m_verbs == null)
                {
                    m_verbs = new DesignerVerbCollection();
                    DesignerVerb stylesVerb = new DesignerVerb("Edit Styles...",new EventHandler(OnEditStyleSheets));
                    m_verbs.Add(stylesVerb);

                    DesignerVerb itemsVerb  = new DesignerVerb("Edit Items...",new EventHandler(OnEditItems));
                    m_verbs.Add(itemsVerb);
                }
                return m_verbs;
            }
        }

        void OnEditStyleSheets(object sender, EventArgs e)
        {
            // The flag is forced true only while the editor is being constructed, and it is
            // restored before the dialog is shown.
            bool old = LicenseChecker.EvaluationShown;
            LicenseChecker.EvaluationShown = true;
            UiControlStylesEditor editor = new UiControlStylesEditor((IPanelControl)Control);
            LicenseChecker.EvaluationShown = old;
			editor.ShowDialog();
            DesignerDirtyTrack(editor.IsDirty);
        }

        void OnEditItems(object sender, EventArgs e)
        {
            UiItemsView ctrl = (UiItemsView)Control;

            // Looked up by name, so this relies on the control having a property called Items.
            PropertyDescriptor propDesciptor = TypeDescriptor.GetProperties(ctrl)["Items"];
            UITypeEditor editor = (UITypeEditor) TypeDescriptor.GetEditor(propDesciptor.PropertyType,typeof(UITypeEditor));

            // Passing this as the provider lets the editor obtain the designer as its
            // IWindowsFormsEditorService.
            editor.EditValue(
                new DesignerContext(this ,propDesciptor),this,propDesciptor.GetValue(Component));
            
        }
        /// <summary>
        /// dirty is a set of bits: 1 marks the control as changed, and 2 marks its style manager
        /// when one is assigned. For example, 3 raises both notifications, 2 with no style manager
        /// raises none, and 0 returns at once.
        /// </summary>
        void DesignerDirtyTrack(int dirty)
        {
            if (dirty == 0)
                return;

            IComponentChangeService svc = null;
            svc = GetService (typeof (IComponentChangeService))
                as IComponentChangeService;

            if (svc != null)
            {
                if ((1 & dirty) != 0)
                {
                    svc.OnComponentChanged(Control, null, null, null);
                }
                if ((2 & dirty) != 0)
                {
                    UiItemsView ctrl = (UiItemsView) Control;
                    if (ctrl.StyleManager != null)
                    {
                        svc.OnComponentChanged(ctrl.StyleManager, null, null, null);
                    }
                }
            }
        }
        #endregion

        #region IWindowsFormsEditorService Members

        /// <summary>
        /// Empty, so a drop-down requested by an editor is not shown.
        /// </summary>
        public void DropDownControl(Control control)
        {
        }
        public void CloseDropDown()
        {
        }

        /// <summary>
        /// The dialog is shown modally with no owner window passed.
        /// </summary>
        public DialogResult ShowDialog(Form dialog)
        {
            return dialog.ShowDialog();
        }

        #endregion
        #region IServiceProvider Members

        /// <summary>
        /// Only requests for IWindowsFormsEditorService return the designer; every other request
        /// goes to the component's site.
        /// </summary>
        object IServiceProvider.GetService(Type serviceType) 
        {
            if (serviceType == typeof(IWindowsFormsEditorService))
                return this;
            return ((IServiceProvider)Component.Site).GetService(serviceType);
        }
        #endregion
    }
}
