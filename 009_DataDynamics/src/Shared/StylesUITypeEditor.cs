namespace DataDynamics.Shared
{
	using System;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;

	/// <summary>
	/// Property editor for a UiStyles collection: opens the style manager editor form on the
	/// collection itself, so the edits apply in place and the same collection is returned.
	/// </summary>
	public class StylesUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			UiStyles styles = value as UiStyles;
			if (styles != null)
			{
				using (UiStyleManagerEditorForm form = new UiStyleManagerEditorForm())
				{
					form.EditedStyles = styles;
					form.TypeDescriptorContext = context;

					IWindowsFormsEditorService service = null;
					if (provider != null)
						service = provider.GetService(typeof(IWindowsFormsEditorService)) as IWindowsFormsEditorService;
					if (service != null)
						service.ShowDialog(form);
					else
						form.ShowDialog();
				}
			}
			return value;
		}
	}
}
