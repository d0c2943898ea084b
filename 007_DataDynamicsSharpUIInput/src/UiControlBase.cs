using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.XPath;
using DataDynamics.SharpUI.Input.Design;
using DataDynamics.Shared;
using DataDynamics.Shared.Native;
using DataDynamics.Shared.SharpGrid;
using DataDynamics.InternalClasses;

namespace DataDynamics.SharpUI.Input
{
#region class UiControlBase

	/// <summary>
	/// Provides the base implementation of the IControlStyle interface.
	/// </summary>
	[ToolboxItem(false)]
	[Designer("DataDynamics.SharpUI.Input.Design.UiControlStylesDesigner")]
	public class UiControlBase :
		Control,
		ICellEditor,
		IStyleDesigner,
		ISupportInitialize,
		IProcessKey,
		IuiStyleManagerClient
	{
		#region Events

		private EventHandler m_flatStyleChanged;
		[Description("Occurs when the value of the FlatStyle property changes."),
		Category("Property Changed")]
		public event EventHandler FlatStyleChanged
		{
			add { m_flatStyleChanged += value; }
			remove { m_flatStyleChanged -= value; }
		}
		
		[Description("FlatStyleChanged event of the control.")]
		protected virtual void OnFlatStyleChanged(EventArgs e)
		{
			if (m_flatStyleChanged != null)
				m_flatStyleChanged(this,e);
		}
		#endregion

		#region Events

		private EventHandler m_styleManagerChanged;
		[Description("Occurs when the value of the StyleManager property changes."),
		Category("Property Changed")]
		public event EventHandler StyleManagerChanged
		{
			add { m_styleManagerChanged += value; }
			remove { m_styleManagerChanged -= value; }
		}
		protected virtual void OnStyleManagerChanged(EventArgs e)
		{
			if (m_styleManagerChanged != null)
				m_styleManagerChanged(this,e);
		}

		#endregion


		#region class BlankAccessibleObject

		/// <summary>
		/// Accessible object with an empty name and the default role.
		/// </summary>
		internal class BlankAccessibleObject : System.Windows.Forms.AccessibleObject
		{
			public override string Name
			{
				get
				{
					return "";
				}
			}

			public override System.Windows.Forms.AccessibleRole Role
			{
				get
				{
					return System.Windows.Forms.AccessibleRole.Default;
				}
			}
		}

		#endregion


		#region Fields

		private ICellEditorHost m_cellEditorHost;
		private System.ComponentModel.License m_license;
		bool m_initializing = false;
		
		/// <summary>
		/// Indicates whether the host control processes the keys of the cell editor.
		/// </summary>
		internal protected bool cellEditorHandlesKeys = false;

		/// <summary>
		/// The object that processes input and dialog keys on behalf of a host control.
		/// </summary>
		private IProcessKey m_escapeCapturedControl = null;

		private ValueItems m_valueItems = null;
		private UiFlatStyle m_flatStyle = UiFlatStyle.Default;
		private  UiStyleManager m_styleManager = null;
		private bool m_useTransparency = false;
		private bool m_xpThemes = false;

		#endregion
		

		
		#region Constructor

		public UiControlBase()
		{
			// Double-buffered user painting with redraw on resize. ApplyStyleManager checks the
			// transparent back color style before enabling transparency.
			SetStyle(
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.UserPaint |
				ControlStyles.DoubleBuffer,
				true);
			SetStyle(
				ControlStyles.ResizeRedraw,
				true);
			SetStyle(
				ControlStyles.SupportsTransparentBackColor,
				true);
			m_xpThemes = XPThemes.IsXPThemesSupported();
		}

		/// <summary>
		/// Validates the license.
		/// </summary>
		/// <param name="type">A control type.</param>
		internal void ValidateLicense(Type type)
		{
			// It should be a first initialization statement due to 
			// fact that LicenseManager instantiates a design time 
			// support class specified as a LicenseProvider attribute
			// in a Cell Editor component.
			m_license = LicenseManager.Validate(type,this);
			// An invalid key shows the evaluation notice only once. The flag is set even in design
			// mode, but only runtime use actually shows it.
			if (!DataDynamicsLicenseProvider.IsValidLicenseKey(m_license.LicenseKey))
			{
                if (FormHelper.EvaluationShown) return;
                FormHelper.EvaluationShown = true;

				if (LicenseManager.UsageMode == LicenseUsageMode.Runtime)
					FormHelper.ShowEvaluationWhenReady(this);
			}
		}

		#endregion


		#region Misc

		/// <summary>
		/// Indicates whether the value of the FlatStyle property needs to be persisted.
		/// </summary>
		/// <returns>true if this property should be persisted; otherwise, false.</returns>
		public bool ShouldSerializeFlatStyle()
		{
			// Persisted only when different from Default, the value ResetFlatStyle restores.
			return (m_flatStyle!=UiFlatStyle.Default);
		}

		/// <summary>
		/// Resets the FlatStyle property.
		/// </summary>
		public void ResetFlatStyle()
		{
			FlatStyle = UiFlatStyle.Default;
		}

		/// <summary>
		/// Gets or sets a value indicating the appearance of a control.
		/// </summary>
		[Category("Appearance"),
		Description("Determines the display of the control when users move the mouse over the control and click.")]
		public UiFlatStyle FlatStyle
		{
			get
			{
				return m_flatStyle;
			}
			set
			{
				// Undefined enum values are rejected before the comparison, so m_flatStyle always
				// holds a defined member.
				if (!Enum.IsDefined(typeof(UiFlatStyle),value)) 
					throw new InvalidEnumArgumentException("FlatStyle",(int)value,typeof(UiFlatStyle));
					
				if (value!=m_flatStyle)
				{
					m_flatStyle = value;

					// The event fires even during initialization. Layout and repaint are skipped
					// then and done by OnInit.
					OnFlatStyleChanged(new EventArgs());

					if (!Initializing)
					{
						OnLayout(new LayoutEventArgs(this,"FlatStyle"));
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the StyleManager that is the source of this controls default style values.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(null)]
		[Description("StyleManager class manages a collection of styles.")]
		public UiStyleManager StyleManager
		{
			get
			{
				return m_styleManager;
			}
			set
			{
				if (m_styleManager != value)
				{
					m_styleManager = value;

					if (m_styleManager!=null)
					{
						m_styleManager.Styles.StylesCleared += new EventHandler(this.OnStylesCleared);
						m_styleManager.Styles.StyleDisposing += new UiStyleEventHandler(this.OnStyleDisposing);
						m_styleManager.StylesLoaded += new EventHandler(this.OnStylesLoaded);
						m_styleManager.FlatStyleChanged += new EventHandler(this.OnStyleManagerFlatStyleChanged);
						m_styleManager.Disposed += new EventHandler(this.OnStyleManagerDisposed);
						ApplyStyleManager();
					}
					else
					{
						// Clearing the manager from the styles runs with Initializing true. The
						// previous value is restored afterwards because this can run inside
						// BeginInit/EndInit.
						bool oldVal = Initializing;
						Initializing = true;
						IStyleDesigner provider = this;
						UiControlStylesBase controlStyles = provider.ControlStyles;
						if (controlStyles!=null)
							controlStyles.StyleManager = null;

						Initializing = oldVal;

						OnFlatStyleChanged(new EventArgs());
						OnStyleManagerChanged(EventArgs.Empty);
					}

					OnLayout(new LayoutEventArgs(this,"Styles"));
					Invalidate();
				}
			}
		}


		/// <summary>
		/// Gets the visible client rectangle of the control.
		/// </summary>
		protected virtual Rectangle ContentRectangle
		{
			get
			{
				UiControlStylesBase styles = ControlUIStyles;
				DrawState dstNormal = (Enabled) ?
					DrawState.Normal :
					DrawState.Disabled;
				
				if (styles!=null)
				{
					// The style resolved here is disposed by this getter once its border or info
					// has been read. Without a border the whole client area is content.
					UiStyle normalStyle = ButtonPainter.ResolveControlStyle(styles[0],dstNormal,this,true,PartFlags.All);
					if (normalStyle != null)
					{
						if (normalStyle.Border.Style == DataDynamics.Shared.BorderStyle.None)
						{
							normalStyle.Dispose();
							return ClientRectangle;
						}
						UiStyleInfo normalStyleInfo = new UiStyleInfo(normalStyle);
						
						normalStyle.Dispose();
						if (GetEffectiveFlatStyle() == UiFlatStyle.Standard)
						{
							return normalStyleInfo.GetContentRectangle(this.ClientRectangle);
						}
					}
				}
				// Without a resolvable Standard style, Flat insets by 2 pixels and other styles by
				// 1. Example: a 100x20 client area gives 96x16 for Flat and 98x18 otherwise.
				if (GetEffectiveFlatStyle() == UiFlatStyle.Flat)
					return Rectangle.Inflate(this.ClientRectangle,-2,-2);

				return Rectangle.Inflate(this.ClientRectangle,-1,-1);
			}
		}
		
		/// <summary>
		/// Gets a collection of Visual Styles for the control.
		/// </summary>
		[Description("The collection of control's visual styles.")]
		protected virtual UiControlStylesBase ControlUIStyles
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Resets control's visual styles to the default.
		/// </summary>
		protected virtual void ResetStyles()
		{
			IStyleDesigner provider = this;
			UiControlStylesBase styles = provider.ControlStyles;
			// Assumes the subclass supplies ControlStyles; the base ControlUIStyles returns null.
			styles.Reset();
			Invalidate();
		}

		/// <summary>
		/// Initializes a control.
		/// </summary>
		protected virtual void OnInit()
		{
			ApplyStyleManager();
			OnLayout(new LayoutEventArgs(this,"All"));
			Invalidate();
		}

		/// <summary>
		/// Gets or sets a value indicating whether a control is initializing.
		/// </summary>
		[Browsable(false)]
		protected virtual bool Initializing
		{
			get
			{
				return m_initializing;
			}
			set
			{
				m_initializing = value;
			}
		}


		internal bool UseTransparency
		{
			get
			{
				// Always false in design mode, whatever was assigned.
				return (m_useTransparency && !DesignMode);
			}
			set
			{
				m_useTransparency = value;
			}
		}

		/// <summary>
		/// Determines whether the specified key is an input key.
		/// </summary>
		protected override bool IsInputKey(Keys keyData)
		{
			if (m_escapeCapturedControl==null)
				return base.IsInputKey(keyData);
			else
				return m_escapeCapturedControl.IsInputKey(keyData);
		}

		/// <summary>
		/// Processes a dialog key.
		/// </summary>
		/// <param name="keyData">One of the System.Windows.Forms.Keys values that represents the key to process.</param>
		/// <returns>true if the key was processed by the control; otherwise, false</returns>
		/// <remarks>
		/// <para>
		/// This method is called during message preprocessing to handle dialog characters, such as TAB,
		/// RETURN, ESC, and arrow keys. This method is called only if the IsInputKey method
		/// indicates that the control isn't processing the key. Keys are processed only
		/// when the control's top-level parent is a form and the control is a part of the parent's collection.
		/// </para>
		/// <para>
		/// Classes overriding this method should return true to indicate
		/// that it has processed the key. For keys that are not processed
		/// by the control, the result of the base.ProcessDialogKey(keyData) method should be returned.
		/// </para>
		/// </remarks>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			bool use = (m_escapeCapturedControl!=null) ? m_escapeCapturedControl.ProcessDialogKey(keyData) : false;
			if (use)
				return use;

			// Arrow keys are reported as unprocessed without reaching the base, so the parent
			// chain never treats them as dialog navigation keys.
			switch (keyData)
			{
				case Keys.Left:
				case Keys.Up:
				case Keys.Right:
				case Keys.Down:
					return false;
			}

			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// Bypasses both the captured key processor and the arrow-key filter above.
		/// </summary>
		internal bool ProcessBaseDialogKey(Keys keyData)
		{
			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// Raises the System.Windows.Forms.Control.SystemColorsChanged event.
		/// </summary>
		/// <param name="e">An System.EventArgs that contains the event data.</param>
		protected override void OnSystemColorsChanged(EventArgs e)
		{
			// Theme support can change with system settings, and the effective flat style depends
			// on it, so FlatStyleChanged is raised again.
			m_xpThemes = XPThemes.IsXPThemesSupported();
			OnFlatStyleChanged(e);
			base.OnSystemColorsChanged(e);
		}

		/// <summary>
		/// Raises the System.Windows.Forms.Control.TabStopChanged event.
		/// </summary>
		/// <param name="e">An System.EventArgs that contains the event data.</param>
		protected override void OnTabStopChanged(EventArgs e)
		{
			// Keeps child TabStop in step with the container.
			foreach (Control child in this.Controls)
			{
				child.TabStop = this.TabStop;
			}
			base.OnTabStopChanged(e);
		}


		/// <summary>
		/// Releases the unmanaged resources used by the System.Windows.Forms.Control and optionally releases the managed resources.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_license != null)
					m_license.Dispose();

				// Unsubscribes from the manager so its events no longer reach a disposed control.
				if (m_styleManager != null)
				{
					m_styleManager.Styles.StylesCleared -= new EventHandler(this.OnStylesCleared);
					m_styleManager.Styles.StyleDisposing -= new UiStyleEventHandler(this.OnStyleDisposing);
					m_styleManager.StylesLoaded -= new EventHandler(this.OnStylesLoaded);
					m_styleManager.FlatStyleChanged -= new EventHandler(this.OnStyleManagerFlatStyleChanged);
					m_styleManager.Disposed -= new EventHandler(this.OnStyleManagerDisposed);
					m_styleManager = null;
				}

			}
			base.Dispose(disposing);
			if (disposing)
			{
				// Disposed here because this class owns the style collection returned by
				// ControlUIStyles; only after the base has taken the control off its parent,
				// which still reads its colors. Styles lent by another control stay with it.
				UiControlStylesBase controlUIStyles = this.ControlUIStyles;
				if (controlUIStyles!=null && !controlUIStyles.Lent)
					controlUIStyles.Dispose();
			}
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			// Only UiTextBoxBase children have their input and mouse events forwarded as if raised
			// by this control.
			if (e.Control is UiTextBoxBase)
			{
				e.Control.KeyDown += new KeyEventHandler(this.OnControlKeyDown);
				e.Control.KeyPress += new KeyPressEventHandler(this.OnControlKeyPress);
				e.Control.KeyUp += new KeyEventHandler(this.OnControlKeyUp);
				e.Control.Click += new EventHandler(this.OnControlClick);
				e.Control.DoubleClick += new EventHandler(this.OnControlDoubleClick);
				e.Control.DragDrop += new DragEventHandler(this.OnControlDragDrop);
				e.Control.DragEnter += new DragEventHandler(this.OnControlDragEnter);
				e.Control.DragLeave += new EventHandler(this.OnControlDragLeave);
				e.Control.DragOver += new DragEventHandler(this.OnControlDragOver);
				e.Control.GiveFeedback += new GiveFeedbackEventHandler(this.OnControlGiveFeedback);
				e.Control.GotFocus += new EventHandler(this.OnControlGotFocus);
				e.Control.Invalidated += new InvalidateEventHandler(this.OnControlInvalidated);
				e.Control.LostFocus += new EventHandler(this.OnControlLostFocus);
				e.Control.MouseDown += new MouseEventHandler(this.OnControlMouseDown);
				e.Control.MouseEnter += new EventHandler(this.OnControlMouseEnter);
				e.Control.MouseHover += new EventHandler(this.OnControlMouseHover);
				e.Control.MouseLeave += new EventHandler(this.OnControlMouseLeave);
				e.Control.MouseMove += new MouseEventHandler(this.OnControlMouseMove);
				e.Control.MouseUp += new MouseEventHandler(this.OnControlMouseUp);
				e.Control.TextChanged += new EventHandler(this.OnControlTextChanged);
				e.Control.QueryContinueDrag += new QueryContinueDragEventHandler(OnControlQueryContinueDrag);
			}
			
			base.OnControlAdded(e);
		}

		protected override void OnCursorChanged(EventArgs e)
		{
			// Keeps child cursors in step with the container.
			foreach (Control child in this.Controls)
			{
				child.Cursor = this.Cursor;
			}

			base.OnCursorChanged(e);
		}

		protected override void OnParentChanged(EventArgs e)
		{
			// Re-lays out children only when there are children to place, and not while the
			// control is being disposed, for its styles are gone by then.
			if (this.Controls.Count>0 && !Disposing)
				OnLayout(new LayoutEventArgs(this,"All"));
			base.OnParentChanged(e);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (cellEditorHandlesKeys && m_cellEditorHost!=null)
			{
				m_cellEditorHost.CellEditorEventsSink.OnCellEditorKeyDown(e);
			}
			else
				base.OnKeyDown(e);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			if (cellEditorHandlesKeys && m_cellEditorHost!=null)
			{
				m_cellEditorHost.CellEditorEventsSink.OnCellEditorKeyPress(e);
			}
			else
				base.OnKeyPress(e);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			if (cellEditorHandlesKeys && m_cellEditorHost!=null)
			{
				m_cellEditorHost.CellEditorEventsSink.OnCellEditorKeyUp(e);
			}
			else
				base.OnKeyUp(e);
		}

		private void OnControlKeyDown(object sender, KeyEventArgs e)
		{
			// Marks the key handled so the child text box does not act on it too. The OnKeyDown
			// call below then hands it to the host's sink.
			if (cellEditorHandlesKeys)
				e.Handled = true;
			OnKeyDown(e);
		}

		private void OnControlKeyPress(object sender, KeyPressEventArgs e)
		{
			if (cellEditorHandlesKeys)
				e.Handled = true;
			OnKeyPress(e);
		}

		private void OnControlKeyUp(object sender, KeyEventArgs e)
		{
			if (cellEditorHandlesKeys)
				e.Handled = true;
			OnKeyUp(e);
		}

		private void OnControlClick(object sender, EventArgs e)
		{
			OnClick(e);
		}

		private void OnControlDoubleClick(object sender, EventArgs e)
		{
			OnDoubleClick(e);
		}

		private void OnControlDragDrop(object sender, DragEventArgs e)
		{
			OnDragDrop(e);
		}

		private void OnControlDragEnter(object sender, DragEventArgs e)
		{
			OnDragEnter(e);
		}

		private void OnControlDragLeave(object sender, EventArgs e)
		{
			OnDragLeave(e);
		}

		private void OnControlDragOver(object sender, DragEventArgs e)
		{
			OnDragOver(e);
		}

		private void OnControlGiveFeedback(object sender, GiveFeedbackEventArgs e)
		{
			OnGiveFeedback(e);
		}

		private void OnControlGotFocus(object sender, EventArgs e)
		{
			OnGotFocus(e);
		}

		private void OnControlInvalidated(object sender, InvalidateEventArgs e)
		{
			OnInvalidated(e);
		}

		private void OnControlLeave(object sender, EventArgs e)
		{
			OnLeave(e);
		}

		private void OnControlLostFocus(object sender, EventArgs e)
		{
			OnLostFocus(e);
		}

		private void OnControlMouseDown(object sender, MouseEventArgs e)
		{
			Control theSender = (Control)sender;

			// Child coordinates are shifted by the child's position into this control's client
			// space. Example: a child at (3,4) reporting (10,5) gives (13,9). The sender is always
			// a UiTextBoxBase child, because only those are subscribed.
			OnMouseDown(new MouseEventArgs(e.Button,e.Clicks,e.X + theSender.Left,e.Y + theSender.Top,e.Delta));
		}

		private void OnControlMouseEnter(object sender, EventArgs e)
		{
			this.OnMouseEnter(e);
		}

		private void OnControlMouseHover(object sender, EventArgs e)
		{
			this.OnMouseHover(e);
		}

		private void OnControlMouseLeave(object sender, EventArgs e)
		{
			this.OnMouseLeave(e);
		}

		private void OnControlMouseMove(object sender, MouseEventArgs e)
		{
			Control theSender = (Control)sender;
			
			OnMouseMove(new MouseEventArgs(e.Button,e.Clicks,e.X + theSender.Left,e.Y + theSender.Top,e.Delta));
		}

		private void OnControlMouseUp(object sender, MouseEventArgs e)
		{
			Control theSender = (Control)sender;

			OnMouseUp(new MouseEventArgs(e.Button,e.Clicks,e.X + theSender.Left,e.Y + theSender.Top,e.Delta));
		}

		private void OnControlTextChanged(object sender, EventArgs e)
		{
			this.OnTextChanged(e);
		}

		private void OnControlQueryContinueDrag(object sender, QueryContinueDragEventArgs e)
		{
			OnQueryContinueDrag(e);
		}

		private void OnControlValidated(object sender, EventArgs e)
		{
			this.OnValidated(e);
		}

		private void OnControlValidating(object sender, CancelEventArgs e)
		{
			this.OnValidating(e);
		}

		/// <summary>
		/// Resolves the style actually drawn. Default defers to the StyleManager when it names a
		/// non-Default style, otherwise System with XP themes and Flat without them. System always
		/// falls back to Flat without themes. Example: own Default, manager System, no themes gives
		/// Flat.
		/// </summary>
		internal UiFlatStyle GetEffectiveFlatStyle()
		{
			if (m_flatStyle == UiFlatStyle.Default)
			{
				if (m_styleManager != null && m_styleManager.FlatStyle != UiFlatStyle.Default)
				{
					return (m_xpThemes || m_styleManager.FlatStyle != UiFlatStyle.System)
						? m_styleManager.FlatStyle
						: UiFlatStyle.Flat;
				}

				return (m_xpThemes)
					? UiFlatStyle.System
					: UiFlatStyle.Flat;
			}

			if (m_flatStyle == UiFlatStyle.System && !m_xpThemes)
				return UiFlatStyle.Flat;

			return m_flatStyle;
		}

		internal GDIObjectCache GDICache
		{
			// Shared through ButtonPainter, so setting it affects every control that paints
			// through it.
			get { return ButtonPainter.DefaultGdiCache; }
			set { ButtonPainter.DefaultGdiCache = value; }
		}

		internal bool SupportXPThemes
		{
			get { return m_xpThemes; }
		}

		internal void UpdateTransparency()
		{
			UiControlStylesBase controlStyles = this.ControlUIStyles;
			if (controlStyles==null)
				return;
			
			// Stops at the first style with alpha below 255. m_useTransparency is never reset to
			// false here.
			foreach (UiControlStyle visualStyle in controlStyles)
			{
				foreach (UiStyle style in visualStyle)
				{
					if (style!=null && style.BackOptions.AlphaLevel!=255)
					{
						m_useTransparency = true;
						return;
					}
				}
			}
		}

		#endregion
		

		#region OnStylesCleared

		private void OnStylesCleared(object sender, EventArgs e)
		{
			UpdateVisualStyles();
		}

		private void UpdateVisualStyles()
		{
			bool oldVal = Initializing;
			Initializing = true;
			IStyleDesigner provider = this;
			UiControlStylesBase controlStyles = provider.ControlStyles;

			// Every non-null style is reattached under Initializing, so each step skips its own
			// layout. A single Invalidate follows at the end.
			for (int i=0; i<controlStyles.Count; i++)
			{
				for (int j=0; j<controlStyles[i].Count; j++) 
				{
					if (controlStyles[i][j]!=null)
						controlStyles[i].Reattach(controlStyles[i][j]);
				}
			}
			Initializing = oldVal;
			Invalidate();
		}

		#endregion

		#region OnStyleDisposing

		private void OnStyleDisposing(object sender, UiStyleEventArgs e)
		{
			bool oldVal = Initializing;
			Initializing = true;
			IStyleDesigner provider = this;
			UiControlStylesBase controlStyles = provider.ControlStyles;
			for (int i=0; i<controlStyles.Count; i++)
			{
				for (int j=0; j<controlStyles[i].Count; j++)
				{
					UiStyle style = controlStyles[i][j];
					// Every style based on the disposed style is reattached.
					if (style!=null && ReferenceEquals(style.BaseStyle,e.Style))
					{
						controlStyles[i].Reattach(style);
					}
				}
			}
			Initializing = oldVal;
		}

		#endregion

		#region OnStylesLoaded

		private void OnStylesLoaded(object sender, EventArgs e)
		{
			ApplyStyleManager();

			OnLayout(new LayoutEventArgs(this,"Styles"));
			Invalidate();
		}
		#endregion

		#region OnStyleManagerFlatStyleChanged
		
		private void OnStyleManagerFlatStyleChanged(object sender, EventArgs e)
		{
			// A control with its own non-Default FlatStyle ignores the manager's flat style.
			if (m_flatStyle==UiFlatStyle.Default)
			{
				OnFlatStyleChanged(new EventArgs());
				Invalidate();
			}
		}

		#endregion

		#region OnStyleManagerDisposed

		private void OnStyleManagerDisposed(object sender, EventArgs e)
		{
			// Routes through the setter, so the styles drop the manager and the change events
			// fire.
			StyleManager = null;
		}
		#endregion

		#region ApplyStyleManager

		internal void ApplyStyleManager()
		{
			// Does nothing during initialization. EndInit calls it again through OnInit, so a
			// manager set between BeginInit and EndInit still takes effect.
			if (Initializing || (m_styleManager == null))
				return;

			bool oldVal = Initializing;
			// Initializing stays true while the manager is pushed into the styles, so FlatStyle
			// changes made meanwhile skip layout and repaint.
			Initializing = true;
			IStyleDesigner provider = this;
			UiControlStylesBase controlStyles = provider.ControlStyles;
			if (controlStyles!=null)
				controlStyles.StyleManager = m_styleManager;
			
			if (m_styleManager!=null)
			{
				if (GetStyle(ControlStyles.SupportsTransparentBackColor))
				{
					UiStyle normalStyle = ButtonPainter.GetControlStyle(controlStyles[0],DrawState.Normal,this,false);
					// Transparency is switched on by a transparent back color or an alpha below
					// 255. It is never switched off here.
					if (ButtonPainter.IsTransparentColor(normalStyle.BackColor) ||
						(normalStyle.BackOptions.AlphaLevel<255))
					{
						UseTransparency = true;
					}
					ButtonPainter.DisposeStyle(normalStyle);
				}
				
				OnStyleManagerChanged(EventArgs.Empty);
			}
			Initializing = oldVal;

			// Only a control still on Default follows the manager, so only then are the event and
			// repaint needed.
			if (FlatStyle==UiFlatStyle.Default)
			{
				OnFlatStyleChanged(new EventArgs());
				Invalidate();
			}
		}

		#endregion


		#region ICellEditor

		void ICellEditor.Dispose()
		{
		}

		void ICellEditor.AttachTo(ICellEditorHost host, object initData)
		{
			AttachTo(host,initData);

			// Set after AttachTo so the host is already stored when IsInputKey and
			// ProcessDialogKey start routing through the IProcessKey members.
			m_escapeCapturedControl = this;
		}

		DataDynamics.Shared.SharpGrid.Value ICellEditor.GetData(ValueVersion version)
		{
			return GetData(version);
		}

		void ICellEditor.SetData(DataDynamics.Shared.SharpGrid.Value data,ValueVersion version)
		{
			SetData(data,version);
		}

		ICellEditorPainter ICellEditor.CellPainter
		{
			get
			{
				return CellPainter;
			}
		}

		Control ICellEditor.Control
		{
			get
			{
				return Control;
			}
		}

		ValueItems ICellEditor.ValueItems
		{
			get
			{
				return ValueItems;
			}
			set
			{
				ValueItems = value;
			}
		}

		#endregion

		#region Interface methods

		/// <summary>
		/// Attaches this control to the host control.
		/// </summary>
		/// <param name="host">The host control. This control must implements the ICellEditorHost interface.</param>
		[Description("Attaches this control to the host control.")]
		protected internal virtual void AttachTo(ICellEditorHost host, object initData)
		{
			m_cellEditorHost = host;

			// The grid's flat style is adopted only when the control has none of its own.
			if (FlatStyle == UiFlatStyle.Default)
				FlatStyle = m_cellEditorHost.CurrentCellFlatStyle;

			// Cell editors must supply ControlUIStyles. The base property returns null.
			this.ControlUIStyles[0].Attach(m_cellEditorHost.CurrentCellStyle);
		}

		/// <summary>
		/// Returns the values edited by this control.
		/// </summary>
		[Description("Returns the values edited by this control.")]
		protected internal virtual DataDynamics.Shared.SharpGrid.Value GetData(ValueVersion version)
		{
			return new DataDynamics.Shared.SharpGrid.Value();
		}

		/// <summary>
		/// Sets the values for this control.
		/// </summary>
		[Description("Sets the values for this control.")]
		protected internal virtual void SetData(DataDynamics.Shared.SharpGrid.Value data, ValueVersion version)
		{
		}

		[Description("Gets or sets a cell painter object that can be used by the cell editor to draw the editor's window.")]
		protected internal virtual ICellEditorPainter CellPainter
		{
			get
			{
				return null;
			}
			set
			{
			}
		}

		[Description("The control that represents the cell editor.")]
		protected internal virtual Control Control
		{
			get
			{
				return this;
			}
		}

		[Description("Gets or sets a value items collection.")]
		protected internal virtual ValueItems ValueItems
		{
			get
			{
				return m_valueItems;
			}
			set
			{
				m_valueItems = value;
			}
		}
		#endregion

		#region IProcessKey

		/// <summary>
		/// The flag is cleared on every call and set only when the host, not this control, claims
		/// the key. OnKeyDown, OnKeyPress and OnKeyUp read it to decide whether to forward to the
		/// host's sink.
		/// </summary>
		bool IProcessKey.IsInputKey(Keys keyData)
		{
			bool result = false;
			cellEditorHandlesKeys = false;
			bool hit = this.WillProcessKey(keyData);
			if (hit)
			{
				result = true;
			}
			else
			{
				// Reached through IsInputKey only after ICellEditor.AttachTo has stored the host,
				// so m_cellEditorHost is set on that path.
				bool hostProcessesKey = m_cellEditorHost.WillProcessKey(keyData);
				if (hostProcessesKey)
				{
					cellEditorHandlesKeys = true;
					result = true;
				}
				else
				{
					result = base.IsInputKey(keyData);
				}
			}
			return result;
		}

		bool IProcessKey.ProcessDialogKey(Keys keyData)
		{
			bool result = false;
			bool hit = m_cellEditorHost.WillProcessKey(keyData);
			if (hit)
			{
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Indicates whether a key will processed by the control.
		/// </summary>
		/// <param name="keyData">One of the System.Windows.Forms.Keys values that represents the key to process.</param>
		/// <returns>true if key will processed by the control; otherwise, false.</returns>
		protected virtual bool WillProcessKey(Keys keyData)
		{
			// Any two-modifier combination is refused, so the key falls to the host or the base.
			// Example: Ctrl+C gives true, Ctrl+Shift+C gives false. A single modifier or none
			// always gives true.
			if ((keyData & (Keys.Shift | Keys.Control)) == (Keys.Shift | Keys.Control))
			{
				return false;
			}

			if ((keyData & (Keys.Control | Keys.Alt)) == (Keys.Control | Keys.Alt))
			{
				return false;
			}

			if ((keyData & (Keys.Shift | Keys.Alt)) == (Keys.Shift | Keys.Alt))
			{
				return false;
			}

			return true;
		}
		#endregion

		#region IStyleDesigner

		UiControlStylesBase IStyleDesigner.ControlStyles
		{
			get
			{
				return ControlUIStyles;
			}
		}
		#endregion

		#region IDesignControlStyle

		/// <summary>
		/// Signals the control that initialization is starting.
		/// </summary>
		[Description("Signals the control that initialization is starting.")]
		public void BeginInit()
		{
			m_initializing = true;
		}

		/// <summary>
		/// Signals the control that initialization is complete.
		/// </summary>
		[Description("Signals the control that initialization is complete.")]
		public void EndInit()
		{
			m_initializing = false;
			// Applies deferred manager, layout and repaint work once initialization ends.
			OnInit();
		}
		#endregion
	} 
	
	#endregion
}
