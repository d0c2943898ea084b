/*
 * Provides the property grid drop-down for picking a font name. EditValue fills an owner-drawn
 * list with the installed font family names, shows it through IWindowsFormsEditorService, and
 * returns whatever fontName holds once the drop-down closes. A click or the Enter key stores the
 * choice in the editor's fontName field, which the nested list writes directly. PaintValue reads
 * the same field to draw an "Ab" sample beside the value, and GetPaintValueSupported refreshes it
 * from the FontData being shown.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace DataDynamics.Shared
{

	internal class FontNameEditor:UITypeEditor
	{
		IWindowsFormsEditorService service;
		string objectName=null;
		/// <summary>
		/// Shared result slot. It is set from the incoming value, overwritten by a click or Enter
		/// in the list, and read by EditValue and PaintValue.
		/// </summary>
		string fontName = null;
		FontListBox listBox=null;

		public FontNameEditor()
		{
			listBox = new FontListBox(this);
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if(context != null && context.Instance != null)
			{
				return UITypeEditorEditStyle.DropDown;
			}
			return base.GetEditStyle (context);
		}

		public override bool GetPaintValueSupported(ITypeDescriptorContext context)
		{
			if(context != null && context.Instance != null)
			{
				FontData fd = context.Instance as FontData;
				if(fd != null)
				{
					// Side effect: remembers the displayed FontData's name so that PaintValue can
					// draw its sample.
					fontName = fd.Name;
				}
			}
			return true;
		}
		
		public override void PaintValue(PaintValueEventArgs e) 
		{
			if(listBox != null)
			{
				listBox.DrawFontSample( e.Graphics, Color.White, Color.Black, e.Bounds, "Ab", fontName);
			}
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if( value != null )
			{
				objectName = value.ToString();
			}
			else
			{
				objectName="";
			}
			// Starts as the current value, so closing the drop-down without a choice returns it
			// unchanged. A null value becomes the empty string.
			fontName = objectName;
			if(context != null && context.Instance != null && provider != null) 
			{
				service = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
				if(service != null) 
				{
					listBox.Height = 160;
					listBox.IntegralHeight=true;
					listBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
					// Removing the handler before adding it keeps exactly one subscription when
					// the same list is reused for a later edit.
					listBox.Click -= new EventHandler(OnFontSelected);
					listBox.Click += new EventHandler(OnFontSelected);
					System.Drawing.Text.InstalledFontCollection installedFonts = new System.Drawing.Text.InstalledFontCollection();
					FontFamily[] ff = installedFonts.Families;
					int count = ff.Length;
					listBox.Items.Clear();
					for( int i=0;i<count;i++)
					{
						listBox.Items.Add(ff[i].Name);
					}
					// Blocks until the drop-down is closed, so fontName already holds any
					// selection when it is returned below.
					service.DropDownControl(listBox);
				}
			}
			return fontName;
		}

		public void OnFontSelected(object sender, EventArgs e)
		{
			if(listBox != null)
			{
				fontName=listBox.SelectedItem as string;
				service.CloseDropDown();
				// The next edit gets a fresh list instead of the one just shown.
				listBox=new FontListBox(this);
			}
		}

		class FontListBox:ListBox
		{
			private const int WM_KEYDOWN = 0x0100;

			private FontNameEditor editor= null;

			public FontListBox(FontNameEditor editor) 
			{
				this.editor = editor;
				this.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			}

			public override bool PreProcessMessage(ref Message msg) 
			{
				if(msg.Msg==WM_KEYDOWN && (int)msg.WParam == (int)Keys.Enter && SelectedItem != null)
				{
					// Enter records the highlighted font as the result; the message still passes
					// on to the base handling.
					editor.fontName=SelectedItem.ToString();
				}
				return base.PreProcessMessage (ref msg);
			}

            protected override void OnMeasureItem(MeasureItemEventArgs e)
            {
                // Every row is 18 pixels high, which sets the sample and text sizes used in
                // OnDrawItem.
                e.ItemHeight = 18;
            }

            protected override void OnDrawItem(DrawItemEventArgs e)
            {
                string fn = Items[e.Index] as string;
                Rectangle bounds = e.Bounds;
                // The sample box is 1.4 times the row height. For an 18-pixel row that is 25
                // pixels, which Inflate shrinks to a 23 by 16 box one pixel in from the corner.
                int fr = (int)(bounds.Height * 1.4);
                e.DrawBackground();
                Rectangle sr = bounds;
                sr.Width = fr;
                sr.Inflate(-1, -1);
                DrawFontSample(e.Graphics, e.BackColor, e.ForeColor, sr, "Ab", fn);
                Pen log = new Pen(e.ForeColor);
                e.Graphics.DrawRectangle(log, sr);
                log.Dispose();
                Font f = null;
                try
                {
                    // The name text uses Tahoma at row height minus 6, which is 12 pixels for an
                    // 18-pixel row. If this font cannot be created, the row keeps only its sample.
                    f = new Font("Tahoma", (bounds.Height - 6), GraphicsUnit.Pixel);
                }
                catch (ArgumentException)
                {
                }
                if (f != null)
                {
                    Brush brush = new SolidBrush(e.ForeColor);
                    // The text starts 2 pixels after the sample box, at x+27 for an 18-pixel row.
                    RectangleF r = new RectangleF(bounds.X + fr + 2, bounds.Y, bounds.Width - fr - 2, bounds.Height);
                    StringFormat sf = new StringFormat();
                    sf.Alignment = StringAlignment.Near;
                    e.Graphics.DrawString(fn, f, brush, r, sf);
                    f.Dispose();
                    brush.Dispose();
                }
            }

            public void DrawFontSample(Graphics gr, Color backColor, Color foreColor, Rectangle bounds, string text, string fontName)
            {
                Brush brush = new SolidBrush(backColor);
                gr.FillRectangle(brush, bounds);
                brush.Dispose();
                if (fontName != null && fontName.Length > 0)
                {
                    Font font = null;
                    try
                    {
                        // The sample font is 2 pixels shorter than the box, so 14 pixels for a
                        // 16-pixel box. A null or empty name, or one the Font constructor rejects
                        // with ArgumentException, leaves just the filled background.
                        font = new Font(fontName, bounds.Height - 2, GraphicsUnit.Pixel);
                    }
                    catch (ArgumentException)
                    {
                    }
                    if (font != null)
                    {
                        brush = new SolidBrush(foreColor);
                        RectangleF r = new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height);
                        StringFormat sf = new StringFormat();
                        sf.Alignment = StringAlignment.Center;
                        gr.DrawString(text, font, brush, r, sf);
                        font.Dispose();
                        brush.Dispose();
                    }
                }
            }
		}
	}

}
