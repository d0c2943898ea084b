/*
 * Tests styles that are looked up by name in a manager, resolved through chains of base styles,
 * and watched through change events. A style's ResolvedStyle merges its own set values over those
 * of its bases, so a consumer paints with the merged copy. The manager rekeys a style when its
 * name changes, refuses duplicate and empty names, and raises disposing, cleared and loaded events
 * for removals and XML loads. The change events report StyleProperties flags and can be held back
 * by an update bracket or switched off through the manager's EnabledEvents.
 */
using System;
using System.Collections;
using System.Drawing;
using DataDynamics.Shared;
using Xunit;

namespace DataDynamics.Tests
{
	/// <summary>
	/// Named styles of a style manager: lookup, inheritance from a base style and the change
	/// events that consumers subscribe to.
	/// </summary>
	public class StyleManagerTests
	{
		#region Lookup

		[Fact]
		public void ControlTakesItsLookFromANamedStyle()
		{
			using (UiStyleManager manager = new UiStyleManager())
			using (Bitmap bitmap = new Bitmap(40, 20))
			{
				// A consumer finds its style by name and paints with the resolved values.
				UiStyle hot = manager["Hot.Button"];
				Assert.NotNull(hot);
				UiStyle look = hot.ResolvedStyle;
				using (Graphics g = Graphics.FromImage(bitmap))
				{
					// Empty text paints only the background, so the middle pixel shows the
					// resolved back colour.
					new Drawing().DrawTextItem(g, look, new Rectangle(0, 0, 40, 20), "");
				}
				// "Hot.Button" resolves its back colour to the system highlight colour.
				Assert.Equal(SystemColors.Highlight.ToArgb(), bitmap.GetPixel(20, 10).ToArgb());
				Assert.Equal(BorderStyle.ThreeDOutset, look.Border.Style);
				Assert.Equal("Tahoma", look.FontData.Name);
			}
		}

		[Fact]
		public void LookupFallsBackToTheParentManagerAndMissesGiveNull()
		{
			using (UiStyleManager parent = new UiStyleManager())
			using (UiStyleManagerBase child = new UiStyleManagerBase())
			{
				UiStyle own = new UiStyle();
				// The child gets its own style before it has a parent; its own names are searched
				// first.
				child.Add(own, "Own");
				child.Parent = parent;

				Assert.Same(own, child["Own"]);
				// A name the child lacks is looked up in the parent, and the parent's own object
				// is returned.
				Assert.Same(parent["Normal"], child["Normal"]);
				Assert.Null(child["Missing"]);
			}
		}

		[Fact]
		public void PredefinedStylesCannotBeRemovedButUserStylesCan()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				manager.Add(new UiStyle(), "Mine");

