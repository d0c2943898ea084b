/*
 * Turns barcode data, given as a byte array or as text, into drawn output. The Data setter stores
 * bytes, EnsureConverted runs the subclass's OnCodeConv once per new value, AdjustLayout takes the
 * symbol size from OnAdjustSize and adds an extra band unless HideText is set, and PaintImage
 * paints the background and band and then calls OnDrawImage. RenderMetafile and RenderAtDpi run
 * that sequence into an in-memory metafile, while RenderTo paints onto a caller's Graphics using
 * sizes already computed. DpiX equal to -1 switches drawing to millimetre page units with
 * coordinates in 1/1000 mm; any other value means pixels. Static helpers parse and format
 * dimension strings with unit suffixes.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Globalization;

using System.Text;
using System.Text.RegularExpressions;
using System.Resources;
using Base;

namespace Barcode
{
	/// <summary>
	/// バーコードの親クラスです。
	/// </summary>
	internal class BarcodeRenderer
	{
		// 2バイトコードデータの文字設定値
		/// <summary>漢字全角スペース</summary>
		protected const char RangeStartChar = (char)0x2000;
		/// <summary>漢字全角スペース-1</summary>
		protected const char RangeEndChar = (char)0x200F;
		/// <summary>継続符</summary>
		protected const short EscapeCode = (short)0x1F10;

		// ピクチャボックスの作成に必要な内部的なデータ
		// 共通に必要なデータ
		/// <summary>バーコードデータ</summary>
		protected object Value = null;
		/// <summary>変換済みバーコードデータ</summary>
		protected bool Converted;
		/// <summary>バーコードデータがbyte配列型か、文字列かを判別</summary>
		protected bool IsByteArray;
		/// <summary>Bitmap作成かどうか</summary>
		public bool HideText = false;
		/// <summary>TestBitmap生成</summary>
		public bool AutoSize = false;
		/// <summary>シンボルタイプ</summary>
		public string Label;
		/// <summary>幅</summary>
		public int OriginX;
		/// <summary>高さ</summary>
		public int OriginY;
		/// <summary>モジュール幅</summary>
		public int ModuleWidth;
		/// <summary>余白（左）</summary>
		public int Spacing;
		/// <summary>バーの高さ</summary>
		public int BarHeight;
		/// <summary>横方向のdpi</summary>
		public int DpiX;
		/// <summary>縦方向のdpi</summary>
		public int DpiY;
		/// <summary>縦横倍率</summary>
		public int ScalePercent;
		/// <summary>Metaflleのサイズ</summary>
		public System.Drawing.Size SymbolSize;
		/// <summary>Metaflleの測定単位</summary>
		public GraphicsUnit Unit;
		/// <summary>文字色</summary>
		public Color ForeColor;
		/// <summary>背景色</summary>
		public Color BackColor;
		/// <summary>プリントの向き</summary>
		public Rotation Rotation;
		/// <summary>内容領域のサイズ</summary>
		public System.Drawing.Size BaseSize;
		/// <summary>ラインを含む領域のサイズ</summary>
		public System.Drawing.Size LayoutSize;
		/// <summary>ラインを含めて回転を考慮した領域のサイズ</summary>
		public System.Drawing.Size ImageSize;
		/// <summary>モジュールに省略文字が入ることの許容%</summary>
		public int Precision = 0;
		/// <summary>モジュールに省略文字が入る時のポジション</summary>
		public Placement TextAlign;
		/// <summary>文字が拡大縮小可能かどうかのフラグ</summary>
		public bool ShowText = false;
		/// <summary>フォント</summary>
		public Font TextFont;

		// サブクラスで自由に使用できる汎用プロパティ
		/// <summary>バーコードを構成するモジュール列</summary>
		protected byte[] ByteData;
		/// <summary>ラインを構成するモジュール列</summary>
		protected byte[] RawBytes;
		/// <summary>文字列</summary>
		protected string Text;
		/// <summary>モジュール数</summary>
		protected int TextWidth;
		/// <summary>描画に使用するGraphicsオブジェクト</summary>
		protected Graphics Canvas;
		/// <summary>描画に使用するColor情報など</summary>
		protected Brush FillBrush;
		/// <summary>文字列の拡大縮小幅</summary>
		protected int Padding;

		/// <summary>
		/// バーコードデータを設定します。
		/// データの型はbyte配列または文字列のいずれかです。
		/// </summary>
		public object Data
		{ 
			get { return Value; }
			// Any new value clears Converted, so the next render or AdjustLayout runs OnCodeConv
			// again on the new bytes.
			set
			{
				Value = value;
				Converted = false;
				if (Value.GetType() == typeof(byte[]))
				{
					IsByteArray = true;
					ByteData = (byte[])Value;
				}
				else
				{
					IsByteArray = false;
					string text = Value.ToString();
					// Sized at two bytes per input character as working space; only the first j
					// bytes are kept at the end.
					byte[] data = new byte[text.Length * sizeof(char)];
					int start = 0;
					int j = 0;
					int i;

					for (i = 0; i < text.Length; i++)
					{
						if (text[i] >= RangeStartChar && text[i] <= RangeEndChar)
						{
							if (i != start)
							{
								byte[] part = Encoding.GetEncoding(932).GetBytes(text.Substring(start, i - start));
								Array.Copy(part, 0, data, j, part.Length);
								j += part.Length;
							}
							// The next run starts after the special character, so it is never
							// passed to the encoder.
							start = i + 1;
							data[j++] = (byte)(text[i] - RangeStartChar + 0xF0);
						}
					}
					// Encodes the run left after the last special character, or the whole text
					// when there was none.
					if (i != start)
					{
						byte[] part = Encoding.GetEncoding(932).GetBytes(text.Substring(start, i - start));
						Array.Copy(part, 0, data, j, part.Length);
						j += part.Length;
					}

					// Trims the working buffer to the bytes actually written.
					ByteData = new byte[j];
					Array.Copy(data, 0, ByteData, 0, j);
				}
			}
		}

		/// <summary>
		/// 未変換なら、変換メソッドを呼び出して、バーコードデータを変換します。
		/// </summary>
		private void EnsureConverted()
		{
			// Converted is set only after OnCodeConv returns, so if it throws (for example NoData
			// on empty bytes) the next call tries again.
			if(!Converted)	// 変換処理がまだ行われていない場合
				OnCodeConv();
			Converted=true;
		}
		/// <summary>
		/// Imageデータを返します。引数によって、Wmfのファイルサイズが決定される。
		/// </summary>
		/// <param name="flg">true:バーコードの変換、および、一番後ろの項目のサイズ算出処理をします。</param>
		/// <returns>Image形式の画像データです。</returns>
		public Image RenderMetafile(bool flg)
		{
			Graphics gr = Graphics.FromHwnd(IntPtr.Zero);//現在アクティブのウィンドウから Graphics の新しいインスタンスを作成
			// With flg false no conversion or sizing happens, and the BaseSize and ImageSize from
			// an earlier AdjustLayout are used.
			if(flg)
			{
				EnsureConverted();		// 変換処理
				AdjustLayout();		// サイズを得る
			}

			//Imageを作成する部分
			IntPtr hdc = gr.GetHdc();
			// The metafile records into this stream; it is disposed below so its data is complete
			// before the stream is rewound and reopened as the returned Metafile.
			MemoryStream ms = new MemoryStream();
			Metafile metafile;
			if(DpiX == -1)
				metafile = new Metafile(ms, hdc);
			else
				metafile = new Metafile(ms, hdc);

			gr.ReleaseHdc(hdc);
			// PaintImage draws only through Canvas, so Canvas is pointed at the metafile before
			// painting and disposed right after.
			Canvas = Graphics.FromImage((Image)metafile);
			PaintImage();
			Canvas.Dispose();
			metafile.Dispose();

			ms.Flush();
			ms.Seek(0, SeekOrigin.Begin);
			return new Metafile(ms);
		}
		/// <summary>
		///  Metaflleオブジェクトを取得します。
		///  元の画像のドット/インチを　dpiX,dpiYに設定した状態で生成される
		/// </summary>
		/// <param name="dpiX">横.dpi </param>
		/// <param name="dpiY">縦.dpi </param>
		/// <returns>Metafileオブジェクト</returns>
		public Image RenderAtDpi(int dpiX, int dpiY)
		{
			// The requested dpi is used only for this render; the previous DpiX and DpiY are put
			// back once RenderMetafile returns.
			int saveDpiX = DpiX;
			int saveDpiY = DpiY;
			DpiX = dpiX;
			DpiY = dpiY;
			Image retImage = RenderMetafile(true);		// 変換処理
			DpiX = saveDpiX;
			DpiY = saveDpiY;
			return retImage;
		}

		/// <summary>
		/// サイズを算出します。
		/// </summary>
		internal System.Drawing.Size AdjustLayout()
		{
			int upShape=0;

			// The band is 4000 units (4 mm in 1/1000 mm) in millimetre mode, or that length in
			// pixels; at 300 dpi ConvertToDpi(4000,300) gives 47.
			if ( HideText == false )	// Bitmap作成の時は、このブロックは0
			{
				upShape = DpiX == -1 ? 4000 : ConvertToDpi(4000,DpiX);	// 2次元シンボルの表示間隔
			}
			// The band is taken off SymbolSize before sizing and added back to ImageSize
			// afterwards. SymbolSize is restored once sizing is done.
			SymbolSize.Height -= upShape;
			EnsureConverted();			// 未変換なら、変換メソッドを呼び出して、バーコードデータを変換します。
			// BaseSize is the bare symbol and ImageSize adds the band; PaintImage uses the
			// difference between them to place the band.
			ImageSize = BaseSize = OnAdjustSize();
			ImageSize.Height += upShape;
			SymbolSize.Height += upShape;

			return ImageSize;
		}
		/// <summary>
		/// 描画領域を設定します。
		/// </summary>
		/// <param name="g">描画領域</param>
		internal void RenderTo(System.Drawing.Graphics g)
		{
			// Draws with whatever sizes are already set, so AdjustLayout must have run first for
			// ImageSize and BaseSize to be meaningful.
			Canvas = g;						// 描画用のオブジェクトをセット

			PaintImage();						// 画像の中身を実際に書き始める関数
		}

		#region Protected Methods
		/// <summary>
		/// バーコードを構成するモジュール列に変換します。
		/// </summary>
		protected virtual void OnCodeConv()
		{
			// The base conversion only checks that bytes are present and throws NoData when they
			// are null or empty.
			if(ByteData == null || ByteData.Length == 0) throw new BarcodeException(BarcodeException.BarcodeErrorCode.NoData);
		}
		/// <summary>
		/// コンテンツのサイズを返します。
		/// コードを作るのに必要なモジュールの数から計算します。Orientationによって向きが変わる。
		/// </summary>
		protected virtual System.Drawing.Size OnAdjustSize() { return new System.Drawing.Size(1,1); }
		/// <summary>
		/// バーコードを描画すします。
		/// </summary>
		protected virtual void OnDrawImage() {}

		/// <summary>
		/// ドット(mm,inch,point,twip)をピクセルに変換します。
		/// </summary>
		/// <param name="val">ドット数</param>
		/// <param name="dpi">dpi</param>
		/// <returns>変換後のドット数</returns>
		protected int ConvertToDpi(int val,int dpi)
		{
			// Converts 1/1000 mm to pixels with one extra decimal kept for rounding: for 4000 at
			// 300 dpi, 4000*10*300/25400 = 472, plus 5 is 477, divided by 10 is 47. The product
			// val*10*dpi is computed in int.
			return ((val*10*dpi/25400)+5)/10;
		}
		/// <summary>
		/// 数値の各プロパティをドット(mm,inch,point,twip)をピクセルに変換します。
		/// </summary>
		protected void ScaleSizes()
		{
			// A value of -1 marks a setting left unset and is not converted.
			if(SymbolSize.Width != -1)
			{
				SymbolSize.Width  = ConvertToDpi(SymbolSize.Width,  DpiX);
				SymbolSize.Height = ConvertToDpi(SymbolSize.Height, DpiY);
			}

			if(ModuleWidth != -1)
			{
				ModuleWidth = ConvertToDpi(ModuleWidth,DpiX);
				if(ModuleWidth < 1) ModuleWidth = 1;		// ピクセル未満になってしまったらセルの幅を1にする
			}
			if(Spacing != -1)
			{
				Spacing = ConvertToDpi(Spacing,DpiX);			// 余白左
			}
			if(BarHeight != -1)
			{
				BarHeight = ConvertToDpi(BarHeight,DpiX);
				if(BarHeight < 1) BarHeight = 1;		// ピクセル未満になってしまったらセルの高さを1にする
			}
			if(OriginX != -1) 
			{
				OriginX=ConvertToDpi(OriginX,DpiX); 
				OriginY=ConvertToDpi(OriginY,DpiX);
			}
		}
		/// <summary>
		/// 文字列モジュールの幅にかかる係数を1モジュールの長さに対して乗算する。
		/// </summary>
		/// <param name="val">1モジュールの長さ</param>
		/// <returns>倍率を掛けた長さ</returns>
		protected int ApplyScale(int val)
		{
			// Integer scaling truncates, and a nonzero result is kept: 3 at 25 percent gives 0,
			// which is raised to 1. At exactly 100 the value is returned unchanged, including 0.
			if(ScalePercent != 100)
			{
				val = val *  ScalePercent / 100;
				if(val == 0) val = 1;
			}
			return val;
		}

		/// <summary>
		/// 範囲をFillする
		/// </summary>
		/// <param name="x1">左上x</param>
		/// <param name="y1">左上y</param>
		/// <param name="x2">右下x</param>
		/// <param name="y2">右下y</param>
		protected void FillBox(int x1,int y1,int x2,int y2)
		{
			// Turns the two corners into width and height; in millimetre mode the 1/1000 mm values
			// are divided by 1000 to match the Millimeter page unit set in PaintImage.
			x2 -= x1;
			y2 -= y1;
			if(DpiX != -1)
				Canvas.FillRectangle(FillBrush,new Rectangle(x1,y1,x2,y2));
			else
				Canvas.FillRectangle(FillBrush,new RectangleF(x1 / 1000.0f,y1 / 1000.0f,x2 / 1000.0f,y2 / 1000.0f));
		}
		/// <summary>
		/// 1文字描画する
		/// </summary>
		/// <param name="x">開始位置</param>
		/// <param name="y">開始位置</param>
		/// <param name="spc">脇に空ける幅</param>
		/// <param name="ch">1文字</param>
		/// <param name="font">指定する文字フォント</param>
		/// <param name="pos">ポジション</param>
		protected void DrawCharacter(int x,int y,int spc,char ch,Font font,Placement pos)
		{
			Graphics screenGraphics = Graphics.FromHwnd(IntPtr.Zero);
			// Measuring "X" plus the character and subtracting "X" alone removes the padding
			// MeasureString adds around any string, leaving the character's own width.
			SizeF sz = screenGraphics.MeasureString("X" + ch.ToString(CultureInfo.CurrentCulture), font);
			sz.Width -= screenGraphics.MeasureString("X",font).Width;

			// In millimetre mode the pixel width is changed to 1/1000 mm with the canvas dpi
			// (pixels * 25400 / dpi).
			if(DpiX == -1) sz.Width = (int)(sz.Width * 25400 / Canvas.DpiX);

			// Center places the character in the middle of a seven-module slot: with ModuleWidth 3
			// and a width of 9, x moves by (21-9)/2 = 6, minus spc. Right moves x left by seven
			// modules plus spc.
			if(pos == Placement.Center)
				x = (int)(x + (this.ModuleWidth * 7 - sz.Width) / 2.0f) - spc;
			else if(pos == Placement.Right)
				x -= (this.ModuleWidth * 7 + spc);

			if(DpiX != -1)
				Canvas.DrawString(ch.ToString(CultureInfo.CurrentCulture), font, this.FillBrush, x,y);
			else
				Canvas.DrawString(ch.ToString(CultureInfo.CurrentCulture), font, this.FillBrush, x / 1000.0f ,y / 1000.0f);
		}
		/// <summary>
		/// メッセージを描画する
		/// </summary>
		/// <param name="xpos">表示位置</param>
		/// <param name="ypos">表示位置</param>
		/// <param name="width">メッセージをすべて表示できる領域</param>
		/// <param name="msg">表示するメッセージ</param>
		/// <param name="mpos">左4:右6:中5:等幅4</param>
		protected void DrawText(int xpos,int ypos,int width,string msg,Placement mpos)
		{
			Size sz = MeasureString(msg);
			int x = xpos;

			// Center and Right shift the start by all or half of the space left over after the
			// measured text width.
			if(mpos == Placement.Center) x += ((width -  sz.Width) / 2);
			if(mpos == Placement.Right ) x += (width - sz.Width);
			if(mpos == Placement.Equal ) 
			{
				Graphics screenGraphics = Graphics.FromHwnd(IntPtr.Zero);
				int slen = msg.Length;
				// Equal spreads the spare width evenly: width 100, text 40 and 4 characters give
				// cw 15, so drawing starts 7 in and each character advances 15 plus its own width.
				// An empty string divides by 1 and draws nothing.
				int cw = (width - sz.Width) / ((slen!=0)?slen:1);
				x += cw / 2;
				for(int i = 0; i < slen; i++)
				{
					SizeF charSize = screenGraphics.MeasureString("X" + msg[i].ToString(CultureInfo.CurrentCulture), this.TextFont);
					charSize.Width -= screenGraphics.MeasureString("X",TextFont).Width;
					if(DpiX != -1)
						Canvas.DrawString(msg[i].ToString(CultureInfo.CurrentCulture), TextFont, FillBrush,x,ypos);
					else
					{
						charSize.Width = (int)(charSize.Width  * 25400 / Canvas.DpiX);
						Canvas.DrawString(msg[i].ToString(CultureInfo.CurrentCulture), TextFont, FillBrush,x / 1000.0f,ypos / 1000.0f);
					}
					x += (cw + ((int)charSize.Width));
				}
			}
			else
			{
				if(DpiX != -1)
					Canvas.DrawString(msg, TextFont, FillBrush,x,ypos);
				else
					Canvas.DrawString(msg, TextFont, FillBrush,x / 1000.0f,ypos / 1000.0f);
			}
		}
		/// <summary>
		/// 文字列を描画する
		/// </summary>
		/// <param name="xpos">表示位置</param>
		/// <param name="ypos">表示位置</param>
		/// <param name="mpos">左4:右6:中5:等幅4</param>
		protected void DrawLabel(int xpos,int ypos,Placement mpos)
		{
			// Draws the Text field over the TextWidth span; both are set by the subclass.
			DrawText(xpos,ypos,TextWidth,Text,mpos);
		}

		/// <summary>
		/// 内容領域、ラインを含めた領域のサイズを得て、描画する
		/// </summary>
		internal void PaintImage()
		{
			//ラインを持つ場合のラインを含む画像サイズを算出
			LayoutSize = BaseSize;

			//ライン画像が小さい場合は画像と同じ大きさにする
			if(LayoutSize.Width < BaseSize.Width) LayoutSize.Width = BaseSize.Width;
			if(LayoutSize.Height < BaseSize.Height) LayoutSize.Height = BaseSize.Height;

			//文字色のブラシ
			FillBrush = new System.Drawing.SolidBrush(ForeColor);
			//Graphicsオブジェクトの単位を設定
			if(DpiX != -1)
				Canvas.PageUnit = GraphicsUnit.Pixel;
			else
				Canvas.PageUnit = GraphicsUnit.Millimeter;


			//回転しても左上から描画を始める
			Canvas.ResetTransform();		// マトリックスを単位マトリックスにリセットする
			// Each rotation first moves the origin to the corner that becomes the top-left after
			// turning, so the rotated drawing stays within the positive ImageSize area.
			switch(Rotation)
			{
				case Rotation.Rotate90:
					Canvas.ResetTransform();
					Canvas.TranslateTransform(ImageSize.Height, 0);
					Canvas.RotateTransform(90);
					break;
				case Rotation.Rotate180:
					Canvas.ResetTransform();
					Canvas.TranslateTransform(ImageSize.Width, ImageSize.Height);
					Canvas.RotateTransform(180);
					break;
				case Rotation.Rotate270:
					Canvas.ResetTransform();
					Canvas.TranslateTransform(0, ImageSize.Width);
					Canvas.RotateTransform(270);
					break;
			}

			string samp = "Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !! Sample !!";
			if(DpiX != -1)
			{
				Canvas.FillRectangle(new System.Drawing.SolidBrush(BackColor), new Rectangle(0,0, ImageSize.Width, ImageSize.Height));//描かれている領域を着色
				if(!HideText)
				{
					// After AdjustLayout, mod is the band height; its first fifth is left blank
					// and the rest is filled with ForeColor and the sample text is drawn in
					// BackColor. A 47-pixel band gives a 9-pixel gap and a 38-pixel strip.
					int mod = ImageSize.Height - LayoutSize.Height;
					RectangleF rec = new RectangleF(0,LayoutSize.Height + mod/5,LayoutSize.Width, mod - mod/5);
					Canvas.FillRectangle(new System.Drawing.SolidBrush(ForeColor), rec);
					// A 10-pixel font at 96 dpi, scaled in proportion to DpiX so the text keeps
					// its physical size.
					Canvas.DrawString(samp, new Font("Arial", 10 * DpiX / 96, GraphicsUnit.Pixel), new System.Drawing.SolidBrush(BackColor), rec, new StringFormat());
				}
			}
			else
			{
				Canvas.FillRectangle(new System.Drawing.SolidBrush(BackColor), new RectangleF(0, 0, ImageSize.Width / 1000f, ImageSize.Height / 1000f));
				if(!HideText)
				{
					float mod = (ImageSize.Height - LayoutSize.Height) / 1000f;
					// The same band in millimetres, with a fixed 3 mm font and half a millimetre
					// added to the strip's position and size.
					RectangleF rec = new RectangleF(0 , LayoutSize.Height/1000f + mod/5f+0.5f,LayoutSize.Width/1000f + 0.5f,mod - mod/5f+0.5f);
					Canvas.FillRectangle(new System.Drawing.SolidBrush(ForeColor), rec);
					Canvas.DrawString(samp, new Font("Arial", 3f, GraphicsUnit.Millimeter), new System.Drawing.SolidBrush(BackColor), rec, new StringFormat());
				}
			}
			// Subclass drawing comes last, so the symbol is painted over the background.
			OnDrawImage();
		}
		/// <summary>
		/// 文字列のサイズを測定する
		/// </summary>
		protected void UpdateTextMeasure()
		{
			if(!ShowText) return;
			MeasureText();
		}
		/// <summary>
		/// グラフィック最大幅を取得する
		/// </summary>
		/// <param name="val">文字列</param>
		/// <returns>グラフィック領域</returns>
		protected Size MeasureString(string val)
		{
			Graphics screenGraphics = Graphics.FromHwnd(IntPtr.Zero);
			// Uses the same "X"-prefix subtraction as DrawCharacter to drop the padding from the
			// width.
			SizeF sz = screenGraphics.MeasureString("X" + val, TextFont);
			sz.Width -= screenGraphics.MeasureString("X",TextFont).Width;
			Size retSize = new Size((int)sz.Width,(int)sz.Height);
			if(DpiX == -1)
			{
				// In millimetre mode both dimensions become 1/1000 mm using the screen dpi.
				retSize.Width  = (int)(retSize.Width  * 25400 / screenGraphics.DpiX);
				retSize.Height = (int)(retSize.Height * 25400 / screenGraphics.DpiY);
			}

			return retSize;
		}
		/// <summary>
		/// フォントサイズを取得する
		/// </summary>
		/// <returns>領域</returns>
		protected Size MeasureText()
		{
			return MeasureString(Text);
		}
		/// <summary>
		/// フォントサイズを頭から文字が1つ分ずれた時に長くはみ出す量を得る
		/// </summary>
		/// <returns>寸法</returns>
		protected int GetCharSpacing()
		{
			Graphics screenGraphics = Graphics.FromHwnd(IntPtr.Zero);
			SizeF sz = screenGraphics.MeasureString("X", TextFont);
			// Twice the width of "X" minus the width of "XX" leaves the padding, halved per side;
			// the cast applies before the division, so widths 10.5 and 17 give (int)4 / 2 = 2.
			int o = (int)(sz.Width * 2 - screenGraphics.MeasureString("XX", TextFont).Width) / 2;
			if(DpiX == -1) o = (int)(o * 25400 / Canvas.DpiX);
			return o;
		}
		#endregion
		#region Strict Methods
		/// <summary>
		/// 数値に単位をうしろにつけて返します
		/// </summary>
		/// <param name="val">文字値</param>
		/// <param name="unit">単位</param>
		/// <returns>単位付き文字</returns>
		public static string NormalizeDimension(string val,Quadrant unit)
		{
			if(val == null || val.Length == 0) return "";
			string value = "";
			string u = "";

			// Captures a number, optional spaces and a unit from UnitNames anywhere in the
			// lowercased text. Without a unit the whole string is parsed as the number.
			Regex pattern = new Regex("(?<val>[0-9.]+ *)(?<unit>(" + String.Join("|", UnitNames) + "))");
			Match match = pattern.Match(val.ToLower(CultureInfo.CurrentCulture));
			if(match.Success)
			{
				value = match.Groups["val"].Value;
				u = match.Groups["unit"].Value;
			}
			else
			{
				value = val;
			}

			try
			{
				double buf = double.Parse(value, CultureInfo.CurrentCulture);
				if(buf < 0)
					value = "";		// 負の値
				else
					value = buf.ToString(CultureInfo.CurrentCulture);
			}
			catch(Exception ex)
			{
				throw ex;
			}

			// A negative number clears value, so it is rejected with EmptyValue; text that fails
			// to parse throws from double.Parse.
			if(value.Length == 0) throw new BarcodeException(BarcodeException.BarcodeErrorCode.EmptyValue); // Bad parameter

			// A bare number gets the unit passed in, found in UnitNames at position (int)unit - 1.
			if(u.Length == 0)
				u = UnitNames[(int)unit - 1];

			return value + u;
		}
		/// <summary>
		/// 単位付き文字列から 1/1000 mm単位の整数値に変換する
		/// </summary>
		/// <param name="val">単位付き文字値</param>
		/// <returns>1/1000 mm単位の値</returns>
		public static int ParseDimension(string val)
		{
			// The match is not anchored, so any text around the first number-and-unit pair is
			// ignored.
			Regex pattern = new Regex("(?<val>[0-9.]+ *)(?<unit>(" + String.Join("|", UnitNames) + "))");
			Match match = pattern.Match(val.ToLower(CultureInfo.CurrentCulture));
			double dval = -1;
			int unit = 0;
			if(match.Success)
			{
				dval = double.Parse(match.Groups["val"].Value, CultureInfo.CurrentCulture);
				string u = match.Groups["unit"].Value;

				int i = 0;
				foreach(string s in UnitNames)
				{
					if(s == u)
					{
						unit = i + 1;
						break;
					}
					i++;
				}
			}
			// Returns -1 when no number followed by a known unit is found.
			if(unit == 0 || dval < 0)
				return -1;

			int ret = 0;
			// All units end up in 1/1000 mm, truncated: "1inch", "72point" and "1440twips" each
			// give 25400, and "2.5mm" gives 2500.
			switch ((Quadrant)unit)
			{
				case Quadrant.mm:
					ret = (int)(dval * 1000.0);
					break;
				case Quadrant.inch:
					ret = (int)(dval * 25400.0);
					break;
				case Quadrant.point:
					ret = (int)(dval * 25400.0 / 72.0);
					break;
				case Quadrant.twip:
					ret = (int)(dval * 25400.0 /1440.0);
					break;
			}
			return ret;
		}
		/// <summary>
		/// 1/1000 mm単位の値を指定単位に変換して、単位付き文字列にして返します
		/// </summary>
		/// <param name="val">1/1000 mm単位の値</param>
		/// <param name="unit">変換する単位</param>
		/// <returns>単位付き文字</returns>
		public static string FormatDimension(int val,Quadrant unit)
		{
			string ret = "";
			switch(unit)
			{
				case Quadrant.mm:
					// The reverse of ParseDimension, with at most four decimals: 25400 becomes
					// "25.4mm", "1inch", "72point" or "1440twips".
					ret = String.Format(CultureInfo.CurrentCulture, "{0:0.####}", val / 1000.0);
					break;
				case Quadrant.inch:
					ret = String.Format(CultureInfo.CurrentCulture, "{0:0.####}", val / 25400.0);
					break;
				case Quadrant.point:
					ret = String.Format(CultureInfo.CurrentCulture, "{0:0.####}", val * 72.0 / 25400.0);
					break;
				case Quadrant.twip:
					ret = String.Format(CultureInfo.CurrentCulture, "{0:0.####}", val * 1440.0 / 25400.0);
					break;
			}
			ret += UnitNames[(int)unit - 1];
			return ret;
		}

		/// <summary>
		/// The order sets the mapping: position i is Quadrant value i + 1 in the parse and format
		/// methods.
		/// </summary>
		public static string[] UnitNames = { "mm", "inch", "point", "twips" };
		#endregion
	}
}
