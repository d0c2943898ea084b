/*
 * Hands out GDI+ drawing objects of three kinds. A fixed set of shared 1-pixel system-colour pens
 * is built once. New pens and brushes are created per call; the caller owns them and returns them
 * through the matching Release method. Fonts are reference counted, and a font request descends a
 * tree. GDIFontCache hands it to FontCacheRoot, which picks a size table by GDI charset.
 * SizeBucketCache picks a slot by point size. The bold, italic and underline splits each choose
 * one of two branches. FontLeafCache then picks a strikeout or normal FontTable and looks the name
 * up. One FontStore supplies every table, creates the Font objects, counts them and disposes
 * unreferenced ones.
 */
namespace DataDynamics.InternalClasses
{
		using System;
		using System.Drawing;
		using System.Drawing.Text;
		using System.Drawing.Drawing2D;
		using System.Drawing.Imaging;
		using System.Collections;

		using DataDynamics.Shared;

		//#####################################################################
		public class GDIFontCache : DisposableObject
		{
				//=====================================================================
				// Construction/Destruction
				//=====================================================================
				public GDIFontCache()
				{
						// The store must exist before the root, because the root passes it to
						// every size table and slot it builds, and each leaf asks it for tables.
						m_fontStore = new FontStore();
						m_cache = new FontCacheRoot(m_fontStore);
				}

				//=====================================================================
				// Destructor
				//=====================================================================
				protected override void Dispose(bool disposing)
				{
						if (!Disposed)
						{
								if (disposing)
								{
										// Fonts are disposed only when disposing is true; a false
										// call just marks the cache as disposed.
										m_fontStore.DisposeAll(disposing);
								}
						}
						Disposed = true;
				}

				//=====================================================================
				// Data members
				//=====================================================================
				public const float MaxFontSize = 128;

				private FontStore m_fontStore;
				// The object which is used to cache our fonts.  It holds pointers to 
				// other objects.
				private FontCacheRoot m_cache;

				//=====================================================================
				// Member functions
				//=====================================================================
				public FontRef GetFont(FontData fontData)
				{
						// Each call adds one reference to the returned FontRef, so every non-null
						// result must be matched by one ReleaseFont. A null result counted
						// nothing.
						return m_cache.GetFont(fontData);
				}

				public void ReleaseFont(FontRef fontRef)
				{
						if (fontRef == null) return;
						// Release only lowers the count. The Font stays in its table until a later
						// purge finds the count at zero and disposes it.
						fontRef.Release();
				}

				private class CacheDefaults
				{
						/// <summary>
						/// 128 slots of one point each cover sizes up to 128 points, the same as
						/// MaxFontSize.
						/// </summary>
						public static int DefaultSlotCount = 128;
						public static float DefaultSizeDelta = 1.0f;

						public CacheDefaults() {}
				}


