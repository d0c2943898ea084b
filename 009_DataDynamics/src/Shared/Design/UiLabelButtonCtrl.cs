/*
 * A button that edits an integer enumeration value. LabelItems maps values to display text, and
 * once the edited property is assigned, the content area shows the text for EnumValue. The
 * drop-down is a UiLabelListBoxCtrl given the same table, style and value. A left double-click on
 * the content area steps to the next key, and a pick from the list copies the list's value back.
 * Both paths raise the style-changed event.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.Shared.Design
{
    [ToolboxItem(false)]
    public class UiLabelButtonCtrl : UiButtonCtrl
    {
        Hashtable labelItems;
        int sampleWidth = 0;

        public UiLabelButtonCtrl()
        {
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Hashtable LabelItems
        {
            get {return labelItems;}
            set {labelItems = value;}
        }

        public int SampleWidth
        {
            get {return sampleWidth;}
            set {sampleWidth = value;}
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            // The live button state is read, and the cursor position is converted to client
            // coordinates, because the double-click event carries no position.
            if (Control.MouseButtons == MouseButtons.Left) {
                Point pt = PointToClient(Control.MousePosition);
                if (ContentRect.Contains(pt.X, pt.Y)) {
                    SelectNextValue();
                }
            }
            base.OnDoubleClick(e);
        }

        protected override void ResetValue()
        {
            // Zero is the value shown after a reset; the text drawn for it depends on LabelItems.
            EnumValue = 0;
        }

        protected override Control CreateDropDownControl()
        {
            UiLabelListBoxCtrl list = new UiLabelListBoxCtrl();

            list.EditedStyle = EditedStyle;
            list.EditedProperty = EditedProperty;
            list.LabelItems = LabelItems;
            list.EnumValue = EnumValue;
            list.SampleWidth = SampleWidth;
            list.StylePropertyChanged += new UiStyleChangedEventHandler(OnItemPicked);

            return list;
        }

        protected override void OnEditedStyleChanged()
        {
            Invalidate();
        }

        protected override void DrawContent(Graphics gr, Drawing dr, Rectangle rcContent, UiStyle style)
        {
            base.DrawContent (gr, dr, rcContent, style);

            // Text is drawn only while the property is assigned, so an unset property shows just
            // the empty content box.
            if (IsPropertySet()) {
                string displayText = GetDisplayText ();
                if (displayText != null) {
                    StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
                    sf.LineAlignment = StringAlignment.Center;

                    Rectangle r = rcContent;
                    // The text is inset 2 pixels from the left edge and centred vertically, with
                    // no wrapping.
                    r.X += 2;
                    r.Width -= 2;
                    gr.DrawString (displayText, Font, SystemBrushes.ControlText, r, sf);
                }
            }
        }

        protected virtual bool HasDisplayText()
        {
            // Keys are compared as boxed ints, so only int keys can match EnumValue.
            return labelItems != null && labelItems.Contains (EnumValue);
        }

        protected virtual string GetDisplayText()
        {
            string s = null;
            if (labelItems != null && labelItems.Contains (EnumValue)) {
                s = labelItems [EnumValue].ToString();
            }
            return s;
        }

        protected virtual void OnItemPicked(object sender, UiStyleChangedEventArgs e)
        {
            // The value is read from the hosted control rather than from the event arguments, so
            // the drop-down must implement IValuePicker.
            EnumValue = (HostedControl as IValuePicker).EnumValue;
            NotifyStyleChanged();
            Invalidate();
        }

        protected virtual void SelectNextValue()
        {
            if (labelItems != null) {
                bool next = false;

                // A null Key marks an entry that has not been found yet.
                DictionaryEntry firstEntry = new DictionaryEntry (null, null);
                DictionaryEntry nextEntry = new DictionaryEntry (null, null);

                // The order is the Hashtable's enumeration order, not the order in which items
                // were added.
                IDictionaryEnumerator de = labelItems.GetEnumerator();
                while (de.MoveNext()) {
                    DictionaryEntry entry = (DictionaryEntry)de.Current;

                    if (next) {
                        nextEntry = entry;
                        break;
                    }

                    if (firstEntry.Key == null) {
                        firstEntry = entry;
                    }

                    Debug.Assert (entry.Key is int);
                    if ((int)entry.Key == EnumValue) {
                        next = true;
                    }
                }

                // When EnumValue matches the last enumerated key, or no key at all, the loop ends
                // without a next entry and wraps to the first. With keys enumerated as 5, 9, 2 and
                // EnumValue 2, the result is 5. An empty table leaves both keys null and changes
                // nothing.
                if (nextEntry.Key == null) {
                    nextEntry = firstEntry;
                }

                if (nextEntry.Key != null) {
                    EnumValue = (int)nextEntry.Key;
                    NotifyStyleChanged();
                }
            }
        }
    }
}
