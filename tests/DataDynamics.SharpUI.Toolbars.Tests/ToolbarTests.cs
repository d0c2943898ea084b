using System;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.SharpUI.Toolbars;
using Xunit;

namespace DataDynamics.SharpUI.Toolbars.Tests
{
	public class ToolbarTests
	{
		[Fact]
		public void ToolbarDocksAtTop()
		{
			using (Form form = new Form())
			{
				form.ClientSize = new Size(400, 300);
				UiToolbarManager manager = new UiToolbarManager();
				manager.Parent = form;
				Command open = new Command("cmdOpen", "File", "Open");
				manager.Commands.Add(open);
				Toolbar bar = new Toolbar();
				bar.Name = "tbStandard";
				bar.Text = "Standard";
				bar.DockingArea = DockAreaTypes.Top;
				ButtonTool tool = new ButtonTool();
				tool.Name = "tlOpen";
				tool.Command = open;
				bar.Tools.Add(tool);
				manager.Bands.Add(bar);
				manager.ResumeLayout(true);
				form.Show();
				Application.DoEvents();
				Dock top = manager.BandDockManager.GetDock(DockAreaTypes.Top);
				Assert.NotNull(top);
				Assert.Equal(0, top.Top);
				Assert.True(top.Height > 0);
				manager.Dispose();
			}
		}
	}
}
