/*
 * Drives the design-time forms, controls and type editors with no user present. Type editors
 * receive an EditorService whose drop-down and dialog calls run a delegate supplied by the test,
 * synchronously, so EditValue returns only after that delegate has picked a value. Controls that
 * open their own drop-down are driven differently: their protected handlers are called through
 * reflection, while a Windows Forms timer finds the hosted list and picks an item. That timer can
 * tick only while the control's call is pumping messages. Inner controls are reached through
 * FindControl by their Name. The evaluation test clears the static banner field before and after,
 * because ShowEvaluationForm keeps its banner in that field across calls.
 */
using System;
using System.Collections;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using DataDynamics.InternalClasses;
using DataDynamics.Shared;
using DataDynamics.Shared.Design;
using Xunit;

namespace DataDynamics.Tests
{
	/// <summary>
	/// The design-time parts: the style manager's editor form, the style edit control, the type
	/// editors, the about box and the evaluation banner.
	/// </summary>
	public class DesignTests
	{
		#region Editor service for the type editors

		/// <summary>
		/// Editor service of a property grid: DropDownControl and ShowDialog run the given
		/// reaction on the control or form instead of waiting for a user.
		/// </summary>
		private class EditorService : IWindowsFormsEditorService, IServiceProvider, ITypeDescriptorContext
		{
			/// <summary>
			/// Runs inside DropDownControl and must itself choose and commit a value; if it commits
			/// nothing, EditValue returns without a pick.
			/// </summary>
			public Action<Control> OnDropDown;
			/// <summary>
			/// Decides the result of ShowDialog; it may show and close the form itself, as the
			/// styles editor test does.
			/// </summary>
			public Func<Form, DialogResult> OnDialog;
			/// <summary>
			/// Returned as the context's Instance, so an editor can see which object owns the
			/// property being edited.
			/// </summary>
			public object Instance;

			/// <summary>
			/// The reaction runs to completion before this returns, so no real drop-down loop is
			/// needed. It throws a NullReferenceException if OnDropDown was never set.
			/// </summary>
			public void DropDownControl(Control control)
			{
				OnDropDown(control);
			}

			/// <summary>
			/// Empty because DropDownControl never blocks, so there is nothing to end.
			/// </summary>
			public void CloseDropDown()
			{
			}

			public DialogResult ShowDialog(Form dialog)
			{
				return OnDialog(dialog);
			}

			/// <summary>
			/// Answers only for IWindowsFormsEditorService; an editor that asks for any other
			/// service gets null.
			/// </summary>
			public object GetService(Type serviceType)
			{
				return serviceType == typeof(IWindowsFormsEditorService) ? this : null;
			}

			IContainer ITypeDescriptorContext.Container { get { return null; } }
			object ITypeDescriptorContext.Instance { get { return Instance; } }
			PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor { get { return null; } }
			void ITypeDescriptorContext.OnComponentChanged() { }
			/// <summary>
			/// Returning true lets an editor go ahead with the change.
			/// </summary>
			bool ITypeDescriptorContext.OnComponentChanging() { return true; }
		}

		/// <summary>
		/// Searches depth-first in Controls order and checks each child before that child's own
		/// descendants, so the first match in that order wins. Returns null when no control has the
		/// name.
		/// </summary>
		private static Control FindControl(Control parent, string name)
		{
			foreach (Control child in parent.Controls)
			{
				if (child.Name == name)
					return child;
				Control found = FindControl(child, name);
				if (found != null)
					return found;
			}
			return null;
		}

		#endregion

		#region Editor form and style edit control

		[Fact]
		public void EditorFormShowsTheStylesOfTheManager()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (UiStyleManagerEditorForm form = new UiStyleManagerEditorForm())
			{
				form.EditedStyleManager = manager;
				form.Show();
				Application.DoEvents();

				// Inner controls of the form are private, so they are reached by their Name.
				UiStylesTreeCtrl tree = (UiStylesTreeCtrl)FindControl(form, "mTreeStyles");
				Assert.Equal(UiStylesTreeCtrl.DisplayType.Inheritance, tree.Type);
				Assert.Equal("Normal", tree.SelectedNode.Text);
				Assert.Single(tree.Nodes);
				// The default manager is shown as a tree with one root, "Normal", which has five
				// children.
				Assert.Equal(5, tree.Nodes[0].Nodes.Count);

				UiStyleEditCtrl editor = null;
				// Searches only the form's direct children; if there were several edit controls,
				// the last one found would be kept.
				foreach (Control c in form.Controls)
					if (c is UiStyleEditCtrl) editor = (UiStyleEditCtrl)c;
				Assert.Same(manager["Normal"], editor.Style);
				form.Close();
			}
		}

