/*
 * Turns a list click, an Enter key or an accepted color dialog into one path: Pick stores the
 * color, then OnPicked raises Picked and asks an IDropDownNotify parent to close. Setting
 * SelectedColor from outside only marks the color in both lists and never raises Picked. Custom
 * colors carry over between dialog openings because the dialog's final set is written back into
 * m_customColors.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
	public delegate void ColorChangeEventHandler(object sender, ColorChangeArgs e);

	/// <summary>
	/// Drop-down color chooser of UiColorButtonCtrl: a list of the web colors, a list of the system
	/// colors and a button that opens the color dialog with the custom colors. A pick raises Picked
	/// and then asks an IDropDownNotify parent to close.
	/// </summary>
	[ToolboxItem(false)]
	public class UiColorPicker : UserControl
	{
		private TabControl m_tabs;
		private UiColorListBox m_webList;
		private UiColorListBox m_systemList;
		private Button m_customButton;
		private Color m_selectedColor;
		private Color[] m_customColors;

		public event ColorChangeEventHandler Picked;

		public UiColorPicker()
		{
			m_selectedColor = Color.Empty;
			// Starts as an empty array, so OnCustomClick can read Length without a null check.
			m_customColors = new Color[0];

			m_webList = CreateList(false);
			m_systemList = CreateList(true);

			m_tabs = new TabControl();
			m_tabs.Dock = DockStyle.Fill;
			TabPage webPage = new TabPage("Web");
			webPage.Controls.Add(m_webList);
			TabPage systemPage = new TabPage("System");
			systemPage.Controls.Add(m_systemList);
			m_tabs.TabPages.Add(webPage);
			m_tabs.TabPages.Add(systemPage);

			m_customButton = new Button();
			m_customButton.Text = "Custom...";
			m_customButton.Dock = DockStyle.Bottom;
			m_customButton.Click += new EventHandler(OnCustomClick);

			Controls.Add(m_tabs);
			Controls.Add(m_customButton);
			Size = new Size(200, 240);
		}

		public Color[] CustomColors
		{
			get { return m_customColors; }
			// A null value becomes an empty array, so the field is never null.
			set { m_customColors = (value != null) ? value : new Color[0]; }
		}

		/// <summary>
		/// Selects the color in the list that holds it and shows that list.
		/// </summary>
		public Color SelectedColor
		{
			get { return m_selectedColor; }
			set
			{
				m_selectedColor = value;
				m_webList.SelectedColor = value;
				m_systemList.SelectedColor = value;
				// Both lists get the value; only a match in the system list switches tabs,
				// otherwise the current tab stays.
				if (m_systemList.SelectedIndex >= 0)
					m_tabs.SelectedIndex = 1;
			}
		}

		protected virtual void OnPicked(ColorChangeArgs e)
		{
			if (Picked != null)
				Picked(this, e);
			// The close request comes after the handlers, so they run while the picker is still
			// open.
			IDropDownNotify dd = Parent as IDropDownNotify;
			if (dd != null)
				dd.OnClose();
		}

		private void Pick(Color color)
		{
			m_selectedColor = color;
			OnPicked(new ColorChangeArgs(color));
		}

		private UiColorListBox CreateList(bool systemColors)
		{
			UiColorListBox list = new UiColorListBox();
			list.Dock = DockStyle.Fill;
			list.IntegralHeight = false;
			foreach (KnownColor known in Enum.GetValues(typeof(KnownColor)))
			{
				Color color = Color.FromKnownColor(known);
				// IsSystemColor sends each known color to exactly one list; Transparent goes into
				// neither.
				if (color.IsSystemColor == systemColors && color != Color.Transparent)
					list.Items.Add(color);
			}
			list.Click += new EventHandler(OnListPick);
			list.KeyDown += new KeyEventHandler(OnListKeyDown);
			return list;
		}

		private void OnListPick(object sender, EventArgs e)
		{
			UiColorListBox list = sender as UiColorListBox;
			// A click that leaves no item selected has SelectedIndex -1 and picks nothing.
			if (list != null && list.SelectedIndex >= 0)
				Pick((Color)list.SelectedItem);
		}

		private void OnListKeyDown(object sender, KeyEventArgs e)
		{
			// Enter reuses the click path, so it picks the highlighted item.
			if (e.KeyCode == Keys.Enter)
				OnListPick(sender, e);
		}

		private void OnCustomClick(object sender, EventArgs e)
		{
			using (ColorDialog dialog = new ColorDialog())
			{
				dialog.FullOpen = true;
				if (!m_selectedColor.IsEmpty)
					dialog.Color = m_selectedColor;
				// The dialog keeps custom colors as Win32 color ints, so they are converted on the
				// way in and back out.
				int[] custom = new int[m_customColors.Length];
				for (int i = 0; i < custom.Length; i++)
					custom[i] = ColorTranslator.ToWin32(m_customColors[i]);
				dialog.CustomColors = custom;
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					int[] chosen = dialog.CustomColors;
					m_customColors = new Color[chosen.Length];
					for (int i = 0; i < chosen.Length; i++)
						m_customColors[i] = ColorTranslator.FromWin32(chosen[i]);
					// On Cancel neither the custom colors nor the selection change.
					Pick(dialog.Color);
				}
			}
		}
	}
}
