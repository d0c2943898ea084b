using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using DataDynamics.SharpUI.Input;
using Xunit;

namespace DataDynamics.SharpUI.Input.Tests
{
	/// <summary>
	/// The bar code control, read back from what it draws.
	/// </summary>
	public class BarCodeTests : FormTests
	{
		[Fact]
		public void Code39DrawsItsTextBetweenTheStartAndStopCharacters()
		{
			UiBarCode bar = new UiBarCode();
			bar.BarCodeType = BarCodeType.Code39;
			bar.CheckSum = false;
			bar.BarWidth = 2;
			bar.Text = "AB12";
			bar.Size = new Size(300, 60);
			int errors = 0;
			bar.Error += delegate { errors++; };
			Form form = Ui.Show(bar);
			try
			{
				// Each character: five bars and four spaces, 1 where wide.
				string[] expected = { "010010100", "100001001", "001001001", "100100001", "001100001", "010010100" };
				Assert.Equal(expected, Read(bar));

				// The check character (A + B + 1 + 2 = 24, "O") goes before the stop character.
				bar.CheckSum = true;
				bar.Refresh();
				string[] withCheck = Read(bar);
				Assert.Equal(7, withCheck.Length);
				Assert.Equal("100010010", withCheck[5]);

				// Code 39 has no '#'.
				bar.Text = "A#B";
				bar.Refresh();
				Assert.True(errors > 0);
			}
			finally
			{
				form.Close();
			}
		}

		/// <summary>
		/// The characters along the middle row: the widths of the dark and light runs, read as
		/// narrow or wide, nine to a character and one narrow gap between characters.
		/// </summary>
		private static string[] Read(Control bar)
		{
			List<int> runs = new List<int>();
			using (Bitmap bitmap = Ui.Snapshot(bar))
			{
				int y = bitmap.Height / 2;
				bool dark = false;
				int length = 0;
				for (int x = 0; x < bitmap.Width; x++)
				{
					bool d = bitmap.GetPixel(x, y).GetBrightness() < 0.5f;
					if (d == dark)
					{
						length++;
						continue;
					}
					// The light margins before and after the code are not counted.
					if (dark || runs.Count > 0)
						runs.Add(length);
					dark = d;
					length = 1;
				}
			}
			int narrow = int.MaxValue;
			foreach (int run in runs)
				narrow = Math.Min(narrow, run);
			List<string> characters = new List<string>();
			for (int i = 0; i + 9 <= runs.Count; i += 10)
			{
				StringBuilder pattern = new StringBuilder();
				for (int j = i; j < i + 9; j++)
					pattern.Append(runs[j] > narrow * 3 / 2 ? '1' : '0');
				characters.Add(pattern.ToString());
			}
			return characters.ToArray();
		}
	}
}
