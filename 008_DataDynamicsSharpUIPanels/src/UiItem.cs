/*
 * UiItem holds the data for one entry of an items view: its text, description, tooltip, a user
 * tag, and eight image-list indices covering the normal, selected, hover and selected-hover looks
 * in both large and small lists. The item reaches its view only through the collection it is
 * attached to, so selection, repaint and edit calls do nothing while it is detached. A selection
 * requested while detached is remembered in a pending flag. That flag is applied when the
 * collection is assigned, or at the start of the next ComputeLayout. The view calls ComputeLayout
 * to fill the item's outer, image, text and highlight rectangles; the Image property chooses a
 * list entry from the current draw state, and the nested accessible object reports the item from
 * the same bounds and selection data.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using DataDynamics.Shared;

namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// Definition of an item that appears in an UiItemsView.
	/// </summary>
	[Description("Definition of an item that appears in an UiItemsView."), TypeConverter(typeof(UiItemTypeConverter))]
	public class UiItem
	{
		private string m_description = string.Empty;
		private bool m_enabled = true;
		private bool m_visible = true;
		private object m_tag;
		/// <summary>
		/// All image indices start at -1; Image uses an index only when it lies from 0 to the
		/// list's Count minus 1, so -1 means "fall back" or "no image".
		/// </summary>
		private int m_hotLargeIndex = -1;
		private int m_hotSmallIndex = -1;
		private int m_hotSelectedLargeIndex = -1;
		private int m_hotSelectedSmallIndex = -1;
		private int m_largeIndex = -1;
		private int m_selectedLargeIndex = -1;
		private int m_selectedSmallIndex = -1;
		private int m_smallIndex = -1;
		private string m_text = string.Empty;
		private string m_tooltipText = string.Empty;

		/// <summary>
		/// Owning collection; ItemsView is read through it, so a null here makes the item detached
		/// and every view-dependent call a no-op.
		/// </summary>
		private UiItemCollection m_collection;

		/// <summary>
		/// Chosen by the Enabled setter and by the internal DrawState setter; Image reads it to
		/// decide which index overrides the base one.
		/// </summary>
		private DrawState m_drawState;
		private AccessibleObject m_accObj;
		/// <summary>
		/// These four rectangles stay Rectangle.Empty until ComputeLayout runs; they are in the
		/// view's client coordinates, as the accessible Bounds converts them with
		/// RectangleToScreen.
		/// </summary>
		private Rectangle m_bounds = Rectangle.Empty;
		private Rectangle m_textBounds = Rectangle.Empty;
		private Rectangle m_imageBounds = Rectangle.Empty;
		private Rectangle m_highlightBounds = Rectangle.Empty;
		/// <summary>
		/// Set by the Selected setter while detached (true or false, so a later false cancels an
		/// earlier true) and consumed by the Items setter or ComputeLayout.
		/// </summary>
		private bool m_pendingSelection = false;

		/// <summary>
		/// Initializes a new instance of UiItem.
		/// </summary>
		[Description("Initializes a new instance of UiItem.")]
		public UiItem()
			: base()
		{
			m_text = "UiItem";
		}

		/// <summary>
		/// Initializes a new instance of UiItem and assigns the Text property.
		/// </summary>
		[Description("Initializes a new instance of UiItem and assigns the Text property.")]
		public UiItem(string text)
			: base()
		{
			// Text may be null here; ComputeLayout then treats the item as having no label.
			m_text = text;
		}

		/// <summary>
		/// Creates a duplicate of this UiItem.
		/// </summary>
		[Description("Creates a duplicate of this UiItem.")]
		public UiItem Clone()
		{
			// The copy is detached and receives only the properties assigned below. Draw state,
			// layout rectangles, Visible, selection and the two selected-hover indices keep their
			// defaults. Tag is assigned as a reference, so both items point to the same tag
			// object.
			UiItem result = new UiItem();
			result.Description = this.Description;
			// The copy has no view yet, so Selected reads false and this setter leaves its draw
			// state at Default or Disabled.
			result.Enabled = this.Enabled;
			result.HoverLargeImageIndex = this.HoverLargeImageIndex;
			result.HoverSmallImageIndex = this.HoverSmallImageIndex;
			result.LargeImageIndex = this.LargeImageIndex;
			result.SelectedLargeImageIndex = this.SelectedLargeImageIndex;
			result.SelectedSmallImageIndex = this.SelectedSmallImageIndex;
			result.SmallImageIndex = this.SmallImageIndex;
			result.Tag = this.Tag;
			result.Text = this.Text;
			result.TooltipText = this.TooltipText;
			return result;
		}

		#region Properties

		/// <summary>
		/// Created on first request and cached for the item's lifetime, so accessibility clients
		/// keep getting the same object.
		/// </summary>
		internal AccessibleObject AccessibilityObject
		{
			get
			{
				if (this.m_accObj == null)
				{
					m_accObj = new UiItemAccessibleObject(this);
				}
				return this.m_accObj;
			}
		}

		/// <summary>
		/// Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this Item to display.
		/// </summary>
		[Description("Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this Item to display.")]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor)), Localizable(true)]
		public int LargeImageIndex
		{
			get
			{
				return this.m_largeIndex;
			}
			set
			{
				this.m_largeIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this Item to display.
		/// </summary>
		[Description("Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this Item to display."), LocalizableAttribute(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int SmallImageIndex
		{
			get
			{
				return this.m_smallIndex;
			}
			set
			{
				this.m_smallIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this Item to display when this image is selected.
		/// </summary>
		[Description("Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this Item to display when this image is selected."), Localizable(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int SelectedSmallImageIndex
		{
			get
			{
				return this.m_selectedSmallIndex;
			}
			set
			{
				this.m_selectedSmallIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this Item to display when this image is selected.
		/// </summary>
		[Description("Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this Item to display when this image is selected."), Localizable(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int SelectedLargeImageIndex
		{
			get
			{
				return this.m_selectedLargeIndex;
			}
			set
			{
				this.m_selectedLargeIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this Item to display when this image is hot.
		/// </summary>
		[Description("Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this Item to display when this image is hot."), Localizable(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int HoverLargeImageIndex
		{
			get
			{
				return this.m_hotLargeIndex;
			}
			set
			{
				this.m_hotLargeIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this Item to display when this image is hot.
		/// </summary>
		[Description("Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this Item to display when this image is hot."), Localizable(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int HoverSmallImageIndex
		{
			get
			{
				return this.m_hotSmallIndex;
			}
			set
			{
				this.m_hotSmallIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this selected Item to display when this image is hot.
		/// </summary>
		[Description("Gets or sets the index into the LargeImageList of the UiItemsViewContainer for this selected Item to display when this image is hot."), Localizable(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int SelectedHoverLargeImageIndex
		{
			get
			{
				return this.m_hotSelectedLargeIndex;
			}
			set
			{
				this.m_hotSelectedLargeIndex = value;
			}
		}

		/// <summary>
		/// Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this selected Item to display when this image is hot.
		/// </summary>
		[Description("Gets or sets the index into the SmallImageList of the UiItemsViewContainer for this selected Item to display when this image is hot."), Localizable(true)]
		[DefaultValue(-1), TypeConverter(typeof(UiItemImageIndexTypeConverter)), Editor(typeof(UiImageIndexTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public int SelectedHoverSmallImageIndex
		{
			get
			{
				return this.m_hotSelectedSmallIndex;
			}
			set
			{
				m_hotSelectedSmallIndex = value;
			}
		}

		/// <summary>
		/// Gets of sets if this UiItem is Selected.
		/// </summary>
		[Description("Gets of sets if this UiItem is Selected."), Localizable(true), DefaultValue(false)]
		public bool Selected
		{
			get
			{
				// Selection lives in the owning view, not in the item, so the answer depends on
				// the view's SelectionType; a detached item always reads false.
				UiItemsView owner = this.ItemsView;

				if (owner == null)
					return false;
				switch (owner.SelectionType)
				{
					case SelectionType.None:
						return false;
					case SelectionType.Single:
						return owner.SelectedItem == this;
					case SelectionType.Multiple:
						return owner.SelectedItems.Contains(this);
					default:
						return false;
				}
			}
			set
			{
				// While detached the request is only recorded; the Items setter or ComputeLayout
				// applies it later.
				UiItemsView owner = this.ItemsView;
				if (owner == null)
				{
					m_pendingSelection = value;
					return;
				}
				// SelectionType.None and any other value fall through the switch, so setting
				// Selected then has no effect.
				switch (owner.SelectionType)
				{
					case SelectionType.Single:
						// Clearing happens only when this item is the one selected, so setting
						// false on an unselected item leaves another item's selection alone.
						if (value)
							owner.SelectedItem = this;
						else if (owner.SelectedItem == this)
							owner.SelectedItem = null;
						break;
					case SelectionType.Multiple:
						if (value)
							owner.SelectedItems.Add(this);
						else if (owner.SelectedItems.Contains(this))
							owner.SelectedItems.Remove(this);
						break;
				}
			}
		}

		/// <summary>
		/// Gets or sets if this UiItem is to appear disabled.
		/// </summary>
		[Description("Gets or sets if this UiItem is to appear disabled."), DefaultValue(true), Localizable(true)]
		public bool Enabled
		{
			get
			{
				return this.m_enabled;
			}
			set
			{
				// Enabling picks Selected or Default from the current selection, which also
				// replaces a Hot state; disabling forces Disabled, which Image treats as the base
				// index.
				this.m_enabled = value;
				if (this.m_enabled)
					this.m_drawState = this.Selected ? DrawState.Selected : DrawState.Default;
				else
					this.m_drawState = DrawState.Disabled;
				// Only a repaint is requested, because enabling does not change the item's size or
				// position.
				if (this.ItemsView != null)
					this.ItemsView.Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets if this UiItem is Visible.
		/// </summary>
		[Description("Gets or sets if this UiItem is Visible."), DefaultValue(true), Localizable(true)]
		public bool Visible
		{
			get
			{
				return this.m_visible;
			}
			set
			{
				// Visibility can move the other items, so the view is asked to redo its layout
				// rather than just repaint.
				this.m_visible = value;
				if (this.ItemsView != null)
					this.ItemsView.RefreshLayout(true);
			}
		}

		/// <summary>
		/// Gets or sets the user defined data for this UiItem.
		/// </summary>
		[Description("Gets or sets the user defined data for this UiItem."), TypeConverter(typeof(StringConverter)), DefaultValue(null)]
		public object Tag
		{
			get
			{
				return this.m_tag;
			}
			set
			{
				this.m_tag = value;
			}
		}

		/// <summary>
		/// Gets or sets the Text associated with this UiItem.
		/// </summary>
		[Description("Gets or sets the Text associated with this UiItem."), Localizable(true), DefaultValue(null)]
		public string Text
		{
			get
			{
				return this.m_text;
			}
			set
			{
				// The setter only invalidates the view; the item's rectangles are not recomputed
				// here, only by the next ComputeLayout call.
				this.m_text = value;
				if (this.ItemsView != null)
					this.ItemsView.Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the Description associated with the UiItem.
		/// </summary>
		[Description("Gets or sets the Description associated with the UiItem."), Localizable(true), DefaultValue(null)]
		public string Description
		{
			get
			{
				return this.m_description;
			}
			set
			{
				this.m_description = value;
			}
		}

		/// <summary>
		/// Gets or sets the Tooltip text that will be associated with this UiItem.
		/// </summary>
		[Description("Gets or sets the Tooltip text that will be associated with this UiItem."), Localizable(true), DefaultValue(null)]
		public string TooltipText
		{
			get
			{
				return this.m_tooltipText;
			}
			set
			{
				this.m_tooltipText = value;
			}
		}
		#endregion

		#region Methods

		/// <summary>
		/// Ensures that the UiItem is visible, expanding and scrolling the UiItemsView as necessary.
		/// </summary>
		[Description("Ensures that the UiItem is visible, expanding and scrolling the UiItemsView as necessary.")]
		public void EnsureVisible()
		{
			// Like BeginEdit and EndEdit below, this is a no-op while the item is not in a
			// collection with a view.
			if (ItemsView != null)
				ItemsView.EnsureItemVisible(this);
		}

		/// <summary>
		/// Initiates the editing of the UiItem Label.
		/// </summary>
		[Description("Initiates the editing of the UiItem Label.")]
		public void BeginEdit()
		{
			if (ItemsView != null)
				ItemsView.BeginLabelEdit(this);
		}

		/// <summary>
		/// Ends the editing of the UiItem label.
		/// </summary>
		[Description("Ends the editing of the UiItem label.")]
		public void EndEdit(bool cancel)
		{
			if (ItemsView != null)
				ItemsView.EndLabelEdit(this, cancel);
		}

		#endregion

		#region Internal Properties

		internal DrawState DrawState
		{
			get
			{
				return this.m_drawState;
			}
			set
			{
				this.m_drawState = value;
			}
		}

		internal UiItemCollection Items
		{
			get
			{
				return this.m_collection;
			}
			set
			{
				this.m_collection = value;
				// Once attached, the remembered selection is applied through the Selected setter.
				// The flag stays set if that did not take, for example when the view's
				// SelectionType is None or the collection has no view. In that case ComputeLayout
				// tries again once.
				if (this.m_collection != null && this.m_pendingSelection)
				{
					this.Selected = true;
					this.m_pendingSelection = !this.Selected;
				}
			}
		}

		/// <summary>
		/// Gets the size of the UiItem.
		/// </summary>
		[Description("Gets the size of the UiItem.")]
		public Size Size
		{
			// Size and Location come from the last ComputeLayout and are zero before the first
			// layout.
			get
			{
				return this.m_bounds.Size;
			}
		}

		/// <summary>
		/// Gets the location of the UiItem within the UiItemsView.
		/// </summary>
		[Description("Gets the location of the UiItem within the UiItemsView.")]
		public Point Location
		{
			get
			{
				return this.m_bounds.Location;
			}
		}

		internal Rectangle Bounds
		{
			get
			{
				return this.m_bounds;
			}
			set
			{
				this.m_bounds = value;
			}
		}

		internal Rectangle HighlightBounds
		{
			get
			{
				return this.m_highlightBounds;
			}
			set
			{
				this.m_highlightBounds = value;
			}
		}

		internal Rectangle ImageBounds
		{
			get
			{
				return this.m_imageBounds;
			}
			set
			{
				this.m_imageBounds = value;
			}
		}

		internal Rectangle TextBounds
		{
			get
			{
				return this.m_textBounds;
			}
			set
			{
				this.m_textBounds = value;
			}
		}
		/// <summary>
		/// Gets the current Image that should be displayed for this UiItem.
		/// </summary>
		internal Image Image
		{
			get
			{
				// The large or small list is chosen by the view's LargeIcons flag; null is
				// returned when detached or when the chosen list is null.
				UiItemsView owner = this.ItemsView;
				if (owner != null)
				{
					if (owner.LargeIcons)
					{
						if (owner.LargeImageList != null)
						{
							// The base index gives the starting image, and each state case below
							// overrides it only with an in-range index. With 5 images, state Hot,
							// Selected true, hot-selected index -1 and hot index 3, the result is
							// image 3; if the hot index were also -1, the base image would stay.
							Image image = null;
							if (this.m_largeIndex >= 0 && this.m_largeIndex < owner.LargeImageList.Images.Count)
								image = owner.LargeImageList.Images[this.m_largeIndex];
							switch (this.m_drawState)
							{
								// The Selected state uses the selected index without checking the
								// Selected property, whereas Default checks Selected first.
								// Disabled has no case and keeps the base image.
								case DrawState.Selected:
									if (this.m_selectedLargeIndex >= 0 && this.m_selectedLargeIndex < owner.LargeImageList.Images.Count)
										image = owner.LargeImageList.Images[this.m_selectedLargeIndex];
									break;
								case DrawState.Hot:
									if (this.Selected && this.m_hotSelectedLargeIndex >= 0 && this.m_hotSelectedLargeIndex < owner.LargeImageList.Images.Count)
										image = owner.LargeImageList.Images[this.m_hotSelectedLargeIndex];
									else if (this.m_hotLargeIndex >= 0 && this.m_hotLargeIndex < owner.LargeImageList.Images.Count)
										image = owner.LargeImageList.Images[this.m_hotLargeIndex];
									break;
								case DrawState.Default:
									if (this.Selected && this.m_selectedLargeIndex >= 0 && this.m_selectedLargeIndex < owner.LargeImageList.Images.Count)
										image = owner.LargeImageList.Images[this.m_selectedLargeIndex];
									break;
							}
							return image;
						}
					}
					else
					{
						if (owner.SmallImageList != null)
						{
							Image image = null;
							if (this.m_smallIndex >= 0 && this.m_smallIndex < owner.SmallImageList.Images.Count)
								image = owner.SmallImageList.Images[this.m_smallIndex];
							switch (this.m_drawState)
							{
								case DrawState.Selected:
									if (this.m_selectedSmallIndex >= 0 && this.m_selectedSmallIndex < owner.SmallImageList.Images.Count)
										image = owner.SmallImageList.Images[this.m_selectedSmallIndex];
									break;
								case DrawState.Hot:
									if (this.Selected && this.m_hotSelectedSmallIndex >= 0 && this.m_hotSelectedSmallIndex < owner.SmallImageList.Images.Count)
										image = owner.SmallImageList.Images[this.m_hotSelectedSmallIndex];
									else if (this.m_hotSmallIndex >= 0 && this.m_hotSmallIndex < owner.SmallImageList.Images.Count)
										image = owner.SmallImageList.Images[this.m_hotSmallIndex];
									break;
								case DrawState.Default:
									if (this.Selected && this.m_selectedSmallIndex >= 0 && this.m_selectedSmallIndex < owner.SmallImageList.Images.Count)
										image = owner.SmallImageList.Images[this.m_selectedSmallIndex];
									break;
							}
							return image;
						}
					}
				}
				return null;
			}

		}

		/// <summary>
		/// Gets the UiItemsView that contains this UiItem.
		/// </summary>
		[Description("Gets the UiItemsView that contains this UiItem."), Browsable(false)]
		public UiItemsView ItemsView
		{
			get
			{
				if (this.m_collection != null)
					return this.m_collection.ItemsView;
				return null;
			}
		}
		#endregion

		#region Internal Methods

		/// <summary>
		/// Requires an attached view, since ItemsView is dereferenced without a check, plus a
		/// non-null styleInfo and Graphics. It always returns true. It writes the bounds, image,
		/// text and highlight rectangles that Image, the accessible object and the view read.
		/// </summary>
		internal bool ComputeLayout(Point point, Size size, Graphics g, UiStyleInfo styleInfo)
		{
			// The flag is cleared before trying, so a pending selection gets exactly this one more
			// attempt.
			if (m_pendingSelection)
			{
				m_pendingSelection = false;
				Selected = true;
			}
			// A null or empty Text counts as no label, as does the ImageOnly display style;
			// TextOnly suppresses the image in the same way.
			bool hasLabel = this.ItemsView.ItemDisplay != DisplayStyle.ImageOnly && this.m_text != null && this.m_text.Length > 0;
			bool hasImage = this.ItemsView.ItemDisplay != DisplayStyle.TextOnly && this.Image != null;

			this.m_bounds.Location = point;
			this.m_bounds.Size = size;
			// The height starts at 15; the image branch then replaces it outright, while the label
			// branch below can only grow it.
			this.m_bounds.Height = 15;

			if (hasImage)
			{
				// Sunken rendering needs one extra pixel in each direction, and the label
				// measurement gets the same treatment.
				this.m_imageBounds.Size = this.Image.Size;
				if (this.ItemsView.SunkenImageText)
				{
					this.m_imageBounds.Height += 1;
					this.m_imageBounds.Width += 1;
				}
				this.m_imageBounds.X = point.X + styleInfo.ContentOffsetLeft + 2;
				this.m_imageBounds.Y = point.Y + styleInfo.ContentOffsetTop + 2;

				// Example: a 16-pixel-high image with top and bottom offsets of 3 gives 16 + 3 + 3
				// + 4 = 26.
				this.m_bounds.Height = m_imageBounds.Height + styleInfo.ContentOffsetBottom + styleInfo.ContentOffsetTop + 4;

				if (this.m_bounds.Height > size.Height)
					size.Height = this.m_bounds.Height;
			}
			else
			{
				// An empty image rectangle placed at the content origin gives width 0 to the
				// text-width arithmetic and a real corner to the highlight union.
				this.m_imageBounds = Rectangle.Empty;
				this.m_imageBounds.X = point.X + styleInfo.ContentOffsetLeft;
				this.m_imageBounds.Y = point.Y + styleInfo.ContentOffsetTop;
			}

			if (hasLabel)
			{
				StringFormat format = new StringFormat();
				// No-wrap is applied only when both the view's WrapText is off and the resolved
				// style says no word wrapping.
				if (!this.ItemsView.WrapText && styleInfo.QueriedStyle.ResolvedStyle.TextFormat.WordWrap ==
					WordWrapping.None)
					format.FormatFlags |= StringFormatFlags.NoWrap;

				Font font = this.ItemsView.Font;
				try
				{
					// The style font is preferred; the view's font is used when the style gives no
					// font data, when conversion returns null, or when the font object has been
					// disposed.
					if (styleInfo.QueriedStyle.ResolvedStyle.FontData != null)
					{
						font = TabPainter.ToFont(styleInfo.QueriedStyle.ResolvedStyle.FontData);
						if (font == null) font = this.ItemsView.Font;
					}
				}
				catch (ObjectDisposedException)
				{
					font = this.ItemsView.Font;
				}

				// The text is measured against the width left over after the image: with bounds
				// 200 wide and an image 17 wide, the limit is 183.
				Size labelSize = g.MeasureString(m_text, font, this.m_bounds.Width - this.m_imageBounds.Width, format).ToSize();
				if (this.ItemsView.SunkenImageText)
				{
					labelSize.Height += 1;
					labelSize.Width += 1;
				}
				this.m_textBounds.Width = this.m_bounds.Width - this.m_imageBounds.Width;

				// The text width is the leftover width, shrunk to the measured width plus both
				// offsets plus 10 when that is smaller. A 60-pixel label with offsets 4 and 4
				// gives 78, which is under 183, so the width is 78.
				if (labelSize.Width + styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight + 10 < this.m_textBounds.Width)
					this.m_textBounds.Width = labelSize.Width + styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight + 10;
				this.m_textBounds.Height = labelSize.Height;

				// The height grows to fit the label plus vertical offsets but is never reduced
				// here.
				if (this.m_bounds.Height < labelSize.Height + styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom)
					this.m_bounds.Height = labelSize.Height + styleInfo.ContentOffsetTop + styleInfo.ContentOffsetBottom;

				if (hasImage)
				{
					switch (this.ItemsView.ImagePosition)
					{
						// Text goes below the image, separated by ImageTextSpacing, and the height
						// is recomputed from image top to text bottom. With point.Y 0, top offset
						// 3, image Y 5 and height 17, spacing 4 and text height 14: text Y is 26
						// and its bottom 40. The height is then 40 + 3 - (5 - 3) + 4 = 45.
						case ImagePosition.Above:
							this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft;
							this.m_textBounds.Y = this.m_imageBounds.Bottom + this.ItemsView.ImageTextSpacing;
							this.m_bounds.Height = this.m_textBounds.Bottom + styleInfo.ContentOffsetBottom - (this.m_imageBounds.Top - styleInfo.ContentOffsetTop) + 4;
							break;
						// Text takes the top slot and the image is moved below it; the height runs
						// from the bounds top to the image bottom.
						case ImagePosition.Below:
							this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft;
							this.m_textBounds.Y = point.Y + styleInfo.ContentOffsetTop;
							this.m_imageBounds.Y = this.m_textBounds.Bottom + this.ItemsView.ImageTextSpacing;
							this.m_bounds.Height = this.m_imageBounds.Bottom + styleInfo.ContentOffsetBottom - (this.m_bounds.Top - styleInfo.ContentOffsetTop) + 4;
							break;
						// The text is centred vertically in the current height. Left to right, the
						// image keeps its place and the text follows it; right to left, the text
						// starts at the left and the image is placed after it.
						case ImagePosition.Near:
							this.m_textBounds.Y = point.Y + styleInfo.ContentOffsetTop + (this.m_bounds.Height - labelSize.Height) / 2;
							if (this.ItemsView.RightToLeft == RightToLeft.Yes)
							{
								this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft;
								this.m_imageBounds.X = this.m_textBounds.Right + this.ItemsView.ImageTextSpacing;
							}
							else
							{
								this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft + this.m_imageBounds.Width + this.ItemsView.ImageTextSpacing;
							}
							break;
						// The mirror of Near: left to right, the text comes first and the image
						// after it, while right to left keeps the image first.
						case ImagePosition.Far:
							this.m_textBounds.Y = point.Y + (this.m_bounds.Height - labelSize.Height) / 2;
							if (this.ItemsView.RightToLeft == RightToLeft.No)
							{
								this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft;
								this.m_imageBounds.X = this.m_textBounds.Right + this.ItemsView.ImageTextSpacing;
							}
							else
							{
								this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft + this.m_imageBounds.Width + this.ItemsView.ImageTextSpacing;
							}
							break;
					}
				}
				else
				{
					// Without an image the text sits at the content origin.
					this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft;
					this.m_textBounds.Y = point.Y + styleInfo.ContentOffsetTop;
				}
			}
			else
			{
				// Without a label, an empty text rectangle at the content origin keeps the width
				// sums and the highlight union well defined.
				m_textBounds = Rectangle.Empty;
				this.m_textBounds.X = point.X + styleInfo.ContentOffsetLeft;
				this.m_textBounds.Y = point.Y + styleInfo.ContentOffsetTop;
			}

			// A List layout keeps the width it was given and only shifts the content for
			// alignment, whereas Horizontal and Vertical shrink the width to the content.
			switch (this.ItemsView.LayoutFlow)
			{
				case LayoutType.List:
					switch (this.ItemsView.ItemAlignment)
					{
						case AlignType.Center:
							// When stacked, the image and text are each centred independently
							// within the width less both offsets.
							if (this.ItemsView.ImagePosition == ImagePosition.Above || this.ItemsView.ImagePosition == ImagePosition.Below)
							{
								m_imageBounds.X = (this.m_bounds.Width - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight - m_imageBounds.Width) / 2 + this.m_bounds.X;
								m_textBounds.X = (this.m_bounds.Width - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight - m_textBounds.Width) / 2 + this.m_bounds.X;
							}
							else
							{
								// When side by side, both move by half the free space to the right
								// of the content: with bounds Right 200 and content right 120,
								// each shifts by 40.
								int shiftby = this.m_bounds.Right - Math.Max(this.m_textBounds.Right, this.m_imageBounds.Right);
								shiftby /= 2;
								this.m_textBounds.X += shiftby;
								this.m_imageBounds.X += shiftby;
							}
							break;
						case AlignType.Far:
							if (this.ItemsView.RightToLeft == RightToLeft.No)
							{
								// Left to right, Far pushes the content toward the right edge,
								// less both offsets and one pixel; right to left, Far leaves the
								// content where Near/Far placement put it.
								int shiftby = this.m_bounds.Right - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight - Math.Max(this.m_textBounds.Right, this.m_imageBounds.Right) - 1;
								this.m_textBounds.X += shiftby;
								this.m_imageBounds.X += shiftby;
							}
							break;
						case AlignType.Near:
							if (this.ItemsView.RightToLeft == RightToLeft.Yes)
							{
								// Right to left, Near means the right side, so the content is
								// shifted the same way as Far in left to right, minus the extra
								// pixel.
								int shiftby = this.m_bounds.Right - styleInfo.ContentOffsetLeft - styleInfo.ContentOffsetRight - Math.Max(this.m_textBounds.Right, this.m_imageBounds.Right);
								this.m_textBounds.X += shiftby;
								this.m_imageBounds.X += shiftby;
							}
							break;
					}
					break;
				case LayoutType.Horizontal:
				case LayoutType.Vertical:
					// Example: text 78 wide, image 17 wide and offsets 4 and 4 give 78 + 17 + 4 +
					// 8 = 107.
					this.m_bounds.Width = this.m_textBounds.Width + this.m_imageBounds.Width + 4 + styleInfo.ContentOffsetLeft + styleInfo.ContentOffsetRight;
					break;
			}

			switch (this.ItemsView.ItemHighlight)
			{
				case ItemHighlightStyle.Full:
					m_highlightBounds = this.m_bounds;
					break;
				case ItemHighlightStyle.TextAndImage:
					// This is the smallest rectangle covering both parts. When one part is absent,
					// its empty rectangle at the content origin still pulls the union's corner
					// there.
					this.m_highlightBounds = Rectangle.FromLTRB(Math.Min(this.m_textBounds.Left, this.m_imageBounds.Left), Math.Min(this.m_textBounds.Top, this.m_imageBounds.Top), Math.Max(this.m_textBounds.Right, this.m_imageBounds.Right), Math.Max(this.m_textBounds.Bottom, this.m_imageBounds.Bottom));
					break;
				case ItemHighlightStyle.TextOnly:
					if (hasLabel)
						this.m_highlightBounds = this.m_textBounds;
					else
						this.m_highlightBounds = Rectangle.Empty;
					break;
				case ItemHighlightStyle.ImageOnly:
					if (hasImage)
					{
						this.m_highlightBounds = this.m_imageBounds;
						// The image highlight extends 2 pixels beyond the image on every side.
						this.m_highlightBounds.Inflate(2, 2);
					}
					else
						this.m_highlightBounds = Rectangle.Empty;
					break;
				case ItemHighlightStyle.None:
					m_highlightBounds = Rectangle.Empty;
					break;
			}
			return true;
		}
		#endregion

		#region XAcc

		/// <summary>
		/// Every member reads the item's ItemsView without a null check, so it expects the item to
		/// be attached to a view.
		/// </summary>
		private class UiItemAccessibleObject : AccessibleObject
		{
			UiItem m_item;
			public UiItemAccessibleObject(UiItem item)
			{
				this.m_item = item;
			}

			public override AccessibleObject Parent
			{
				get
				{
					return m_item.ItemsView.AccessibilityObject;
				}
			}

			public override Rectangle Bounds
			{
				get
				{
					// Item bounds are in view client coordinates and are converted here to the
					// screen coordinates accessibility clients expect.
					Rectangle ret = this.m_item.ItemsView.RectangleToScreen(this.m_item.Bounds);
					return ret;
				}
			}

			public override string Name
			{
				get
				{
					return this.m_item.Text;
				}
			}

			public override AccessibleRole Role
			{
				get
				{
					// Without selection, items act like buttons; otherwise they are reported as
					// list items.
					if (this.m_item.ItemsView.SelectionType == SelectionType.None)
						return AccessibleRole.PushButton;
					return AccessibleRole.ListItem;
				}
			}

			public override AccessibleStates State
			{
				get
				{
					// Checks run in order and the first match wins: invisible, then the view's
					// focused item, then (with no selection) the enabled current item, then a
					// selected item. Anything else is reported as selectable and focusable.
					if (!this.m_item.Visible)
						return base.State | AccessibleStates.Invisible;
					else if (this.m_item.ItemsView.FocusedItem == this.m_item)
						return base.State | AccessibleStates.Selected | AccessibleStates.Focused;
					else if (this.m_item.ItemsView.SelectionType == SelectionType.None)
					{
						if (this.m_item.Enabled && this.m_item.ItemsView.CurrentItem == this.m_item)
							return base.State | AccessibleStates.Selected | AccessibleStates.Focused;
					}
					else if (this.m_item.ItemsView.SelectedItem == this.m_item || this.m_item.ItemsView.SelectedItems.Contains(this.m_item))
						return base.State | AccessibleStates.Selected | AccessibleStates.Focused;
					return base.State | AccessibleStates.Selectable | AccessibleStates.Focusable;

				}
			}
		}
		#endregion
	}
}
