/*
 * Provides design-time support for a UiTaskBar. It adds verbs that open a styles dialog and the
 * Groups collection editor, and it reports changes through IComponentChangeService. It acts as its
 * own IWindowsFormsEditorService, so that editor can show its dialog. Dragging a single selected
 * control onto the client area of a group with nothing hosted makes it that group's HostedControl.
 * The grid, drag rectangle, adornments and normal child parenting are all switched off.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

using System.Windows.Forms;
using System.Windows.Forms.Design;

using System.Drawing;
using System.Drawing.Design;

namespace DataDynamics.SharpUI.Panels
{
    public class UiTaskBarDesigner : ParentControlDesigner, IWindowsFormsEditorService, IServiceProvider
    {
        #region DesignContext Type
        /// <summary>
        /// A minimal ITypeDescriptorContext handed to the Groups editor. Services come from the
        /// designer, and change notifications are raised against the designed task bar for the
        /// given property.
        /// </summary>
        private class DesignContext : ITypeDescriptorContext
        {
            private UiTaskBarDesigner designer = null;
            private PropertyDescriptor propDescriptor = null;

            public DesignContext(UiTaskBarDesigner designer, PropertyDescriptor propDescriptor)
            {
                this.designer = designer;
                this.propDescriptor = propDescriptor;
            }

            IComponentChangeService ChangeService
            {
                get
                {
                    return (IComponentChangeService)this.GetService(typeof(IComponentChangeService));
                }
            }

            public object GetService(Type serviceType)
            {
                return designer.GetService(serviceType);
            }

            IContainer ITypeDescriptorContext.Container
            {
                get
                {
                    return designer.Component.Site.Container;
                }
            }

            public object Instance
            {
                get
                {
                    return designer.Component;
                }
            }

            public PropertyDescriptor Descriptor
            {
                get
                {
                    return propDescriptor;
                }
            }

            PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
            {
                get
                {
                    return Descriptor;
                }
            }

            void ITypeDescriptorContext.OnComponentChanged()
            {
                if (ChangeService != null)
                {
                    ChangeService.OnComponentChanged(Instance, Descriptor, null, null);
                }
            }

            /// <summary>
            /// Returns false only when source control checkout is cancelled, which tells the editor
            /// to abandon the change; any other checkout failure propagates.
            /// </summary>
            bool ITypeDescriptorContext.OnComponentChanging()
            {
                if (ChangeService != null)
                {
                    try
                    {
                        ChangeService.OnComponentChanging(Instance, Descriptor);
                    }
                    catch (CheckoutException e)
                    {
                        if (e == CheckoutException.Canceled)
                        {
                            return false;
                        }
                        throw e;
                    }
                }
                return true;
            }
        }

        #endregion

        private ISelectionService m_selectionService;
        private DesignerVerbCollection m_verbs = null;

        public override System.ComponentModel.Design.DesignerVerbCollection Verbs
        {
            get
            {
                // The verbs are built once and cached, so repeated queries return the same two
                // verb instances.
                if (m_verbs == null)
                {
                    m_verbs = new DesignerVerbCollection();
                    DesignerVerb styleEditor = new DesignerVerb("Edit Styles...",
                        new System.EventHandler(styleEditor_Click));
                    m_verbs.Add(styleEditor);

                    DesignerVerb groupEditor = new DesignerVerb("Edit Groups...",
                        new System.EventHandler(groupEditor_Click));
                    m_verbs.Add(groupEditor);
                }
                return m_verbs;
            }
        }

        private void styleEditor_Click(Object sender, EventArgs e)
        {
            // The evaluation flag is saved and forced to true only while the styles dialog is
            // constructed, then restored before the dialog is shown.
            bool valCache = LicenseChecker.EvaluationShown;
            LicenseChecker.EvaluationShown = true;
            
            UiControlStylesEditor dlg = new UiControlStylesEditor((IPanelControl)Control);

            LicenseChecker.EvaluationShown = valCache;

            dlg.ShowDialog();
            // The dialog's IsDirty value is passed on and read by Changed as bit flags.
            Changed(dlg.IsDirty);
        }

        private void groupEditor_Click(Object sender, EventArgs e)
        {
            // Runs the editor registered for the Groups property type, passing a DesignContext and
            // this designer as the service provider that supplies IWindowsFormsEditorService.
            // Afterwards it calls RemoveUnusedControls, as the collection editor does in SetItems.
            PropertyDescriptor propDesc = TypeDescriptor.GetProperties(Control)["Groups"];
            UITypeEditor editor = (UITypeEditor)TypeDescriptor.GetEditor(propDesc.PropertyType,
                typeof(UITypeEditor));
            editor.EditValue(new DesignContext(this, propDesc), this,
                propDesc.GetValue(base.Component));
            ((UiTaskBar)Control).RemoveUnusedControls();
        }

        public override void Initialize(IComponent component)
        {
            base.Initialize(component);
            this.EnableDragDrop(true);
            // Cached for the drag handlers, which use it to find the single component being
            // dragged.
            this.m_selectionService = this.GetService(typeof(ISelectionService)) as ISelectionService;
        }

        protected override void OnDragDrop(DragEventArgs e)
        {
            UiTaskBar taskBar = Control as UiTaskBar;
            Point point = taskBar.PointToClient(new Point(e.X, e.Y));
            UiTaskBarGroup group = null;
            SizeMode part = taskBar.HitTest(point, ref group);
            // A drop is accepted only when exactly one component other than the bar is selected
            // and it lands in the client area of a group with no hosted control. This repeats the
            // test in OnDragOver, which shows the Copy effect while dragging.
            if ((m_selectionService != null) && (m_selectionService.SelectionCount == 1) &&
                (m_selectionService.PrimarySelection != taskBar) &&
                (part == SizeMode.ClientArea) && (group.HostedControl == null))
            {
                // Wrapping the HostedControl assignment in Changing and Changed notifications
                // tells the designer host that the task bar was modified. Each notification is
                // skipped when the service is absent.
                IComponentChangeService service = this.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
                if (service != null)
                {
                    service.OnComponentChanging(taskBar, null);
                }
                group.HostedControl = m_selectionService.PrimarySelection as Control;
                if (service != null)
                {
                    service.OnComponentChanged(taskBar, null, null, null);
                }
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            UiTaskBar taskBar = Control as UiTaskBar;
            Point point = taskBar.PointToClient(new Point(e.X, e.Y));
            UiTaskBarGroup group = null;
            SizeMode part = taskBar.HitTest(point, ref group);
            if ((m_selectionService != null) && (m_selectionService.SelectionCount == 1) &&
                (m_selectionService.PrimarySelection != taskBar) &&
                (part == SizeMode.ClientArea) && (group.HostedControl == null))
            {
                e.Effect = DragDropEffects.Copy;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        void Changed(int dirty)
        {
            // Bit 1 means the task bar itself changed and bit 2 means its StyleManager changed.
            // For example, dirty = 3 notifies both, dirty = 2 notifies only the style manager if
            // one is set, and 0 returns at once.
            if (dirty == 0)
                return;

            IComponentChangeService changeService = null;
            changeService = GetService(typeof(IComponentChangeService)) as IComponentChangeService;

            if (changeService != null)
            {
                if ((dirty & 1) != 0)
                    changeService.OnComponentChanged(Control, null, null, null);

                if ((dirty & 2) != 0)
                {
                    UiTaskBar taskBar = (UiTaskBar)Control;
                    if (taskBar.StyleManager != null)
                        changeService.OnComponentChanged(taskBar.StyleManager, null, null, null);
                }
            }
        }

        #region IWindowsFormsEditorService

        public void DropDownControl(Control control)
        {
        }

        public void CloseDropDown()
        {
        }

        public DialogResult ShowDialog(Form dialog)
        {
            // Modal dialogs requested by type editors are shown directly.
            return dialog.ShowDialog();
        }

        #endregion

        #region IServiceProvider Members

        object IServiceProvider.GetService(Type serviceType)
        {
            // Answering IWindowsFormsEditorService with this designer is what lets EditValue in
            // groupEditor_Click show its dialog. All other services come from the component's
            // site.
            if (serviceType == typeof(IWindowsFormsEditorService))
            {
                return this;
            }
            return Component.Site.GetService(serviceType);
        }

        #endregion  

        #region "Remove Adorners"

        /// <summary>
        /// The grid, drag rectangle and adornment painting are switched off, and both CanParent
        /// overloads refuse everything. Controls therefore cannot be parented onto the bar the
        /// usual way; the OnDragDrop override is the way to place a control in a group.
        /// </summary>
        protected override bool DrawGrid
        {
            get
            {
                return false;
            }
            set
            {
            }
        }

        protected override bool EnableDragRect
        {
            get
            {
                return false;
            }
        }

        protected override void OnPaintAdornments(PaintEventArgs e)
        {
        }

        public override bool CanParent(System.Windows.Forms.Control control)
        {
            return false;
        }

        public override bool CanParent(System.Windows.Forms.Design.ControlDesigner controlDesigner)
        {
            return false;
        }

        #endregion
    }
}
