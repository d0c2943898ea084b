/*
 * Checks the panel controls' style sets and design-time support. A control's styles resolve
 * through an attached UiStyleManager by style name and fall back to their base styles once it is
 * detached. The control drops its link to a manager that is replaced, cleared by Dispose, or
 * disposed. A style set survives a BinaryFormatter round trip, and a DesignSurface host finds each
 * control's designer. The styles-editor test reaches the editor's child combo boxes by name
 * through Find.
 */
using System;
using System.ComponentModel.Design;
using System.Drawing;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using DataDynamics.Shared;
using DataDynamics.SharpUI.Panels;
using DataDynamics.SharpUI.Panels.Design;
using Xunit;

namespace DataDynamics.SharpUI.Panels.Tests
{
	/// <summary>
	/// The controls' style sets (their link to a style manager by name, their saved form) and
	/// their designers, which a design host finds through the [Designer] attributes.
	/// </summary>
	public class StyleAndDesignerTests
	{
		[Fact]
		public void StylesTakeTheManagersStyleOfTheirNameUntilTheManagerIsRemoved()
		{
			using (UiStyleManager styleManager = new UiStyleManager())
			using (UiTabView tabView = new UiTabView())
			{
				UiStyle managed = new UiStyle();
				managed.ForeColor = Color.Red;
				// Registering the style under "TabView.Tab.Normal" is the whole link: the tab
				// style's normal state resolves to the manager entry of that name, so Red shows
				// through ResolvedNormal.
				styleManager.Add(managed, "TabView.Tab.Normal");

				tabView.StyleManager = styleManager;
				Assert.Equal(Color.Red, tabView.Styles.TabStyle.ResolvedNormal.ForeColor);
				// A renamed style follows the manager's style of its new name.
				tabView.Styles.SelectedTabStyle.Normal.Name = "TabView.Tab.Normal";
				Assert.Equal(Color.Red, tabView.Styles.SelectedTabStyle.ResolvedNormal.ForeColor);

				// Detaching the manager cuts the name link. Resolution no longer yields Red, and
				// the tab style's normal state falls back to the background style as its base.
				tabView.StyleManager = null;
				Assert.NotEqual(Color.Red, tabView.Styles.TabStyle.ResolvedNormal.ForeColor);
				Assert.Same(tabView.Styles.BackgroundStyle.Normal, tabView.Styles.TabStyle.Normal.BaseStyle);
			}
		}

		[Fact]
		public void ATaskBarStopsFollowingTheStylesOfAManagerItNoLongerHas()
		{
			using (UiStyleManager first = new UiStyleManager())
			using (UiStyleManager second = new UiStyleManager())
			{
				UiStyle firstGroup = new UiStyle();
				first.Add(firstGroup, "TaskBar.Group.Normal");
				UiStyle secondGroup = new UiStyle();
				second.Add(secondGroup, "TaskBar.Group.Normal");
				// The task bar is not in a using block because the test disposes it itself, after
				// swapping managers, so the style changes below reach a disposed control.
				UiTaskBar taskBar = new UiTaskBar();
				taskBar.StyleManager = first;
				taskBar.StyleManager = second;
				taskBar.Dispose();

				// A replaced manager and the one cleared by Dispose no longer reach the task bar.
				firstGroup.ForeColor = Color.Red;
				// The test has no assertion. It passes as long as changing both managers' styles
				// raises no exception.
				secondGroup.ForeColor = Color.Red;
			}
		}

		[Fact]
		public void AListBarLetsGoOfItsStyleManagerWhenTheManagerIsDisposed()
		{
			using (UiListBar listBar = new UiListBar())
			{
				// The manager is disposed explicitly while the list bar still refers to it, and
				// the list bar must then report null.
				UiStyleManager styleManager = new UiStyleManager();
				listBar.StyleManager = styleManager;
				styleManager.Dispose();
				Assert.Null(listBar.StyleManager);
			}
		}

