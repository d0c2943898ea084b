/*
 * Provides accessibility, design-time editing and layout for a list bar whose groups each carry a
 * header and can host one control. UiListBarAccessible exposes the bar's groups as accessible
 * children, and each child is the group's own cached GroupAccessibleObject. UiListBarDesigner adds
 * verbs for editing styles and groups, routes mouse hits and drag-drop so one selected control can
 * be linked into a group that has none, and reports changes through IComponentChangeService.
 * UiListBarCollectionEditor and the Edit Groups verb call RemoveStaleControls after group edits.
 * UiListBarGroup.UpdateLayout computes the header, image, text, client and overall rectangles that
 * GetHitArea and the accessibility Bounds later read, so layout must run before those give useful
 * answers.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;


using System.ComponentModel;
using System.ComponentModel.Design;

using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
    /// <summary>
    /// Each member casts Owner back to UiListBar on every call; the constructor only accepts a
    /// UiListBar, so the cast is expected to succeed.
    /// </summary>
    public class UiListBarAccessible : Control.ControlAccessibleObject
    {
        public UiListBarAccessible(UiListBar listBar) : base(listBar)
        {
        }

        /// <summary>
        /// Counts every group in Groups, including those whose Visible is false; those are still
        /// children and report the Invisible state instead.
        /// </summary>
        public override int GetChildCount()
        {
            UiListBar listBar = Owner as UiListBar;
            return listBar.Groups.Count;
        }

        /// <summary>
        /// The index goes straight to the Groups indexer, so range checking is whatever that
        /// collection does.
        /// </summary>
        public override AccessibleObject GetChild(int index)
        {
            UiListBar listBar = Owner as UiListBar;
            return listBar.Groups[index].AccessibilityObject;
        }

        public override AccessibleRole Role
        {
            get {
                return AccessibleRole.Client;
            }
        }

        /// <summary>
        /// Checks run in priority order: a hidden bar reports Invisible even if it holds focus, and
        /// Focusable is reported only when the bar is visible and neither it nor any child has
        /// focus.
        /// </summary>
        public override AccessibleStates State
        { 
            get {
                UiListBar listBar = Owner as UiListBar;

                if (!listBar.Visible)
                {
                    return base.State | AccessibleStates.Invisible;
                }
                else if (listBar.ContainsFocus)
                {
                    return base.State | AccessibleStates.Focused;
                }

                return base.State | AccessibleStates.Focusable;
            }
        }

        /// <summary>
        /// Control.Bounds is in the parent's client coordinates, so the parent converts it to
        /// screen coordinates; this needs the bar to have a Parent.
        /// </summary>
        public override Rectangle Bounds
        {
            get {
                UiListBar listBar = Owner as UiListBar;
                Rectangle bounds = listBar.Parent.RectangleToScreen(listBar.Bounds);
                return bounds;
            }
        }

        /// <summary>
        /// GetFocused and GetSelected both answer with FocusedGroup, so the focused group and the
        /// selected group are always the same accessible object here; null when no group has focus.
        /// </summary>
        public override AccessibleObject GetFocused()
        {
            UiListBar listBar = Owner as UiListBar;
            if (listBar.FocusedGroup != null)
            {
                return listBar.FocusedGroup.AccessibilityObject;
            }

            return null;
        }

        public override AccessibleObject GetSelected()
        {
            UiListBar listBar = Owner as UiListBar;
            if (listBar.FocusedGroup != null)
            {
                return listBar.FocusedGroup.AccessibilityObject;
            }

            return null;
        }

        /// <summary>
        /// Accessibility hit tests arrive in screen coordinates, so the point is converted to bar
        /// client coordinates before UiListBar.HitTest fills the group through the ref argument.
        /// The area value it returns is ignored; only whether a group was found matters, and null
        /// is returned otherwise.
        /// </summary>
        public override AccessibleObject HitTest(int x, int y)
        {
            UiListBar listBar = Owner as UiListBar;
            Point pt = Point.Empty;
            pt.X = x;
            pt.Y = y;
            pt = listBar.PointToClient(pt);

            UiListBarGroup group = null;
            listBar.HitTest(pt, ref group);
            if (group != null)
            {
                return group.AccessibilityObject;
            }
            return null;
        }
    }


    /// <summary>
    /// Provides the visual design-time behavior for a UiListBar Control.
    /// </summary>
    [Description("Extends design-time behavior for components that extend Control.")]
    public class UiListBarDesigner :
        System.Windows.Forms.Design.ParentControlDesigner,
        System.Windows.Forms.Design.IWindowsFormsEditorService, IServiceProvider
    {        
        /// <summary>
        /// Cached once in Initialize; it can be null when the host offers no selection service, and
        /// every use checks for that.
        /// </summary>
        private ISelectionService _selService;
        /// <summary>
        /// Built on the first read of Verbs and reused afterward, so both verbs keep the same
        /// instances.
        /// </summary>
        private DesignerVerbCollection _verbs;

        [Description("Initializes the designer with the specified component.")]
        public override void Initialize(IComponent theComponent)
        {
            // The base call must come first: it sets Component and the site that GetService relies
            // on.
            base.Initialize(theComponent);


            // Without this the designer never receives the OnDragOver and OnDragDrop calls that
            // link controls into groups.
            EnableDragDrop(true);
            _selService = this.GetService(typeof(ISelectionService)) as ISelectionService;
        }

        [Description("Gets the design-time verbs supported by the component that is associated with the designer.")]
        public override DesignerVerbCollection Verbs
        {
            get {
                if (_verbs == null)
                {
                    _verbs = new DesignerVerbCollection();

                    DesignerVerb oStyleVerb = new 
						DesignerVerb("Edit Styles...", new EventHandler(OnEditStyle));
                    _verbs.Add(oStyleVerb);

                    DesignerVerb oListBarGroupVerb = new 
						DesignerVerb("Edit Groups...", new EventHandler(OnEditGroups));
                    _verbs.Add(oListBarGroupVerb);
                }

                return _verbs;
            }
        }       

        /// <summary>
        /// The EvaluationShown flag is forced to true only while the styles editor is constructed
        /// and is restored before the dialog opens, so later code sees its earlier value. IsDirty
        /// is a bit mask handed to ApplyChanges, which decides which change notifications to raise.
        /// </summary>
        void OnEditStyle(object sender, EventArgs e)
        {
            bool designMode = LicenseChecker.EvaluationShown;
            LicenseChecker.EvaluationShown = true;

            using (UiControlStylesEditor form = new
				UiControlStylesEditor(Control as IPanelControl))
            {
                LicenseChecker.EvaluationShown = designMode;
                form.ShowDialog();
                ApplyChanges(form.IsDirty);
            }
        }

        /// <summary>
        /// Looks up the Groups property, asks TypeDescriptor for its UITypeEditor and runs
        /// EditValue with a DesignerContext (instance = the bar, property = Groups) and this
        /// designer as service provider. EditValue's return value is discarded because the edit
        /// works on the live collection. RemoveStaleControls then runs whatever the editor did.
        /// </summary>
        void OnEditGroups(object sender, EventArgs e)
        {
            PropertyDescriptor propDesc = 
				TypeDescriptor.GetProperties(
				(UiListBar)Control)["Groups"];

            UITypeEditor editor = (UITypeEditor)
				TypeDescriptor.GetEditor(
				propDesc.PropertyType, 
				typeof(UITypeEditor));

            editor.EditValue(new DesignerContext(
				this, propDesc), 
				this, 
				propDesc.GetValue(base.Component));

            ((UiListBar)Control).RemoveStaleControls();
        }

        /// <summary>
        /// Gets a value that indicates whether the specified point is contained within the control.
        /// </summary>
        [Description("Indicates whether the specified point is within the bounds of the component.")]
        protected override bool GetHitTest(Point point)
        {
            // Design-time hit tests arrive in screen coordinates. Returning true passes the mouse
            // to the control itself; false lets the designer treat it as a selection or drag.
            UiListBar control = Control as UiListBar;
            Point clientPoint = control.PointToClient(point);

            UiListBarGroup group = null;
            ScrollDirection area = control.HitTest(clientPoint, ref group);
            // Over a group, the control receives the click only when the bar is already selected
            // in the designer and the hit group is not the expanded one (Selected means expanded),
            // so a click switches the expanded group. A click on the already expanded group goes
            // to the designer.
            if (area == ScrollDirection.Group)
            {
                if (_selService != null && _selService.GetComponentSelected(
                    base.Component) && (group != null) && !group.Selected)
                {
                    return true;
                }
                return false;
            }

            // Any other point inside the client area belongs to the designer; only points outside
            // it fall back to the base test.
            if (control.ClientRectangle.Contains(clientPoint))
            {
                return false;
            }
            
            return base.GetHitTest(point);
        }

        /// <summary>
        /// Runs the same acceptance test as OnDragOver; on success the primary selection becomes
        /// the group's hosted control, bracketed by changing and changed notifications on the bar
        /// so the designer host records the edit. A primary selection that is not a Control is
        /// assigned as null.
        /// </summary>
        protected override void OnDragDrop(DragEventArgs e)
        {
            UiListBar control = Control as UiListBar;
            Point pt = control.PointToClient(new Point(e.X, e.Y));
            UiListBarGroup group = null;
            ScrollDirection areaType = control.HitTest(pt, ref group);

            // Accepts only a single selected component that is not the bar itself, dropped on a
            // group area whose group has no hosted control; short-circuit evaluation keeps
            // group.HostedControl from being read unless HitTest reported a group area.
            if (_selService != null && _selService.SelectionCount == 1 && 
                _selService.PrimarySelection != control &&
                areaType == ScrollDirection.Group && group.HostedControl == null)
            {
                IComponentChangeService changeService = 
                    GetService(typeof(IComponentChangeService)) as IComponentChangeService;

                if (changeService != null)
                {
                    changeService.OnComponentChanging(control, null);
                }

                group.HostedControl = _selService.PrimarySelection as Control;

                if (changeService != null)
                {
                    changeService.OnComponentChanged(control, null, null, null);
                }
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        /// Mirrors OnDragDrop's test exactly, so the Link cursor appears only where a drop would
        /// actually be accepted.
        /// </summary>
        protected override void OnDragOver(DragEventArgs e)
        {
            UiListBar control = Control as UiListBar;
            Point pt = control.PointToClient(new Point(e.X, e.Y));

            UiListBarGroup group = null;
            ScrollDirection areaType = control.HitTest(pt, ref group);

            if (_selService != null && _selService.SelectionCount == 1 && 
                _selService.PrimarySelection != control &&
                areaType == ScrollDirection.Group && group.HostedControl == null)
            {
                e.Effect = DragDropEffects.Link;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }
        
        /// <summary>
        /// dirty is a bit mask: bit 1 reports the bar itself as changed, bit 2 reports its
        /// StyleManager. Example: 3 raises both notifications; 2 with no StyleManager raises
        /// nothing; 0 returns before the service lookup. Nothing is raised when the host has no
        /// IComponentChangeService.
        /// </summary>
        void ApplyChanges(int dirty)
        {
            if (dirty == 0)
            {
                return;
            }

            IComponentChangeService changeService = null;
            changeService = GetService(typeof(IComponentChangeService)) as
                IComponentChangeService;

            if (changeService != null)
            {
                //control changed
                if ((1 & dirty) != 0)
                {
                    changeService.OnComponentChanged(this.Control, null, null, null);
                }
                //style manager changed
                if ((2 & dirty) != 0)
                {
                    UiListBar listbar = (UiListBar)this.Control;
                    if (listbar.StyleManager != null)
                    {
                        changeService.OnComponentChanged(listbar.StyleManager, null, null, null);
                    }
                }
            }
        }        


        #region IWindowsFormsEditorService Members

        /// <summary>
        /// DropDownControl and CloseDropDown do nothing, so a type editor asking this service for a
        /// drop-down gets no UI; only modal dialogs are supported.
        /// </summary>
        public void DropDownControl(Control control)
        {
        }

        public void CloseDropDown()
        {
        }

        /// <summary>
        /// Shows the dialog modally with no owner window and returns its result to the calling
        /// editor.
        /// </summary>
        public DialogResult ShowDialog(Form dialog)
        {
            return dialog.ShowDialog();
        }

        #endregion

        #region IServiceProvider Members

        /// <summary>
        /// Answers IWindowsFormsEditorService with this designer and forwards every other request
        /// to the component's site, which must exist. This is the provider handed to EditValue in
        /// OnEditGroups.
        /// </summary>
        object IServiceProvider.GetService(Type serviceType)
        {
            if (serviceType == typeof(System.Windows.Forms.Design.IWindowsFormsEditorService))
            {
                return this;
            }

            return base.Component.Site.GetService(serviceType);
        }

        #endregion

        /// <summary>
        /// The grid is never drawn, and assignments are ignored.
        /// </summary>
        protected override bool DrawGrid
        {
            get {
                return false;
            }
            set {
            }
        }

        /// <summary>
        /// Turns off the rubber-band selection rectangle inside the bar.
        /// </summary>
        protected override bool EnableDragRect
        {
            get {
                return false;
            }
        }

        /// <summary>
        /// Draws no adornments, not even the base ones.
        /// </summary>
        protected override void OnPaintAdornments(PaintEventArgs e)
        {
        }

        /// <summary>
        /// Both overloads refuse normal parenting; in this designer a control is attached to a
        /// group by setting HostedControl, as OnDragDrop does.
        /// </summary>
        public override bool CanParent(Control control)
        {
            return false;
        }

        public override bool CanParent(System.Windows.Forms.Design.ControlDesigner controlDesigner)
        {
            return false;
        }

        /// <summary>
        /// Type descriptor context for the Groups collection editor: Instance is the bar and
        /// PropertyDescriptor is Groups, so change notifications from the editor name that
        /// property.
        /// </summary>
        private class DesignerContext : ITypeDescriptorContext, IServiceProvider
        {
            UiListBarDesigner _listbarDesigner;
            PropertyDescriptor _propDescriptor;

            public DesignerContext(UiListBarDesigner designer, PropertyDescriptor propDescriptor)
            {
                _listbarDesigner = designer;
                _propDescriptor = propDescriptor;
            }

            /// <summary>
            /// Fetched fresh on every access; OnComponentChanged and OnComponentChanging each look
            /// it up twice.
            /// </summary>
            private IComponentChangeService ComponentChecker
            {
                get {
                    return (IComponentChangeService)this.GetService(typeof(IComponentChangeService));
                }
            }


            /// <summary>
            /// Goes through the designer's inherited GetService, not the explicit IServiceProvider
            /// implementation above, so it does not get that implementation's special
            /// IWindowsFormsEditorService answer.
            /// </summary>
            public object GetService(Type serviceType)
            {
                return _listbarDesigner.GetService(serviceType);
            }

            /// <summary>
            /// Needs the owning component to be sited; a component with no Site fails here.
            /// </summary>
            IContainer ITypeDescriptorContext.Container
            {
                get
                {
                    return _listbarDesigner.Component.Site.Container;
                }
            }

            public object OwnerComponent
            {
                get
                {
                    return this._listbarDesigner.Component;
                }
            }

            public PropertyDescriptor DescribedProperty
            {
                get
                {
                    return this._propDescriptor;
                }
            }

            object ITypeDescriptorContext.Instance
            {
                get
                {
                    return OwnerComponent;
                }
            }

            PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
            {
                get
                {
                    return DescribedProperty;
                }
            }

            /// <summary>
            /// Reports a change to the Groups property of the bar with null old and new values;
            /// nothing happens when no change service is available.
            /// </summary>
            void ITypeDescriptorContext.OnComponentChanged()
            {
                if (ComponentChecker != null)
                {
                    ComponentChecker.OnComponentChanged(OwnerComponent, DescribedProperty, null, null) ;
                }
            }

            /// <summary>
            /// Returns false only when the change service cancels with the shared
            /// CheckoutException.Canceled instance, matched by reference; any other checkout
            /// exception is rethrown. With no change service the change is always allowed.
            /// </summary>
            bool ITypeDescriptorContext.OnComponentChanging()
            {
                if (ComponentChecker != null)
                {
                    try
                    {
                        ComponentChecker.OnComponentChanging(OwnerComponent, DescribedProperty);
                    }
                    catch (CheckoutException Ex)
                    {
                        if (Ex == CheckoutException.Canceled)
                        {
                            return false;
                        }
                        throw Ex;
                    }
                }
                return true;
            }
        }
    }


    /// <summary>
    /// Collection editor that, after the base SetItems stores the edited items, prunes controls
    /// through RemoveStaleControls when the edited value is a UiListBarGroupCollection attached to
    /// a bar; other values pass through unchanged.
    /// </summary>
    public class UiListBarCollectionEditor : CollectionEditor
    {
        public UiListBarCollectionEditor(Type type) : base(type)
        {
        }

        protected override object SetItems(object editValue, object[] value)
        {
            object items = base.SetItems(editValue, value);

            UiListBar listbar = null;
                
            if (editValue is UiListBarGroupCollection)
            {
                listbar = ((UiListBarGroupCollection)editValue).ListBar;
            }

            if (listbar != null)
            {
                listbar.RemoveStaleControls();
            }

            return items;
        }
    }


    [TypeConverter(typeof(UiListBarGroupTypeConverter))]    
    [Description("A UiGroup that can contain a Control and is associated with a UiListBar.")]
    public class UiListBarGroup : UiGroup
    {
        /// <summary>
        /// Minimum header thickness in pixels: its height in vertical layout and its width in
        /// horizontal layout. UpdateLayout grows it to fit the image or text plus content offsets.
        /// </summary>
        private const int DefaultGroupHeaderSize = 17;

        #region Members

        /// <summary>
        /// Back reference to the owning bar, set through ListBar; it is null until attached, and
        /// most members do nothing or return a default while it is null.
        /// </summary>
        private UiListBar _parent = null;
        private bool _visible = true;
        
        /// <summary>
        /// An index of -1 means no image; the Image getter range-checks each index against the
        /// current list, so an out-of-range index also means no image.
        /// </summary>
        private int _hoverLargeImageIndex = -1;
        private int _hoverSmallImageIndex = -1;
        private int _largeImageIndex = -1;
        private int _smallImageIndex = -1;
        private int _selectedSmallImageIndex = -1;
        private int _selectedLargeImageIndex = -1;

        /// <summary>
        /// Filled in by UpdateLayout in the bar's client coordinates; all stay empty until the
        /// first layout pass.
        /// </summary>
        private Rectangle _bounds = Rectangle.Empty;
        private Rectangle _headerBounds = Rectangle.Empty;
        private Rectangle _textBounds = Rectangle.Empty;
        private Rectangle _clientBounds = Rectangle.Empty;
        private Rectangle _imageBounds = Rectangle.Empty;
        
        private string _tooltipText = null;

        /// <summary>
        /// Created on first request by AccessibilityObject and then reused.
        /// </summary>
        private AccessibleObject _accessibility = null;
        #endregion

        #region ctor

        /// <summary>
        /// Creates a new instance of a UiListBarGroup.
        /// </summary>
        [Description("Creates a new instance of a UiListBarGroup.")]
        public UiListBarGroup()
        {
        }

        #endregion        

        /// <summary>
        /// Setting the bar updates both the private back reference and the inherited UiGroup
        /// Parent, so the two stay the same.
        /// </summary>
        internal UiListBar ListBar
        {
            get {
                return _parent;
            }
            set {
                _parent = value;
                this.Parent = value;
            }
        }

        /// <summary>
        /// Selected means the same as expanded. The setter does not read value: any assignment,
        /// true or false, makes this group the bar's ExpandedGroup when attached.
        /// </summary>
        [Description("Gets or sets if this group is Selected or not.")]
        [Localizable(true)]
        [Browsable(false)]
        public bool Selected
        {
            get {
                return (_parent != null && _parent.ExpandedGroup == this);
            }
            set {
                if (_parent != null)
                {
                    _parent.ExpandedGroup = this;
                }
            }
        }

        /// <summary>
        /// Does nothing while the group is not attached to a bar; EndEdit behaves the same way.
        /// </summary>
        [Description("Initiates the editing of the group label.")]
        public void BeginEdit()
        {
            if (_parent != null)
            {
                _parent.BeginLabelEdit(this);
            }            
        }

        [Description("Ends the editing of the group label.")]
        public void EndEdit(bool cancel)
        {
            if (_parent != null)
            {
                _parent.EndLabelEdit(this, cancel);
            }
        }

        [Description("Gets or sets if this group is visible in the UiListBar.")]
        [DefaultValue(true)]
        [Localizable(true)]
        public bool Visible
        {
            get {
                return this._visible;
            }
            // Hiding a group also hides its hosted control at once. Showing it does not make the
            // control visible here; UpdateLayout does that when the group is expanded. An attached
            // bar is then told to relayout.
            set {
                _visible = value;
                if (!value && this.HostedControl != null)
                {
                    HostedControl.Visible = value;
                }
                if (_parent != null)
                {
                    this._parent.Relayout(true);
                }
            }
        }

        [Description("Gets or sets the index into the LargeImageList of the UiListBar for this Group to display.")]
        [TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [Localizable(true)]
        [DefaultValue(-1)]
        public int LargeImageIndex
        {
            get {
                return _largeImageIndex;
            }
            set {
                _largeImageIndex = value;
            }
        }

        [Description("Gets or sets the index into the SmallImageList of the UiListBar for this Group to display.")]
        [TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [Localizable(true)]
        [DefaultValue(-1)]
        public int SmallImageIndex
        {
            get {
                return _smallImageIndex;
            }
            set {
                _smallImageIndex = value;
            }
        }

        [Description("Gets or sets the index into the SmallImageList of the UiListBar for this Group to display when this image is selected.")]
        [TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [Localizable(true)]
        [DefaultValue(-1)]
        public int SelectedSmallImageIndex
        {
            get {
                return _selectedSmallImageIndex;
            }
            set {
                _selectedSmallImageIndex = value;
            }
        }

        [Description("ets or sets the index into the LargeImageList of the UiListBar for this Group to display when this image is selected.")]
        [TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [Localizable(true)]
        [DefaultValue(-1)]
        public int SelectedLargeImageIndex
        {
            get {
                return _selectedLargeImageIndex;
            }
            set {
                _selectedLargeImageIndex = value;
            }
        }

        [Description("Gets or sets the index into the LargeImageList of the UiListBar for this Group to display when this image is hot.")]
        [TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [Localizable(true)]
        [DefaultValue(-1)]
        public int HoverLargeImageIndex
        {
            get {
                return _hoverLargeImageIndex;
            }
            set {
                _hoverLargeImageIndex = value;
            }
        }

        [Description("Gets or sets the index into the SmallImageList of the UiListBar for this Group to display when this image is hot.")]
        [TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(UITypeEditor))]
        [Localizable(true)]
        [DefaultValue(-1)]
        public int HoverSmallImageIndex
        {
            get {
                return _hoverSmallImageIndex;
            }
            set {
                _hoverSmallImageIndex = value;
            }
        }

        [Description("Gets or sets the Tooltip text that will be associated with this Group.")]
        [Localizable(true)]
        [DefaultValue(null)]
        public string TooltipText
        {
            get {
                return _tooltipText;
            }
            set {
                _tooltipText = value;
            }
        }

        
        /// <summary>
        /// Chooses the large list when the bar uses LargeIcons, otherwise the small list. It starts
        /// from the normal index and replaces that with the Selected or Hover index for the current
        /// DrawState when that index is in range. Example: LargeImageIndex 2, HoverLargeImageIndex
        /// 5, four images, hovering; 5 is out of range, so image 2 is kept. Null with no bar, no
        /// list or no valid index.
        /// </summary>
        internal Image Image
        {
            get {
                if (_parent != null)
                {
                    if (_parent.LargeIcons)
                    {
                        if (_parent.LargeImageList != null)
                        {
                            Image img = null;
                            if (_largeImageIndex >= 0 && _largeImageIndex < _parent.LargeImageList.Images.Count)
                            {
                                img = _parent.LargeImageList.Images[_largeImageIndex];
                            }

                            switch (base.DrawState)
                            {
                            case DrawState.Selected:
                                if (_selectedLargeImageIndex >= 0 && _selectedLargeImageIndex < _parent.LargeImageList.Images.Count)
                                {
                                    img = _parent.LargeImageList.Images[_selectedLargeImageIndex];
                                }
                                break;
                            case DrawState.Hover:
                                if (_hoverLargeImageIndex >= 0 && _hoverLargeImageIndex < _parent.LargeImageList.Images.Count)
                                {
                                    img = _parent.LargeImageList.Images[_hoverLargeImageIndex];
                                }
                                break;
                            }

                            return img;
                            
                        }
                    }
                    else
                    {
                        if (_parent.SmallImageList != null)
                        {
                            Image img = null;
                            if (_smallImageIndex >= 0 && _smallImageIndex < _parent.SmallImageList.Images.Count)
                            {
                                img = _parent.SmallImageList.Images[_smallImageIndex];
                            }

                            switch (base.DrawState)
                            {
                            case DrawState.Selected:
                                if (_selectedSmallImageIndex >= 0 && _selectedSmallImageIndex < _parent.SmallImageList.Images.Count)
                                {
                                    img = _parent.SmallImageList.Images[_selectedSmallImageIndex];
                                }
                                break;
                            case DrawState.Hover:
                                if (_hoverSmallImageIndex >= 0 && _hoverSmallImageIndex < _parent.SmallImageList.Images.Count)
                                {
                                    img = _parent.SmallImageList.Images[_hoverSmallImageIndex];
                                }
                                break;
                            }
                            return img;
                        }
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Reads the same as the Selected getter; UpdateLayout uses it to decide whether the group
        /// gets a client area.
        /// </summary>
        internal bool Expanded
        {
            get {
                return (_parent != null && _parent.ExpandedGroup == this);
            }
        }


        /// <summary>
        /// This and the next rectangles are written by UpdateLayout and read by hit testing,
        /// accessibility and drawing.
        /// </summary>
        internal Rectangle Bounds
        {
            get {
                return this._bounds;
            }
            set {
                this._bounds = value;
            }
        }

        internal Rectangle ClientBounds
        {
            get {
                return this._clientBounds;
            }
            set {
                this._clientBounds = value;
            }
        }

        internal Rectangle ImageBounds
        {
            get {
                return this._imageBounds;
            }
            set {
                this._imageBounds = value;
            }
        }

        internal Rectangle TextBounds
        {
            get {
                return _textBounds;
            }
            set {
                this._textBounds = value;
            }
        }

        internal Rectangle HeaderBounds
        {
            get {
                return this._headerBounds;
            }
            set {
                this._headerBounds = value;
            }
        }

        /// <summary>
        /// Lays the group out at point with size as the space it may take, header included.
        /// Horizontal means headers are vertical strips with groups side by side. Steps run in
        /// order: base header size, growth for the image, text measurement and growth, client area
        /// (only when expanded or animating), overall bounds, then placement of image and text
        /// inside the header. It dereferences the bar without a null check, so the group must be
        /// attached, and it always returns true.
        /// </summary>
        [Description("Lays out all the drawing areas of the group.")]
        protected internal override bool UpdateLayout(Point point, 
            Size size, Graphics g, bool horizontal, UiStyleInfo styleInfo)
        {
            //Header location
            this._headerBounds.Location = point;

            // Gap between image and text in the header; it is also subtracted from the width
            // allowed for measuring the text.
            const int rectanglePadding = 6;

            //Set group header size
            if (horizontal)
            {
                // In horizontal layout the header spans the full available height and starts 17
                // pixels wide.
                _headerBounds.Height = size.Height;
                _headerBounds.Width = DefaultGroupHeaderSize;
            }
            else
            {
                _headerBounds.Height = DefaultGroupHeaderSize;
                _headerBounds.Width = size.Width;
            }

            //Sets bounds for the Image if any
            if (this.Image != null)
            {
                // The image can only thicken the header. Example, vertical: a 24-pixel-high image
                // with top and bottom offsets of 2 needs 28, which is more than 17, so the header
                // becomes 28 high.
                _imageBounds.Size = this.Image.Size;

                if (horizontal)
                {
                    int deltaWidth = (styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight);
                    if (_imageBounds.Width + deltaWidth > _headerBounds.Width)
                    {                        
                        this._headerBounds.Width = _imageBounds.Width + deltaWidth;
                    }
                }
                else
                {
                    int deltaHeight = (styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom);
                    if (_imageBounds.Height + deltaHeight > _headerBounds.Height)
                    {                       
                        _headerBounds.Height = _imageBounds.Height + deltaHeight;
                    }
                }
            }
            else
            {
                _imageBounds = Rectangle.Empty;
            }

            //Set bounds for the text
            if (this.Text != null && this.Text.Length > 0)
            {
                StringFormat sf = new StringFormat();

                // Width allowed for wrapping the text. Example: size.Width 200, image 16 wide,
                // padding 6, left and right offsets 3 each gives 200 - 16 - 6 - 6 = 172. In
                // horizontal layout the text runs along the strip, so the budget comes from the
                // height instead.
                int itemWidth = size.Width - this._imageBounds.Width - rectanglePadding - (styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight);
                
                if (horizontal)
                {
                    itemWidth = size.Height - this._imageBounds.Height - rectanglePadding - 
                        (styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom);
                }

                if (!_parent.WrapText)
                {
                    sf.FormatFlags |= StringFormatFlags.NoWrap;
                }
                
                // Uses the style's font when one converts, otherwise the bar's Font.
                Font font = TabPainter.ToFont(styleInfo.QueriedStyle.FontData);
                if (font == null)
                {
                    font = _parent.Font;
                }

                Size fsize = g.MeasureString(Text, font, itemWidth, sf).ToSize();

                // In horizontal layout the text is turned on its side, so the measured width and
                // height are swapped, each with 2 pixels added.
                if (horizontal)
                {
                    this._textBounds.Width = fsize.Height + 2;
                    this._textBounds.Height = fsize.Width + 2;
                }
                else
                {
                    this._textBounds.Size = fsize;
                    //Add slop ... seems to be some issue with GDI+ calculations
                    this._textBounds.Width += 2;
                }


                if (horizontal)
                {
                    // Grows the header across its thin dimension to fit the text plus offsets,
                    // just as the image did.
                    int deltaHeight = (styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight);
                    if (_textBounds.Width + deltaHeight > _headerBounds.Width)
                    {
                        _headerBounds.Width = _textBounds.Width + deltaHeight;
                    }
                }
                else
                {
                    int deltaHeight = (styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom);
                    if (_textBounds.Height + deltaHeight > _headerBounds.Height)
                    {
                        _headerBounds.Height = _textBounds.Height + deltaHeight;
                    }
                }
            }
            else
            {
                _textBounds = Rectangle.Empty;
            }

            #region Item area
            //Client rectangle for hosted item
            if (this.Expanded || this._parent.AnimatedGroup == this)
            {                
                
                // Reached only when the group is expanded or is the bar's animated group; every
                // other group gets an empty client area below.
                if (horizontal)
                {
                    // The client area begins right after the header strip and spans the full
                    // height. A hosted control is inset by one pixel and sized to the remaining
                    // width, and a hidden hosted control is made visible here.
                    this._clientBounds.X = point.X + this._headerBounds.Width;
                    this._clientBounds.Y = point.Y;
                    this._clientBounds.Height = size.Height;

                    if (this.HostedControl != null && size.Width > 0)
                    {
                        Rectangle controlBounds = Rectangle.Empty;
                        controlBounds.Location = _clientBounds.Location;
                        controlBounds.X += 1;
                        controlBounds.Y += 1;

                        controlBounds.Size = Size.Empty;
                        controlBounds.Height = size.Height - 2;
                        controlBounds.Width = size.Width - this._headerBounds.Width;

                        if (!HostedControl.Visible)
                        {
                            HostedControl.Visible = true;
                        }

                        this._clientBounds.Width = controlBounds.Width + 2;
                        
                        //Set bounds only if this items bounds changed
                        if (!this.HostedControl.Bounds.Equals(controlBounds))
                        {
                            this.HostedControl.SetBounds(
                                controlBounds.X, controlBounds.Y, 
                                controlBounds.Width, controlBounds.Height);
                        }
                    }
                    else if (size.Width == 0)
                    {
                        _clientBounds.Width = 0;
                    }
                    else
                    {
                        this._clientBounds.Width = size.Width - this._headerBounds.Width;
                    }
                }
                else
                {
                    // The client area begins below the header. Example: size 200x300, header 28
                    // high gives a control at (x+1, y+29) sized 198x270, a client height of 272
                    // and an overall height of 300.
                    this._clientBounds.X = point.X;
                    this._clientBounds.Y = point.Y + this._headerBounds.Height;
                    this._clientBounds.Width = size.Width;

                    if (this.HostedControl != null && size.Height > 0)
                    {
                        Rectangle controlBounds = Rectangle.Empty;
                        controlBounds.Location = _clientBounds.Location;
                        controlBounds.X += 1;
                        controlBounds.Y += 1;

                        controlBounds.Size = Size.Empty;
                        controlBounds.Height = size.Height - this._headerBounds.Height - 2;
                        controlBounds.Width = size.Width - 2;

                        if (!HostedControl.Visible)
                        {
                            HostedControl.Visible = true;
                        }

                        this._clientBounds.Height = controlBounds.Height + 2;

                        //Set bounds only if this items bounds changed
                        if (!this.HostedControl.Bounds.Equals(controlBounds))
                        {
                            this.HostedControl.SetBounds(
                                controlBounds.X, controlBounds.Y,
                                controlBounds.Width, controlBounds.Height);
                        }
                    }
                    else if (size.Height == 0)
                    {
                        _clientBounds.Height = 0;
                    }
                    else
                    {
                        this._clientBounds.Height = size.Height - this._headerBounds.Height;
                    }
                }

                

            }
            else
            {
                //For new design-time host
                if (this.HostedControl != null && this.HostedControl.Visible)
                {
                    // A collapsed group's hosted control is hidden here, so only the expanded or
                    // animated group's control is shown after layout.
                    this.HostedControl.Visible = false;
                }

                //no client area
                this._clientBounds = Rectangle.Empty;
            }

            //Overall group bounds
            if (horizontal)
            {
                // Overall bounds are the header plus the client area along the stacking axis and
                // the full available size across it.
                _bounds.Location = point;
                this._bounds.Width = _clientBounds.Width + this._headerBounds.Width;
                this._bounds.Height = size.Height;
            }
            else
            {
                _bounds.Location = point;
                _bounds.Width = size.Width;
                _bounds.Height = _clientBounds.Height + _headerBounds.Height;
            }

            #endregion


            #region Header
            //Now layout, relative the the encapsulating bounds instead of the group bounds;
            //Update Group header area stuff and control         
            bool leftToRight = (_parent.RightToLeft == RightToLeft.No);

            // Horizontal headers center the image and text across the strip, stack them down the
            // strip in ImageAlignment order, and then shift them by TextAlignment. RightToLeft is
            // only read in vertical layout.
            if (horizontal)
            {
                //Item/Text offset from the top of the header bounds
                //Center drawing
                if (_imageBounds.Width > _headerBounds.Width)
                {
                    _imageBounds.X = point.X + 
                        (_headerBounds.Width - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight - _imageBounds.Width)
                        + styleInfo.ContentOffsetLeft - 2;
                }
                else
                {
                    // Example: header width 30, left and right offsets 3, image 16 wide gives (30
                    // - 6 - 16) / 2 + 3 - 2 = 5, so the image starts at point.X + 5.
                    _imageBounds.X = point.X +
                        (_headerBounds.Width - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight -
                        _imageBounds.Width) / 2 + styleInfo.ContentOffsetLeft - 2;
                }

                if (Text != null && Text.Length > 0)
                {
                    _textBounds.X = point.X +
                        (_headerBounds.Width - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight -
                        _textBounds.Width) / 2 + styleInfo.ContentOffsetLeft - 2;
                }
                else
                {
                    _textBounds.X = point.X;
                }

                // offset walks down from the top offset; the padding is added only when the first
                // item has size, so a missing image or text leaves no gap.
                int offset = _headerBounds.Y + styleInfo.ContentOffsetTop;

                if (this._parent.ImageAlignment == TextAlignType.Near)
                {
                    _imageBounds.Y = offset;
                    if (_imageBounds.Height > 0)
                    {
                        offset += _imageBounds.Height;
                        offset += rectanglePadding;
                    }
                    _textBounds.Y = offset;
                    offset += _textBounds.Height;
                }
                else
                {
                    _textBounds.Y = offset;
                    if (_textBounds.Height > 0)
                    {
                        offset += _textBounds.Height;
                        offset += rectanglePadding;
                    }
                    _imageBounds.Y = offset;
                    offset += _imageBounds.Height;
                }

                //would like now to center along the y-axis using 
                //_headerBounds.Bottom - styleInfo.ContentOffsetBottom - offset
                if (this._parent.TextAlignment == AlignType.Center)
                {
                    // shift is the space left between the stacked items and the bottom offset:
                    // Center moves both by half of it, Far by all of it, Near not at all. Example:
                    // header bottom 100, bottom offset 2, offset reached 60 gives 38, so Center
                    // moves both down 19.
                    int shift = (this._headerBounds.Bottom - styleInfo.ContentOffsetBottom - offset);
                    shift /= 2;

                    this._textBounds.Y += shift;
                    this._imageBounds.Y += shift;
                }
                else if (this._parent.TextAlignment == AlignType.Far)
                {
                    int shift = (this._headerBounds.Bottom - styleInfo.ContentOffsetBottom - offset);

                    this._textBounds.Y += shift;
                    this._imageBounds.Y += shift;
                }
            }
            else
            {
                //Center drawing
                if (_imageBounds.Height > _headerBounds.Height)
                {
                    _imageBounds.Y = point.Y +
                        (_headerBounds.Height - styleInfo.ContentOffsetTop - styleInfo.ContentOffsetBottom - _imageBounds.Height)
                        + styleInfo.ContentOffsetTop;
                }
                else
                {
                    // Example: header 28 high, offsets 2 and 2, image 24 high gives (28 - 4 - 24)
                    // / 2 + 2 = 2 below point.Y.
                    _imageBounds.Y = point.Y +
                        (_headerBounds.Height - styleInfo.ContentOffsetTop - styleInfo.ContentOffsetBottom - _imageBounds.Height) / 2 + styleInfo.ContentOffsetTop;
                }

                if (Text != null && Text.Length > 0)
                {
                    _textBounds.Y = point.Y +
                        (_headerBounds.Height - styleInfo.ContentOffsetTop - styleInfo.ContentOffsetBottom - _textBounds.Height) / 2 + styleInfo.ContentOffsetTop;
                }
                else
                {
                    _textBounds.Y = point.Y;
                }

                // offset walks right from the left offset with the same padding rule as the
                // horizontal case.
                int offset = _headerBounds.X + styleInfo.ContentOffsetLeft;

                // RightToLeft mirrors the alignment: Near in left-to-right or Far in right-to-left
                // puts the image first from the left, and the other cases put the text first.
                if (leftToRight && this._parent.ImageAlignment == TextAlignType.Near ||
                    !leftToRight && this._parent.ImageAlignment == TextAlignType.Far)
                {
                    this._imageBounds.X = offset;
                    if (_imageBounds.Width > 0)
                    {
                        offset += _imageBounds.Width;
                        offset += rectanglePadding;
                    }
                    this._textBounds.X = offset;
                    offset += _textBounds.Width;
                }
                else
                {
                    this._textBounds.X = offset;
                    if (_textBounds.Width > 0)
                    {
                        offset += _textBounds.Width;
                        offset += rectanglePadding;
                    }
                    this._imageBounds.X = offset;
                    offset += _imageBounds.Width;
                }

                //would like now to center along the x-axis using 
                //_headerBounds.Right - styleInfo.ContentOffsetRight - offset
                if (this._parent.TextAlignment == AlignType.Center)
                {
                    // Example: header right edge 200, right offset 3, offset reached 120 gives 77,
                    // so Center moves text and image right by 38 (integer division).
                    int shift = (_headerBounds.Right - styleInfo.ContentOffsetRight - offset);
                    shift /= 2;

                    this._textBounds.X += shift;
                    this._imageBounds.X += shift;
                }
                else if (leftToRight && this._parent.TextAlignment == AlignType.Far ||
                    !leftToRight && this._parent.TextAlignment == AlignType.Near)
                {
                    int shift = (this._headerBounds.Right - styleInfo.ContentOffsetRight - offset);

                    this._textBounds.X += shift;
                    this._imageBounds.X += shift;
                }
            }

            #endregion

            // No path returns false.
            return true;
        }


        /// <summary>
        /// Supports design-time mouse support
        /// 
        /// point - client point
        /// </summary>
        internal GroupKind GetHitArea(Point point)
        {
            //Overall group bounds
            if (this._bounds.Contains(point))
            {
                // The point must be in bar client coordinates. The header is tested first, so any
                // other point inside the overall bounds counts as client area. Before the first
                // layout pass the bounds are empty and every point gives None.
                if (this._headerBounds.Contains(point))
                {
                    return GroupKind.Header;
                }
                else
                {
                    return GroupKind.ClientRect;
                }
            }
            return GroupKind.None;
        }

        /// <summary>
        /// Created once per group and cached, so UiListBarAccessible always hands out the same
        /// object for a group.
        /// </summary>
        internal AccessibleObject AccessibilityObject
        {
            get {
                if (_accessibility == null)
                {
                    _accessibility = new GroupAccessibleObject(this);
                }

                return _accessibility;
            }
        }


        /// <summary>
        /// Accessible list item for one group; every member reads through the group's ListBar, so
        /// the group must be attached.
        /// </summary>
        private class GroupAccessibleObject : AccessibleObject
        {
            UiListBarGroup _group = null; 

            public GroupAccessibleObject(UiListBarGroup group)
            {
                _group = group;                
            }

            public override AccessibleObject Parent
            {
                get {
                    return _group.ListBar.AccessibilityObject;
                }
            }

            public override Rectangle Bounds
            {
                get {
                    // Group bounds are in the bar's client coordinates, so the bar itself converts
                    // them, unlike the bar's own Bounds, which go through its parent.
                    Rectangle bounds = _group.ListBar.RectangleToScreen(_group.Bounds);
                    return bounds;
                }
            }

            public override string Name
            {
                get {
                    return _group.Text;
                }
            }

            public override AccessibleRole Role
            {
                get {
                    return AccessibleRole.ListItem;
                }
            }

            public override AccessibleStates State
            {
                get {
                    
                    // A hidden group reports Invisible first; the focused group reports Selected
                    // and Focused, which matches GetSelected and GetFocused returning
                    // FocusedGroup; all others report Selectable and Focusable.
                    if (!_group.Visible)
                    {
                        return base.State | AccessibleStates.Invisible;
                    }
                    else if (_group.ListBar.FocusedGroup == _group)
                    {
                        return base.State | AccessibleStates.Selected | AccessibleStates.Focused;
                    }

                    return base.State | AccessibleStates.Selectable | AccessibleStates.Focusable;
                }
            }
        }
    }
}