				// Remove reports a refusal by returning false rather than throwing, and the style
				// stays in the manager.
				Assert.False(manager.Remove("Normal"));
				Assert.True(manager.Contains("Normal"));
				Assert.True(manager.Remove("Mine"));
				Assert.False(manager.Contains("Mine"));
			}
		}

		[Fact]
		public void AddingADuplicateOrEmptyNameThrows()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				// The duplicate check also covers the names of styles the manager creates itself,
				// such as "Normal".
				Assert.Throws<UiStyleNameExistsException>(() => manager.Add(new UiStyle(), "Normal"));
				Assert.Throws<InvalidUiStyleNameException>(() => manager.Add(new UiStyle(), ""));
			}
		}

		[Fact]
		public void RenamedStyleIsFoundUnderItsNewNameOnly()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				UiStyle style = new UiStyle();
				manager.Add(style, "Before");
				// Setting Name on a style that belongs to a manager moves its entry to the new
				// key.
				style.Name = "After";

				Assert.Same(style, manager["After"]);
				Assert.Null(manager["Before"]);
				// The rename is refused and the old name is kept, as the next line checks.
				Assert.Throws<UiStyleNameExistsException>(() => style.Name = "Normal");
				Assert.Equal("After", style.Name);
			}
		}

		#endregion

		#region Inheritance

		[Fact]
		public void ChildInheritsUnsetValuesFromItsBaseAndKeepsItsOwn()
		{
			UiStyle parent = new UiStyle();
			parent.BackColor = Color.Red;
			parent.ForeColor = Color.Blue;
			parent.FontData.Name = "Verdana";
			UiStyle child = new UiStyle();
			child.ForeColor = Color.Green;
			child.BaseStyle = parent;

			// The child sets only ForeColor; BackColor and the font name come from the parent.
			UiStyle resolved = child.ResolvedStyle;
			Assert.Equal(Color.Red, resolved.BackColor);
			Assert.Equal(Color.Green, resolved.ForeColor);
			Assert.Equal("Verdana", resolved.FontData.Name);

			// A later change of the base shows in the next resolution.
			parent.BackColor = Color.Yellow;
			Assert.Equal(Color.Yellow, child.ResolvedStyle.BackColor);

			// A child that blends its back color mixes it with the one it is applied over.
			child.BackColor = Color.FromArgb(0, 0, 100);
			child.BackOptions.ColorBlending = ColorBlending.Blend;
			// The expected colour equals the channel-by-channel average of the child's (0,0,100)
			// and the parent's Yellow (255,255,0), with halves dropped: (127,127,50).
			Assert.Equal(Color.FromArgb(127, 127, 50).ToArgb(), child.ResolvedStyle.BackColor.ToArgb());
		}

		[Fact]
		public void ResolvedStyleCarriesValuesFromEveryLevel()
		{
			UiStyle root = new UiStyle();
			root.Corners.RadiusX = 4;
			root.Border.Style = BorderStyle.Dashed;
			// Three levels deep: the root sets corner, border and font values, the middle sets
			// word wrap, and the leaf sets only its top border.
			root.FontData.GdiCharSet = 204;
			UiStyle middle = new UiStyle();
			middle.BaseStyle = root;
			middle.TextFormat.WordWrap = WordWrapping.Enabled;
			UiStyle leaf = new UiStyle();
			leaf.BaseStyle = middle;
			leaf.BorderTop.Style = BorderStyle.Double;

			UiStyle resolved = leaf.ResolvedStyle;
			Assert.Equal(4, resolved.Corners.RadiusX);
			// Border.Style on the root reaches each side, so the left side inherits Dashed while
			// the leaf's own top side keeps Double.
			Assert.Equal(BorderStyle.Dashed, resolved.BorderLeft.Style);
			Assert.Equal(BorderStyle.Double, resolved.BorderTop.Style);
			Assert.Equal(WordWrapping.Enabled, resolved.TextFormat.WordWrap);
			Assert.Equal(204, resolved.FontData.GdiCharSet);
		}

		[Fact]
		public void BaseStyleThatLoopsBackThrows()
		{
			UiStyle a = new UiStyle();
			UiStyle b = new UiStyle();
			b.BaseStyle = a;
			// Both a two-style cycle and a style set as its own base are refused.
			Assert.Throws<UiStyleBaseLoopException>(() => a.BaseStyle = b);
			Assert.Throws<UiStyleBaseLoopException>(() => a.BaseStyle = a);
		}

		[Fact]
		public void RemovingABaseStyleReconnectsItsChildrenToTheNextBase()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				UiStyle middle = new UiStyle();
				middle.BaseStyle = manager["Normal"];
				manager.Add(middle, "Middle");
				UiStyle leaf = new UiStyle();
				leaf.BaseStyle = middle;
				manager.Add(leaf, "Leaf");

				// Removing "Middle" does not leave "Leaf" without a base; it takes over Middle's
				// base, "Normal".
				manager.Remove("Middle");

				Assert.Same(manager["Normal"], leaf.BaseStyle);
			}
		}

		#endregion

		#region Change events

		[Fact]
		public void SettingAPropertyRaisesChangedWithThatProperty()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				ArrayList changes = new ArrayList();
				// Subscribe returns the named style with the handler already attached to it.
				UiStyle style = manager.Subscribe("Normal", delegate(object s, UiStyleChangedEventArgs e) { changes.Add(e.ChangedProperties); });

				style.BackColor = Color.Red;
				style.FontData.Bold = true;
				style.Border.Style = BorderStyle.Solid;

				// One event per change. Border.Style sets the four sides, so it raises four events
				// in the order left, top, right, bottom.
				Assert.Equal(new object[] {
					StyleProperties.BackColor, StyleProperties.FontBold,
					StyleProperties.BorderLeftStyle, StyleProperties.BorderTopStyle,
					StyleProperties.BorderRightStyle, StyleProperties.BorderBottomStyle }, changes.ToArray());
			}
		}

		[Fact]
		public void ManagerReportsRemovedClearedAndLoadedStyles()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				ArrayList events = new ArrayList();
				manager.StyleDisposing += delegate(object s, UiStyleEventArgs e) { events.Add("disposing " + e.Style.Name); };
				manager.StylesCleared += delegate(object s, EventArgs e) { events.Add("cleared"); };
				manager.StylesLoaded += delegate(object s, EventArgs e) { events.Add("loaded"); };
				manager.Add(new UiStyle(), "Mine");
				// Saved while "Mine" is still present, so loading the XML brings it back.
				string xml = manager.ToXml();

				manager.Remove("Mine");
				manager.FromXml(xml);

				// Removal raises disposing while the name can still be read. FromXml raises
				// cleared and then loaded, and raises no disposing events of its own for the
				// styles it replaces.
				Assert.Equal(new object[] { "disposing Mine", "cleared", "loaded" }, events.ToArray());
				Assert.True(manager.Contains("Mine"));
			}
		}

		[Fact]
		public void AssigningTheCurrentStylesBackKeepsThemInUse()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				int count = manager.Styles.Count;
				// Assigning the collection to itself must not clear it before copying it back.
				manager.Styles = manager.Styles;

				Assert.Equal(count, manager.Styles.Count);
				Assert.NotNull(manager["Hot"]);
			}
		}

		[Fact]
		public void UpdateBracketRaisesOneChangeForAllAtTheOuterEnd()
		{
			UiStyle style = new UiStyle();
			ArrayList changes = new ArrayList();
			style.Changed += delegate(object s, UiStyleChangedEventArgs e) { changes.Add(e.ChangedProperties); };

			// Brackets nest: a change is held back until the outermost EndUpdate, and it is then
			// reported as All rather than as the single property that changed.
			style.BeginUpdate();
			style.BeginUpdate();
			style.BackColor = Color.Red;
			style.EndUpdate();
			Assert.Empty(changes);
			style.EndUpdate();

			Assert.Equal(new object[] { StyleProperties.All }, changes.ToArray());
			// An EndUpdate without a matching BeginUpdate throws.
			Assert.Throws<UiStyleEndUpdateException>(() => style.EndUpdate());
		}

		[Fact]
		public void CloneDuringAnUpdateLeavesTheUpdateOpen()
		{
			// The test passes as long as cloning mid-update, closing the original's bracket and
			// disposing the copy all complete without throwing.
			UiStyle style = new UiStyle();
			style.BeginUpdate();
			UiStyle copy = (UiStyle)style.Clone();
			style.EndUpdate();
			copy.Dispose();
		}

		[Fact]
		public void DisabledEventsOfTheManagerSilenceItsStyles()
		{
			using (UiStyleManager manager = new UiStyleManager())
			{
				int count = 0;
				UiStyle style = manager.Subscribe("Hot", delegate(object s, UiStyleChangedEventArgs e) { count++; });
				// Clearing only the StyleChanged bit stops the handler from being called; setting
				// All again makes the next change report once.
				manager.EnabledEvents = UiStyleEvents.All & ~UiStyleEvents.StyleChanged;
				style.BackColor = Color.Red;
				Assert.Equal(0, count);

				manager.EnabledEvents = UiStyleEvents.All;
				style.BackColor = Color.Blue;
				Assert.Equal(1, count);
			}
		}

		[Fact]
		public void ResettingAPropertyRaisesOnlyWhenItWasSet()
		{
			UiStyle style = new UiStyle();
			ArrayList changes = new ArrayList();
			style.Changed += delegate(object s, UiStyleChangedEventArgs e) { changes.Add(e.ChangedProperties); };

			// Resetting a property that was never set raises nothing.
			style.ResetForeColor();
			Assert.Empty(changes);
			style.ForeColor = Color.Red;
			style.ResetForeColor();

			// Setting and then resetting each raise ForeColor. After the reset the colour is empty
			// and is no longer serialized.
			Assert.Equal(new object[] { StyleProperties.ForeColor, StyleProperties.ForeColor }, changes.ToArray());
			Assert.True(style.ForeColor.IsEmpty);
			Assert.False(style.ShouldSerializeForeColor());
		}

		[Fact]
		public void ChangedPropertiesReportTheSetPropertiesOfBothHalves()
		{
			UiStyle style = new UiStyle();
			style.TextFormat.TextTrimming = StringTrimming.Word;
			style.Corners.RadiusY = 3;

			// The flags set through the TextFormat and Corners parts are merged into one value on
			// the style, and the save flags match it.
			Assert.Equal(StyleProperties.FormatTextTrimming | StyleProperties.RadiusY, style.ChangedProperties);
			Assert.Equal(StyleProperties.FormatTextTrimming | StyleProperties.RadiusY, style.GetSaveFlags());
			Assert.True(style.Corners.ShouldSerializeRadiusY());
			// Only the radius that was set is serialized; RadiusX keeps its default.
			Assert.False(style.Corners.ShouldSerializeRadiusX());
		}

		#endregion
	}
}