				//===========================================================================
				private sealed class FontStore
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public FontStore()
						{
								// Each FontLeafCache adds two tables, and a size slot holds eight
								// leaves, so this list grows by 16 for each slot first used.
								m_fontTables = new ArrayList(8);
								m_count = 0;
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public FontTable CreateTable()
						{
								FontTable table = new FontTable();
								m_fontTables.Add(table);
								return table;
						}

						public void DisposeAll(bool disposing)
						{
								foreach(FontTable table in m_fontTables)
								{
										// Every font is disposed whatever its reference count, so
										// a FontRef still held by a caller is left with a disposed
										// Font.
										foreach(FontRef fontRef in table)
										{
												table.RemoveFont(fontRef);
												fontRef.Font.Dispose();
												m_count--;
										}
								}
						}

						/// <summary>
						/// Disposes each font whose count is exactly zero, across all tables; fonts
						/// still referenced keep their entries.
						/// </summary>
						public void PurgeUnreferenced()
						{
								foreach(FontTable table in m_fontTables)
								{
										foreach(FontRef fontRef in table)
										{
												if (fontRef.RefCount == 0)
												{
														table.RemoveFont(fontRef);
														fontRef.Font.Dispose();
														m_count--;
												}
										}
								}
						}

						public FontRef CreateFont(
								FontTable fontTable,
								FontData fontData
								)
						{
								// Once more than 32 fonts are live, every creation first purges
								// unreferenced ones. For example, with 33 live fonts of which 5
								// are unreferenced, the purge brings the count to 28 before the
								// new font is added.
								if (m_count > 32)
										PurgeUnreferenced();

								FontStyle fontStyle = 0;
								if (fontData.Bold) fontStyle |= FontStyle.Bold;
								if (fontData.Italic) fontStyle |= FontStyle.Italic;
								if (fontData.Underline) fontStyle |= FontStyle.Underline;
								if (fontData.Strikeout) fontStyle |= FontStyle.Strikeout;

								FontRef fontRef = null;
								// A size of zero or below creates nothing and returns null, which
								// the leaf passes back without counting a reference.
								if (fontData.SizeInPoints > 0)
								{
										try
										{
												fontRef = new FontRef(fontTable, new Font(fontData.Name, fontData.SizeInPoints, fontStyle));
												// Stored under the requested name, so the next
												// request for that name in this table finds it; any
												// earlier entry under that name is replaced.
												fontTable[fontData.Name] = fontRef;
												m_count++;
										}
										catch(Exception ex)
										{
												throw ex;
										}
								}
								return fontRef;
						}

						//=========================================================================
						// Data members
						//=========================================================================
						private const int PurgeThreshold = 32;
						private ArrayList m_fontTables;
						private int m_count;
				}

				//===========================================================================
				private abstract class FontCacheNode
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						protected FontCacheNode()
						{
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public abstract FontRef GetFont(FontData fontData);
				}

				//===========================================================================
				private abstract class FontCacheBase : FontCacheNode
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public FontCacheBase(FontStore fontStore)
						{
								this.fontStore = fontStore;
						}

						//=========================================================================
						// Data Members
						//=========================================================================
						protected FontStore fontStore;
				}

				//===========================================================================
				private sealed class FontCacheRoot : FontCacheBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public FontCacheRoot(FontStore fontStore) : base(fontStore)
						{
								m_sizeTable = CreateSizeTable();
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public override FontRef GetFont(FontData fontData)
						{
								FontCacheNode table = null;
								byte charSet = fontData.GdiCharSet;
								// Charset 0 uses the size table built with the root. Each other
								// charset gets its own size table on first use, so the same name
								// and style under two charsets are two entries. The charset only
								// chooses the subtree: CreateFont builds the Font from name, size
								// and style alone.
								if (charSet == 0)
								{
										table = m_sizeTable;
								}
								else
								{
										if (m_charSetTable == null)
												m_charSetTable = new Hashtable(3);

										if (!m_charSetTable.ContainsKey(charSet))
										{
												m_charSetTable[charSet] = CreateSizeTable();
										}
										table = (FontCacheNode)m_charSetTable[charSet];
								}
								return table.GetFont(fontData);
						}

						private FontCacheNode CreateSizeTable()
						{
								float sizeDelta = CacheDefaults.DefaultSizeDelta; 
								int slotCount = CacheDefaults.DefaultSlotCount;
								return new SizeBucketCache(sizeDelta, slotCount, fontStore); 
						}

						//=========================================================================
						// Data members
						//=========================================================================
						private FontCacheNode m_sizeTable;
						private Hashtable m_charSetTable;
				}

				//===========================================================================
				private sealed class SizeBucketCache : FontCacheBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public SizeBucketCache(float sizeDelta, int slotCount, FontStore fontStore) : base(fontStore)
						{
								m_sizeDelta = sizeDelta;
								m_slots = new BoldSplitCache[slotCount];
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public override FontRef GetFont(FontData fontData)
						{
								// Sizes above slot count times delta (128 points with the
								// defaults) are rejected before any index is computed.
								if (fontData.SizeInPoints > m_slots.Length * m_sizeDelta)
										throw new ArgumentOutOfRangeException();

								return GetFromSlot(fontData);
						}

