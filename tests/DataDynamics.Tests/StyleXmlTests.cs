/*
 * Round-trips styles through XML: a full manager through a stream with Save and Load, a bare
 * UiStyles collection through ToXml and FromXml, and a single style into another style. The checks
 * cover property values, the ChangedProperties flags, and the BaseStyle links, which must point at
 * styles of the receiving container after loading.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using DataDynamics.Shared;
using Xunit;

namespace DataDynamics.Tests
{
	/// <summary>
	/// Saving the styles of a manager as XML and loading them back.
	/// </summary>
	public class StyleXmlTests
	{
		[Fact]
		public void SavedStylesLoadBackWithValuesAndInheritance()
		{
			// A new manager already holds styles such as "Normal", "Hot" and "Hot.Button", which
			// the test uses as bases without adding them.
			using (UiStyleManager source = new UiStyleManager())
			using (UiStyleManager target = new UiStyleManager())
			using (Bitmap image = new Bitmap(3, 2))
			{
				// One red pixel on a 3×2 bitmap lets the loaded image be checked by size and by
				// the colour at (1,1).
				image.SetPixel(1, 1, Color.Red);
				UiStyle mine = new UiStyle();
				// The base is the source's own "Hot", so after loading it must be relinked to the
				// target's "Hot" instance rather than the source's.
				mine.BaseStyle = source["Hot"];
				mine.BackColor = Color.FromArgb(10, 20, 30);
				// A known colour is compared with Equal on the Color itself further down, unlike
				// the ARGB-only check for BackColor, so its known-colour identity has to survive
				// the round trip.
				mine.ForeColor = Color.FromKnownColor(KnownColor.WindowText);
				mine.BackOptions.Style = FillStyle.Gradient;
				mine.BackOptions.GradientOptions.Style = GradientStyle.Elliptical;
				mine.BackOptions.GradientOptions.EndColor = Color.Navy;
				mine.BackOptions.HatchStyle = HatchStyle.Cross;
				mine.BackOptions.Image = image;
				mine.Image = image;
				mine.ImageAlignment = ImageAlignment.FarBottom;
				mine.FontData.SizeInPoints = 10.5f;
				mine.FontData.Italic = true;
				mine.BorderRight.Style = BorderStyle.Dotted;
				mine.BorderRight.Width = 3;
				mine.MarginTop.Width = 4;
				mine.Corners.RoundedCorners = RoundedCornerFlags.TopLeft | RoundedCornerFlags.BottomRight;
				mine.Corners.RadiusX = 5;
				mine.TextFormat.TextTrimming = StringTrimming.EllipsisWord;
				mine.TextFormat.TrimEnd = TextTrimming.Enabled;
				// The null text and the style name below hold &, < and ' so the XML writer and
				// reader must escape and unescape them.
				mine.TextFormat.NullText = "<none> & 'more'";
				source.Add(mine, "Mine with spaces & O'Brien");
				UiStyle leaf = new UiStyle();
				leaf.BaseStyle = mine;
				source.Add(leaf, "Leaf");

				// The stream is rewound before Load, or the reader would start at the end of what
				// Save wrote.
				MemoryStream stream = new MemoryStream();
				source.Save(stream);
				stream.Position = 0;
				target.Load(stream);

				// Equal counts mean loading did not duplicate the built-in styles that the target
				// already held.
				Assert.Equal(source.Styles.Count, target.Styles.Count);
				UiStyle loaded = target["Mine with spaces & O'Brien"];
				Assert.NotNull(loaded);
				Assert.Same(target["Hot"], loaded.BaseStyle);
				Assert.Same(loaded, target["Leaf"].BaseStyle);
				// The built-in chain Hot.Button → Hot → Normal must also be rebuilt inside the
				// target.
				Assert.Same(target["Normal"], target["Hot.Button"].BaseStyle.BaseStyle);
				Assert.Same(target, loaded.StyleManager);

				// Equal flags mean only the properties set above are marked as changed after
				// loading, not every property that was read.
				Assert.Equal(mine.ChangedProperties, loaded.ChangedProperties);
				Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), loaded.BackColor.ToArgb());
				Assert.Equal(Color.FromKnownColor(KnownColor.WindowText), loaded.ForeColor);
				Assert.Equal(FillStyle.Gradient, loaded.BackOptions.Style);
				Assert.Equal(GradientStyle.Elliptical, loaded.BackOptions.GradientOptions.Style);
				Assert.Equal(Color.Navy, loaded.BackOptions.GradientOptions.EndColor);
				Assert.Equal(HatchStyle.Cross, loaded.BackOptions.HatchStyle);
				Assert.Equal(Color.Red.ToArgb(), ((Bitmap)loaded.BackOptions.Image).GetPixel(1, 1).ToArgb());
				Assert.Equal(new Size(3, 2), loaded.Image.Size);
				Assert.Equal(ImageAlignment.FarBottom, loaded.ImageAlignment);
				Assert.Equal(10.5f, loaded.FontData.SizeInPoints);
				Assert.True(loaded.FontData.Italic);
				Assert.Equal(BorderStyle.Dotted, loaded.BorderRight.Style);
				Assert.Equal(3, loaded.BorderRight.Width);
				Assert.Equal(4, loaded.MarginTop.Width);
				Assert.Equal(RoundedCornerFlags.TopLeft | RoundedCornerFlags.BottomRight, loaded.Corners.RoundedCorners);
				Assert.Equal(5, loaded.Corners.RadiusX);
				Assert.Equal(StringTrimming.EllipsisWord, loaded.TextFormat.TextTrimming);
				Assert.Equal(TextTrimming.Enabled, loaded.TextFormat.TrimEnd);
				Assert.Equal("<none> & 'more'", loaded.TextFormat.NullText);

				// The loaded root style carries everything it was built with.
				Assert.Equal(source["Normal"].ToXml(), target["Normal"].ToXml());
			}
		}

		[Fact]
		public void StylesWithoutSavedValuesAreKeptByName()
		{
			UiStyles styles = new UiStyles();
			styles.Add(new UiStyle(), "Empty1");
			styles.Add(new UiStyle(), "Empty2");
			UiStyle unsaved = new UiStyle();
			unsaved.BackColor = Color.Red;
			// ResetSaveFlags keeps Red out of the XML, so the copy is expected to get the style by
			// name but with an empty BackColor.
			unsaved.ResetSaveFlags();
			styles.Add(unsaved, "Unsaved");

			UiStyles copy = new UiStyles();
			// Styles with nothing to save, such as the two empty ones, must still be written so
			// that all three names come back.
			copy.FromXml(styles.ToXml());

			Assert.Equal(3, copy.Count);
			Assert.True(copy.Contains("Empty2"));
			Assert.True(copy["Unsaved"].BackColor.IsEmpty);
		}

		[Fact]
		public void SingleStyleLoadsBackIntoAnotherStyle()
		{
			UiStyle style = new UiStyle();
			style.Name = "One";
			style.BorderBottom.Color = Color.Teal;
			style.TextFormat.TextAlignment = Alignment.FarCenter;
			style.TextFormat.WordWrap = WordWrapping.Enabled;

			UiStyle copy = new UiStyle();
			int changes = 0;
			// Counting Changed events shows how many notifications a whole load raises.
			copy.Changed += delegate(object s, UiStyleChangedEventArgs e) { changes++; };
			copy.FromXml(style.ToXml());

			Assert.Equal("One", copy.Name);
			Assert.Equal(Color.Teal, copy.BorderBottom.Color);
			Assert.Equal(Alignment.FarCenter, copy.TextFormat.TextAlignment);
			Assert.Equal(WordWrapping.Enabled, copy.TextFormat.WordWrap);
			// Exactly one event: FromXml reports the load once rather than once per property.
			Assert.Equal(1, changes);
		}
	}
}