		[Fact]
		public void AStyleSetKeepsItsChangedValuesWhenSavedAndLoaded()
		{
			using (UiTabView tabView = new UiTabView())
			{
				tabView.Styles.SelectedTabStyle.Normal.BackColor = Color.Blue;
				tabView.Styles.TabButtonStyle.Hot.ForeColor = Color.Green;

				BinaryFormatter formatter = new BinaryFormatter();
				MemoryStream stream = new MemoryStream();
				formatter.Serialize(stream, tabView.Styles);
				// The stream must be rewound before Deserialize, which otherwise reads from the
				// end and finds nothing.
				stream.Position = 0;
				UiTabViewStyle loaded = (UiTabViewStyle)formatter.Deserialize(stream);

				Assert.Equal(Color.Blue, loaded.SelectedTabStyle.Normal.BackColor);
				Assert.Equal(Color.Green, loaded.TabButtonStyle.Hot.ForeColor);
				// A value that was never set comes back empty, not resolved from a base style.
				Assert.True(loaded.TabStyle.Normal.BackColor.IsEmpty);
				// The base-style link survives loading as a reference to the loaded
				// TabStyle.Normal.
				Assert.Same(loaded.TabStyle.Normal, loaded.SelectedTabStyle.Normal.BaseStyle);
			}
		}

		[Fact]
		public void EachControlGetsItsDesignerAndTheTabViewDesignerAddsAndRemovesPages()
		{
			// A DesignSurface with a Form root supplies the IDesignerHost. Components made through
			// host.CreateComponent are sited, which is what lets GetDesigner return their
			// designers.
			using (DesignSurface surface = new DesignSurface(typeof(Form)))
			{
				IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
				Control root = (Control)host.RootComponent;
				// Each row pairs a control type with the designer expected for it. GetLength(0) is
				// the row count, 6.
				Type[,] expected = {
					{ typeof(UiTabView), typeof(UiTabViewDesigner) },
					{ typeof(UiTabPage), typeof(UiTabPageDesigner) },
					{ typeof(UiTaskBar), typeof(UiTaskBarDesigner) },
					{ typeof(UiListBar), typeof(UiListBarDesigner) },
					{ typeof(UiItemsView), typeof(UiItemsViewDesigner) },
					{ typeof(UiPanel), typeof(UiPanelDesigner) } };
				for (int i = 0; i < expected.GetLength(0); i++)
				{
					Control control = (Control)host.CreateComponent(expected[i, 0]);
					root.Controls.Add(control);
					Assert.IsType(expected[i, 1], host.GetDesigner(control));
				}

				UiTabView tabView = (UiTabView)host.CreateComponent(typeof(UiTabView));
				root.Controls.Add(tabView);
				IDesigner designer = host.GetDesigner(tabView);
				// The first verb adds a page, so two calls give two pages, and the added page has
				// a UiTabPageDesigner.
				designer.Verbs[0].Invoke();
				designer.Verbs[0].Invoke();
				Assert.Equal(2, tabView.TabPages.Count);
				Assert.IsType<UiTabPageDesigner>(host.GetDesigner(tabView.TabPages[1]));

				// The second verb removes the selected page, so index 1 is selected first. The
				// removed page's Site becoming null shows it left the design container.
				tabView.SelectedIndex = 1;
				UiTabPage removed = tabView.TabPages[1];
				designer.Verbs[1].Invoke();
				Assert.Equal(1, tabView.TabPages.Count);
				Assert.Null(removed.Site);
			}
		}

		[Fact]
		public void TheStylesEditorListsTheControlsStylesAndSetsItsFlatStyle()
		{
			// The same checks run on four controls, and each control is disposed with its editor
			// at the end of its pass.
			foreach (Control control in new Control[] { new UiTabView(), new UiTaskBar(), new UiListBar(), new UiItemsView() })
			using (control)
			using (UiControlStylesEditor editor = new UiControlStylesEditor((IPanelControl)control))
			{
				// Show and DoEvents let the editor create and fill its combo boxes before they are
				// read.
				editor.Show();
				Application.DoEvents();
				ComboBox styles = (ComboBox)Find(editor, "cmbControlStyles");
				// There is one entry per style the control exposes through IStyleDesigner. IsDirty
				// starts at 0 because nothing has changed yet.
				Assert.Equal(((IStyleDesigner)control).PanelStyles.Count, styles.Items.Count);
				Assert.Equal(0, editor.IsDirty);

				ComboBox flatStyles = (ComboBox)Find(editor, "cmbFlatStyle");
				// Choosing the item text sets the control's FlatStyle at once and raises IsDirty
				// to 1.
				flatStyles.SelectedItem = "Office2003";
				Assert.Equal(UiFlatStyle.Office2003, ((IPanelControl)control).FlatStyle);
				Assert.Equal(1, editor.IsDirty);
			}
		}

		private static Control Find(Control parent, string name)
		{
			// Searches all descendants and takes the first match. A name that is not found gives
			// an empty array, and indexing it throws IndexOutOfRangeException.
			return parent.Controls.Find(name, true)[0];
		}
	}
}