						private FontRef GetFromSlot(FontData fontData)
						{
								// Truncation maps a size to its bucket, so 10.0 and 10.9 both go
								// to slot 10. Exactly 128 gives index 128, which the next step
								// moves to the last slot. A size between -1 and 0 truncates to
								// slot 0, while -1 or below gives a negative index and throws.
								int index = (int) (fontData.SizeInPoints/m_sizeDelta);
								if (index == m_slots.Length)
										index--;
								if (index < 0 || index >= m_slots.Length)
										throw new ArgumentOutOfRangeException();

								BoldSplitCache slot = m_slots[index];
								if (slot == null)
								{
										// Slots are built only when a size in them is first
										// requested, each bringing its own 16 font tables.
										m_slots[index] = new BoldSplitCache(fontStore);
										slot = m_slots[index];
								}
								// Within a slot, fonts are keyed by name only, so sizes in the
								// same bucket share one entry. After a 10.0-point request creates
								// a font, a 10.5-point request for the same name and style gets
								// that 10.0-point font.
								return slot.GetFont(fontData);
						}

						//=========================================================================
						// Data members
						//=========================================================================
						private float m_sizeDelta;
						private BoldSplitCache[] m_slots;
				}

				//===========================================================================
				private abstract class FontStyleSplitBase : FontCacheBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public FontStyleSplitBase(FontStore fontStore) : base(fontStore)
						{
								matchedBranch = null;
								unmatchedBranch = null;
						}