		[Fact]
		public void StyleEditControlShowsAndRenamesTheStyle()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (Form host = new Form())
			{
				UiStyleEditCtrl editor = new UiStyleEditCtrl();
				host.Controls.Add(editor);
				host.Show();
				UiStyle style = manager["Hot"];
				editor.Style = style;
				Application.DoEvents();

				UiColorButtonCtrl backColor = (UiColorButtonCtrl)FindControl(editor, "uiBackColor");
				Assert.Equal(style.BackColor, backColor.SelectedColor);

				ArrayList changes = new ArrayList();
				// The style is changed directly, not through the editor, so this event firing
				// shows that the editor passes on changes made to its style.
				editor.StylePropertyChanged += delegate(object s, UiStyleChangedEventArgs e) { changes.Add(e.ChangedProperties); };
				style.ForeColor = Color.Red;
				Assert.Contains(StyleProperties.ForeColor, changes.ToArray());

				// Typing a new name in the name box renames the style in its manager.
				((TabControl)FindControl(editor, "uiTab")).SelectedTab = (TabPage)FindControl(editor, "tabOther");
				Application.DoEvents();
				Control nameBox = FindControl(editor, "uiStyleName");
				TextBox text = null;
				foreach (Control c in nameBox.Controls)
					if (c is TextBox) text = (TextBox)c;
				// Setting the text alone renames the style; no commit key or focus change is
				// needed.
				text.Text = "Hover";
				Assert.Same(style, manager["Hover"]);
				host.Close();
			}
		}

		[Fact]
		public void EditControlTextSetBeforeItIsCreatedReadsBack()
		{
			using (UiEditCtrl edit = new UiEditCtrl())
			{
				// Text is read and written before any handle exists, so the value has to be kept
				// until the control is created.
				Assert.Equal("", edit.Text);
				edit.Text = "Yes";
				Assert.Equal("Yes", edit.Text);
			}
		}

		[Fact]
		public void PickingAValueInADropDownWritesItIntoTheStyle()
		{
			using (Form host = new Form())
			{
				UiStyleEditCtrl editor = new UiStyleEditCtrl();
				host.Controls.Add(editor);
				host.Show();
				UiStyle style = new UiStyle();
				editor.Style = style;
				Application.DoEvents();
				ArrayList changes = new ArrayList();
				editor.StylePropertyChanged += delegate(object s, UiStyleChangedEventArgs e) { changes.Add(e.ChangedProperties); };

				// While the drop-down is open, the timer picks "Hatched" in its list.
				UiButtonCtrl fill = (UiButtonCtrl)FindControl(editor, "uiBackStyle");
				// A Windows Forms timer ticks only while messages are pumped. Because nothing else
				// pumps before OnMouseDown returns, the tick can only come from the drop-down's
				// own loop inside that call.
				Timer timer = new Timer();
				timer.Interval = 50;
				timer.Tick += delegate(object s, EventArgs e)
				{
					ListBox list = fill.HostedControl as ListBox;
					if (list != null)
					{
						timer.Stop();
						list.SelectedIndex = list.Items.IndexOf("Hatched");
						Invoke(list, "OnClick", EventArgs.Empty);
					}
				};
				timer.Start();
				// The press is placed 5 pixels from the right edge, halfway down the button. The
				// call returns only after the drop-down closes, which here happens when the
				// timer's click picks "Hatched".
				Invoke(fill, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, fill.Width - 5, fill.Height / 2, 0));
				// Stops the timer in case the list never appeared, so it cannot tick later in
				// another test.
				timer.Stop();

				Assert.Equal(FillStyle.Hatched, style.BackOptions.Style);
				Assert.Contains(StyleProperties.BackFillStyle, changes.ToArray());
				host.Close();
			}
		}

		/// <summary>
		/// The On… handlers are protected, so they are found by reflection with exactly one
		/// parameter of e's runtime type. If no such method exists, GetMethod returns null and
		/// Invoke throws a NullReferenceException.
		/// </summary>
		private static void Invoke(Control control, string method, EventArgs e)
		{
			control.GetType().GetMethod(method, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance, null, new Type[] { e.GetType() }, null).Invoke(control, new object[] { e });
		}

		#endregion

		#region Type editors

		[Fact]
		public void FlagsEditorCombinesTheCheckedFlags()
		{
			EditorService service = new EditorService();
			service.OnDropDown = delegate(Control control)
			{
				CheckedListBox list = (CheckedListBox)control;
				// The list shows the four flags, and those already in the value start out checked.
				Assert.Equal(4, list.Items.Count);
				Assert.True(list.GetItemChecked(list.Items.IndexOf("TopLeft")));
				list.SetItemChecked(list.Items.IndexOf("BottomRight"), true);
			};

			// The service is passed both as the context and as the provider.
			object value = new UiFlagsTypeEditor().EditValue(service, service, RoundedCornerFlags.TopLeft);

			// The result is the bitwise OR of every item that is checked when the drop-down
			// returns.
			Assert.Equal(RoundedCornerFlags.TopLeft | RoundedCornerFlags.BottomRight, value);
		}

		[Fact]
		public void StyleNameEditorOffersTheOtherStylesAsBase()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				UiStyle edited = manager["Hot.Button"];
				EditorService service = new EditorService();
				service.Instance = edited;
				service.OnDropDown = delegate(Control control)
				{
					ListBox list = (ListBox)control;
					// A style may not use itself as its base, so its own name is left out of the
					// list.
					Assert.DoesNotContain("Hot.Button", list.Items.Cast<string>());
					list.SelectedItem = "Disabled";
					Invoke(list, "OnClick", EventArgs.Empty);
				};

				UITypeEditor editor = (UITypeEditor)TypeDescriptor.GetProperties(edited)["BaseStyle"].GetEditor(typeof(UITypeEditor));
				object value = editor.EditValue(service, service, edited.BaseStyle);

				// The editor returns the UiStyle object from the manager, not the selected name.
				Assert.Same(manager["Disabled"], value);
			}
		}

		[Fact]
		public void StyleNameEditorTakesTheClickAfterADropDownClosedWithoutOne()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				UiStyle edited = manager["Hot.Button"];
				UITypeEditor editor = (UITypeEditor)TypeDescriptor.GetProperties(edited)["BaseStyle"].GetEditor(typeof(UITypeEditor));
				EditorService service = new EditorService();
				service.Instance = edited;

				// The first drop-down closes without a click, as by Escape.
				service.OnDropDown = delegate(Control control) { };
				// This call's result is ignored; only the following call has to honour its click.
				editor.EditValue(service, service, edited.BaseStyle);

				service.OnDropDown = delegate(Control control)
				{
					ListBox list = (ListBox)control;
					list.SelectedItem = "Disabled";
					Invoke(list, "OnClick", EventArgs.Empty);
				};
				object value = editor.EditValue(service, service, edited.BaseStyle);

				// The earlier drop-down, closed without a pick, must not stop this click from
				// counting.
				Assert.Same(manager["Disabled"], value);
			}
		}

		[Fact]
		public void LabelButtonListShowsTheLabelsWithTheValueSelected()
		{
			using (Form host = new Form())
			{
				UiLabelButtonCtrl button = new UiLabelButtonCtrl();
				button.EditedStyle = new UiStyle();
				// LabelItems maps each value to the label shown for it in the list.
				button.LabelItems = new Hashtable();
				button.LabelItems.Add(1, "One");
				button.LabelItems.Add(2, "Two");
				button.EnumValue = 2;
				host.Controls.Add(button);
				host.Show();
				Application.DoEvents();

				int rows = -1;
				string selected = null;
				Timer timer = new Timer();
				timer.Interval = 50;
				timer.Tick += delegate(object s, EventArgs e)
				{
					ListBox list = button.HostedControl as ListBox;
					if (list != null)
					{
						timer.Stop();
						rows = list.Items.Count;
						selected = list.SelectedItem == null ? null : list.SelectedItem.ToString();
						Form dropDown = list.FindForm();
						list.SelectedIndex = list.FindStringExact("One");
						Invoke(list, "OnClick", EventArgs.Empty);
						// Closes the drop-down if the click did not close it, so that OnMouseDown
						// can return.
						if (dropDown.Visible)
							dropDown.Close();
					}
				};
				timer.Start();
				Invoke(button, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, button.Width - 5, button.Height / 2, 0));
				timer.Stop();

				Assert.Equal(2, rows);
				Assert.Equal("Two", selected);
				// Picking the label "One" stores the value it maps to, 1.
				Assert.Equal(1, button.EnumValue);
				host.Close();
			}
		}

		[Fact]
		public void FontNameEditorListsTheInstalledFonts()
		{
			UiStyle style = new UiStyle();
			// Whatever font comes first on this machine, so the test holds on any set of installed
			// fonts.
			string first = new System.Drawing.Text.InstalledFontCollection().Families[0].Name;
			EditorService service = new EditorService();
			service.Instance = style.FontData;
			service.OnDropDown = delegate(Control control)
			{
				ListBox list = (ListBox)control;
				Assert.Equal(first, list.Items[0]);
				list.SelectedIndex = 0;
				Invoke(list, "OnClick", EventArgs.Empty);
			};

			UITypeEditor editor = (UITypeEditor)TypeDescriptor.GetProperties(style.FontData)["Name"].GetEditor(typeof(UITypeEditor));
			// "Tahoma" is only the starting value and need not be installed; the result is the
			// font picked in the list.
			object value = editor.EditValue(service, service, "Tahoma");

			Assert.Equal(first, value);
		}

		[Fact]
		public void StylesEditorOpensTheEditorFormOnTheCollection()
		{
			UiStyles styles = new UiStyles();
			styles.Add(new UiStyle(), "First");
			styles.Add(new UiStyle(), "Second");
			int shownNodes = -1;
			EditorService service = new EditorService();
			service.OnDialog = delegate(Form form)
			{
				// Shown modeless and pumped once so the tree is filled, then closed before the
				// editor continues.
				form.Show();
				Application.DoEvents();
				// Counts only the two styles added above, so the tree shows just the collection it
				// was given.
				shownNodes = ((UiStylesTreeCtrl)FindControl(form, "mTreeStyles")).Nodes.Count;
				form.Close();
				return DialogResult.OK;
			};

			UITypeEditor editor = (UITypeEditor)TypeDescriptor.GetEditor(styles, typeof(UITypeEditor));
			object value = editor.EditValue(service, service, styles);

			// The editor hands back the same collection object it received rather than a copy.
			Assert.Same(styles, value);
			Assert.Equal(2, shownNodes);
		}

		#endregion

		#region About box and evaluation banner

		[Fact]
		public void AboutBoxOpensAndCloses()
		{
			using (AboutBoxForm about = new AboutBoxForm())
			{
				about.Show();
				Assert.True(about.Visible);
				about.Close();
			}
		}

		[Fact]
		public void EvaluationBannerShowsOnceAndTheLicenceFormFollowsTheOwner()
		{
			// Cleared first, because a banner left from another test would make the second call
			// below look like reuse.
			ApplicationLicense.evalForm = null;
			Form owner = new Form();
			owner.Show();
			try
			{
				ApplicationLicense.ShowEvaluationForm(ProductType.SharpUI, owner);
				SharpUIEvalForm banner = ApplicationLicense.evalForm;
				Assert.NotNull(banner);
				Assert.True(banner.Visible);
				Assert.True(banner.TopMost);
				// A second call with the banner already open keeps the same form.
				ApplicationLicense.ShowEvaluationForm(ProductType.SharpUI, owner);
				Assert.Same(banner, ApplicationLicense.evalForm);

				// Closing the owner brings up the modal licence form; the timer closes it.
				bool licenceShown = false;
				Timer timer = new Timer();
				timer.Interval = 50;
				timer.Tick += delegate(object s, EventArgs e)
				{
					foreach (Form open in Application.OpenForms)
					{
						if (open is SharpUILicenseForm)
						{
							licenceShown = true;
							open.Close();
							return;
						}
					}
				};
				timer.Start();
				// Does not return until the modal licence form closes, which the timer does from
				// within that form's loop.
				owner.Close();
				timer.Stop();
				Assert.True(licenceShown);
				banner.Close();
			}
			finally
			{
				// Runs even when an assertion fails, so no banner reference carries over into
				// other tests.
				ApplicationLicense.evalForm = null;
				owner.Dispose();
			}
		}

		#endregion
	}
}