						//=========================================================================
						// Data members
						//=========================================================================
						protected FontCacheNode matchedBranch;
						protected FontCacheNode unmatchedBranch;
				}

				//===========================================================================
				private sealed class BoldSplitCache : FontStyleSplitBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public BoldSplitCache(FontStore fontStore) : base(fontStore)
						{
								// Bold requests take the matched branch and all others the
								// unmatched one. The italic and underline levels below split the
								// same way, giving eight leaves per slot.
								matchedBranch = new ItalicSplitCache(fontStore);
								unmatchedBranch = new ItalicSplitCache(fontStore);
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public override FontRef GetFont(FontData fontData)
						{
								return (fontData.Bold ? matchedBranch : unmatchedBranch).GetFont(fontData);
						}
				}

				//===========================================================================
				private sealed class ItalicSplitCache : FontStyleSplitBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public ItalicSplitCache(FontStore fontStore) : base(fontStore)
						{
								matchedBranch = new UnderlineSplitCache(fontStore);
								unmatchedBranch = new UnderlineSplitCache(fontStore);
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public override FontRef GetFont(FontData fontData)
						{
								return (fontData.Italic ? matchedBranch : unmatchedBranch).GetFont(fontData);
						}
				}

				//===========================================================================
				private sealed class UnderlineSplitCache : FontStyleSplitBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public UnderlineSplitCache(FontStore fontStore) : base(fontStore)
						{
								matchedBranch = new FontLeafCache(fontStore);
								unmatchedBranch = new FontLeafCache(fontStore);
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public override FontRef GetFont(FontData fontData)
						{
								return (fontData.Underline ? matchedBranch : unmatchedBranch).GetFont(fontData);
						}
				}

				//===========================================================================
				private sealed class FontLeafCache : FontCacheBase
				{
						//=========================================================================
						// Construction/Destruction
						//=========================================================================
						public FontLeafCache(FontStore fontStore) : base(fontStore)
						{
								m_strikethroughFontTable = fontStore.CreateTable();
								m_normalFontTable = fontStore.CreateTable();
						}

						//=========================================================================
						// Member functions
						//=========================================================================
						public override FontRef GetFont(FontData fontData)
						{
								FontRef fontRef = null;
								if (fontData != null)
								{
										string fontName = fontData.Name;
										if (fontName != null)
										{
												FontTable fontTable = m_normalFontTable;
												// Strikeout is the last style split, made by
												// choosing a table rather than another node.
												if (fontData.Strikeout)
														fontTable = m_strikethroughFontTable;

												fontRef = fontTable[fontName];

												// A miss creates and stores the font. A null
												// FontData or name skips the lookup entirely and
												// returns null.
												if (fontRef == null)
														fontRef = fontStore.CreateFont(fontTable, fontData);

												// The reference is counted here for both hits and
												// new fonts, so a newly created FontRef leaves with
												// a count of 1.
												if (fontRef != null)
														fontRef.AddRef();
										}
								}
								return fontRef;
						}

						//=========================================================================
						// Data members
						//=========================================================================
						private FontTable m_strikethroughFontTable;
						private FontTable m_normalFontTable;
				}
		}

		//#####################################################################
		public class FontRef
		{
				//=====================================================================
				// Construction/Destruction
				//=====================================================================
				internal FontRef(FontTable fontContainer, System.Drawing.Font font)
				{
						// Starts at zero; the leaf that hands it out adds the first reference.
						m_fontContainer = fontContainer;
						m_font = font;
						m_refCount = 0;
				}

				//=====================================================================
				// Data members
				//=====================================================================
				private FontTable m_fontContainer;
				private System.Drawing.Font m_font;
				private int m_refCount;

				//=====================================================================
				// Properties
				//=====================================================================
				public System.Drawing.Font Font
				{
						get { return m_font; }
				}
				//=====================================================================
				// Member functions
				//=====================================================================
				internal void AddRef()
				{
						++m_refCount;
				}

				internal void Release()
				{
						// Nothing stops the count going below zero, and the purge only disposes
						// fonts whose count is exactly zero.
						--m_refCount;
				}

				//=====================================================================
				// Properties
				//=====================================================================
				internal int RefCount
				{
						// Read by FontStore.PurgeUnreferenced to decide which fonts to dispose.
						get { return m_refCount; }
				}
		}

		//####################################################
		internal sealed class FontTable : IEnumerable
		{
				//=====================================================================
				// Construction/Destruction
				//=====================================================================
				public FontTable()
				{
						m_fonts = new Hashtable(4);
				}

				//=====================================================================
				// Data members
				//=====================================================================
				private Hashtable m_fonts;

				//=====================================================================
				// Indexers
				//=====================================================================
				public FontRef this[string fontName]
				{
						get 
						{
								// A null name reads as a miss and is ignored on set, so no font is
								// ever stored under null.
								if (fontName == null) return null;
								return m_fonts[fontName] as FontRef;
						}
						set 
						{
								if (fontName != null)
										m_fonts[fontName] = value;
						}
				}

				//=====================================================================
				// Member functions
				//=====================================================================
				public void RemoveFont(FontRef fontRef)
				{
						// Entries are keyed by the requested name, which differs from Font.Name
						// when the system substitutes another family, so the key is looked up.
						foreach(DictionaryEntry entry in m_fonts)
						{
								if (entry.Value == fontRef)
								{
										m_fonts.Remove(entry.Key);
										return;
								}
						}
				}

				public int EntryCount
				{
						get { return m_fonts.Count; }
				}

				IEnumerator IEnumerable.GetEnumerator()
				{
						// Enumerates a copy of the values, which is what lets DisposeAll and
						// PurgeUnreferenced remove entries while they loop.
						return new ArrayList(m_fonts.Values).GetEnumerator();
				}
		}

		//#####################################################################
		public sealed class GDIObjectCache
		{
				//=====================================================================
				// Construction/Destruction
				//=====================================================================
				public GDIObjectCache()
				{
						m_fontCache = new GDIFontCache();
						// These pens are created once and shared through the properties below.
						// Disposing one would break every other user of the same object.
						m_blackPen1px = new Pen(Color.Black, 1);
						m_controlLightPen1px = new Pen(Color.FromKnownColor(KnownColor.ControlLight), 1);
						m_controlLightLightPen1px = new Pen(Color.FromKnownColor(KnownColor.ControlLightLight), 1);
						m_controlDarkPen1px = new Pen(Color.FromKnownColor(KnownColor.ControlDark), 1);
						m_controlDarkDarkPen1px = new Pen(Color.FromKnownColor(KnownColor.ControlDarkDark), 1);
				}

				//=====================================================================
				// Destructor
				//=====================================================================
				~GDIObjectCache()
				{
						m_blackPen1px.Dispose();
						m_controlLightPen1px.Dispose();
						m_controlDarkPen1px.Dispose();
				}
				//=====================================================================
				// Data Members
				//=====================================================================
				private GDIFontCache m_fontCache;
				private Pen m_blackPen1px;
				private Pen m_controlLightPen1px;
				private Pen m_controlLightLightPen1px;
				private Pen m_controlDarkPen1px;
				private Pen m_controlDarkDarkPen1px;

				//=====================================================================
				// Properties
				//=====================================================================
				public Pen PenBlack1px
				{
						get { return m_blackPen1px; }
				}

				public Pen PenControlLight1px
				{
						get { return m_controlLightPen1px; }
				}

				public Pen PenControlLightLight1px
				{
						get { return m_controlLightLightPen1px; }
				}

				public Pen PenControlDark1px
				{
						get { return m_controlDarkPen1px; }
				}

				public Pen PenControlDarkDark1px
				{
						get { return m_controlDarkDarkPen1px; }
				}

				//=====================================================================
				// Pen objects
				//=====================================================================
				public Pen GetPen(Color color, float width)
				{
						// Unlike the fixed pens, each call builds a new Pen that the caller owns
						// and returns through ReleasePen; nothing is cached.
						Pen pen = new Pen(color, width);
						return pen;
				}

				public Pen GetPen(Color color, float width, DashStyle dashStyle)
				{
						Pen pen = new Pen(color, width);
						pen.DashStyle = dashStyle;
						return pen;
				}

				public void ReleasePen(Pen pen)
				{
						if (pen != null)
								pen.Dispose();
				}

				//=====================================================================
				// Brush objects
				//=====================================================================
				public SolidBrush GetSolidBrush(Color color)
				{
						// A new brush on every call, owned by the caller until ReleaseSolidBrush.
						SolidBrush brush = new SolidBrush(color);
						return brush;
				}

				public void ReleaseSolidBrush(SolidBrush brush)
				{
						if (brush != null)
								brush.Dispose();
				}

				public LinearGradientBrush GetLinearGradientBrush(Color color1, Color color2, Rectangle rc, LinearGradientMode mode)
				{
						// The brush rectangle starts one pixel before rc along the gradient axis.
						// For rc at X 10 in Horizontal mode it begins at X 9; Vertical mode moves
						// Y up by one instead. The diagonal modes use rc unchanged.
						Rectangle r = new Rectangle(rc.X, rc.Y, rc.Width, rc.Height);
						if (mode == LinearGradientMode.Horizontal)
								r.X--;
						else if (mode == LinearGradientMode.Vertical)
								r.Y--;

						LinearGradientBrush brush = new LinearGradientBrush(r, color1, color2, mode);
						return brush;
				}

				public void ReleaseLinearGradientBrush(LinearGradientBrush brush)
				{
						if (brush != null)
								brush.Dispose();
				}
			
				public PathGradientBrush GetPathGradientBrush(Color color1, Color color2, Rectangle rc, GradientStyle style)
				{
						GraphicsPath path = new GraphicsPath();
						// Only these three styles add a figure to the path. Circular uses rc.Width
						// as both width and height, so a 40 by 20 rectangle gives a 40-pixel
						// circle at rc's top-left corner.
						switch (style)
						{
								case GradientStyle.Rectangular:
										path.AddRectangle(rc);
										break;
								case GradientStyle.Elliptical:
										path.AddEllipse(rc);
										break;
								case GradientStyle.Circular:
										path.AddEllipse(rc.Left, rc.Top, rc.Width, rc.Width);
										break;
						}

						PathGradientBrush brush = new PathGradientBrush(path);
						brush.CenterColor = color1;
						// The centre point takes color1 and the whole boundary takes color2.
						brush.SurroundColors = new Color[]{color2};
						return brush;
				}

				public void ReleasePathGradientBrush(PathGradientBrush brush)
				{
						if (brush != null)
								brush.Dispose();
				}

				//=====================================================================
				// Font objects
				//=====================================================================
				public FontRef GetFont(FontData fontData)
				{
						// Fonts follow the reference-counted rules of GDIFontCache, not the
						// create-and-dispose rule of the pens and brushes: ReleaseFont only lowers
						// a count.
						return m_fontCache.GetFont(fontData);
				}

				public void ReleaseFont(FontRef fontRef)
				{
						m_fontCache.ReleaseFont(fontRef);
				}
		}
}
