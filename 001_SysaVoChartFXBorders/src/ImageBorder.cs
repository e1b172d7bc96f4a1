/*
 * Draws a chart frame from bitmap border artwork. Each border type maps to a base resource set, a
 * BorderBase source is built from it, and the BorderPainter that source produces draws the cells
 * and edges. Sources can be cached per type in a static slot table when the CacheBorders registry
 * value allows, and a cached slot's Guard mutex is held while drawing. The host calls RecalcLayout
 * to shrink rectangles and Draw to paint the Surface, InternalPart or InternalRect items;
 * DrawSurface and DrawInternalRect both go through DrawFrame, which draws top row, side columns
 * and bottom row in that order. Changing Type rebuilds the painter but keeps the fallback color
 * and frame ambient.
 */
using System;
using Microsoft.Win32;
using SysaVo.ChartFX.Base;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Runtime.Remoting.Lifetime;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Reflection;
using System.Security;
using System.Threading;
using System.IO;
using SysaVo.ChartFX.Borders.Design;

namespace SysaVo.ChartFX.Borders {
/// <summary>
/// The converter emits designer code as a call to the ImageBorder(ImageBorderType) constructor, so
/// the color has to be written separately through ShouldSerializeColor.
/// </summary>
[TypeConverter(typeof(ImageBorder.ImageBorderConverter))]
public sealed class ImageBorder : MarshalByRefObject, IAdornment, IDisposable, IPersistable, IBorderAdornment {
	/// <summary>
	/// Entry name handed to BorderPainterSource when the border is built from a .resources file.
	/// </summary>
	internal const string BorderFileName = "border01.bmp";
	internal const string MaskFileName = "mask01.bmp";
	internal const string MaskExtFileName = "maskExt01.bmp";

	/// <summary>
	/// Built by m_source.BuildPainter(); holds Color, FallbackColor and FrameAmbient, which SetType
	/// carries over to the next painter.
	/// </summary>
	private BorderPainter m_painter;
	/// <summary>
	/// Supplies segment metrics (Thickness, the bounds rectangles, Flags) and may be the instance
	/// shared through ms_map.
	/// </summary>
	private BorderBase m_source;
	/// <summary>
	/// True when m_source may be shared through ms_map, in which case Dispose leaves the source
	/// alone.
	/// </summary>
	private bool m_bCache;
	private ImageBorderType m_Type;
	private IAdornmentHost m_host;
	/// <summary>
	/// Index into ms_map used to find the slot's Guard; -1 for file-loaded borders so Draw takes no
	/// lock.
	/// </summary>
	private int m_slotIndex;
	/// <summary>
	/// One slot per ImageBorderType value, indexed by (int)type, so the enum values must run from
	/// zero without gaps. BorderType names the resource set to load and Source holds the attached
	/// cached source.
	/// </summary>
	private static BorderSlot[] ms_map;
	private static bool ms_bCache;

	/// <summary>
	/// Caching defaults to on; a CacheBorders integer under the Server key turns it off only when
	/// it is zero. A missing key, a non-integer value or any registry exception leaves caching on.
	/// </summary>
	static ImageBorder() {
		ms_bCache = true;
		RegistryKey key;
		object value;
		try {
			key = Registry.LocalMachine.OpenSubKey(string.Format("{0}\\Server", ChartInfo.RegistryPath));
			if (key != null) {
				try {
					value = key.GetValue("CacheBorders");
					if (value != null && value is int) {
						ms_bCache = (int)value != 0;
					}
				} catch {
				}
				key.Close();
			}
		} catch {
		}
		// Every slot starts by loading its own type's resources; the assignments below redirect
		// variants.
		int count = Enum.GetValues(typeof(ImageBorderType)).Length;
		ms_map = new BorderSlot[count];
		for (int i = 0; i < count; i++) {
			ms_map[i].BorderType = (ImageBorderType)i;
		}
		// Variants reuse the base artwork; ArchStroke loads the Arch resource set, but SetType
		// still passes "ArchStroke" as the type key to BorderPainterSource.
		ms_map[(int)ImageBorderType.ArchThick].BorderType = ImageBorderType.Arch;
		ms_map[(int)ImageBorderType.ArchStroke].BorderType = ImageBorderType.Arch;
		ms_map[(int)ImageBorderType.ArchStrokeThick].BorderType = ImageBorderType.Arch;
		ms_map[(int)ImageBorderType.SolidRivet].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.SolidLines].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.SolidLinesRivet].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.Open].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.OpenRivet].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.OpenLines].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.OpenLinesRivet].BorderType = ImageBorderType.Solid;
		ms_map[(int)ImageBorderType.RoundedCaption].BorderType = ImageBorderType.Rounded;
		ms_map[(int)ImageBorderType.RoundedShadow].BorderType = ImageBorderType.Rounded;
		ms_map[(int)ImageBorderType.RoundedCaptionShadow].BorderType = ImageBorderType.Rounded;
	}

	/// <summary>
	/// The same call reads or writes, depending on bSave. Color persists FallbackColor by reference
	/// into the painter, so m_painter must already exist, which every constructor ensures. After a
	/// load, SetType rebuilds the painter for the loaded type and disposes the previous one.
	/// </summary>
	void IPersistable.Serialize(bool bSave, IPersistBase sp) {
		m_Type = (ImageBorderType)sp.Serialize("Type", m_Type, ImageBorderType.Emboss);
		sp.Serialize("Color", ref m_painter.FallbackColor, Color.Empty);
		if (!bSave) {
			SetType(m_Type, true);
		}
	}

	public ImageBorder() : this(ImageBorderType.Emboss)
		{}

	public ImageBorder(ImageBorderType type) : this(type, Color.Empty)
		{}

	/// <summary>
	/// An empty color leaves the painter's own color untouched.
	/// </summary>
	public ImageBorder(ImageBorderType type, Color color) {
		SetType(type, false);
		if (!color.IsEmpty) {
			m_painter.Color = color;
		}
	}

	/// <summary>
	/// Only a ".resources" extension is accepted; any other name throws. The instance owns its
	/// source (m_bCache false) and has no slot (-1). SetType is not called, so m_Type keeps its
	/// default value. For "gold.resources" the flags entry read is "gold.txt".
	/// </summary>
	public ImageBorder(string fileName) {
		m_slotIndex = -1;
		BorderBase dib = null;
		// Lower-casing lets ".RESOURCES" match as well.
		string ext = Path.GetExtension(fileName).ToLower(CultureInfo.CurrentCulture);
		m_bCache = false;
		if (ext == ".resources") {
			ResourceBorderSource source = new ResourceBorderSource(null, fileName);
			dib = new BorderPainterSource(source, null, source, BorderFileName,
				Path.GetFileNameWithoutExtension(fileName) + ".txt", null);
			source.Dispose();
		}
		if (dib != null) {
			m_painter = dib.BuildPainter();
			m_source = dib;
			return;
		}
		throw new Exception();
	}

	// undocumented, for Windows Forms Designer only
	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public string AssemblyName {
		get {
			return "ChartFX.Borders";
		}
		set {
			// do nothing but exists just to persist
		}
	}

	[NotifyParentProperty(true)]
	[SfxDescription("ImageBorder.Color")]
	public Color Color {
		// Changing the color notifies the host with both flags false, while a type change passes
		// true for both.
		get {
			return m_painter.Color;
		}
		set {
			m_painter.Color = value;
			if (m_host != null) {
				m_host.OnAdornmentDirty(false, false);
			}
		}
	}

	[NotifyParentProperty(true)]
	[DefaultValue(ImageBorderType.Emboss)]
	[SfxDescription("ImageBorder.Type")]
	public ImageBorderType Type {
		get {
			return m_Type;
		}
		set {
			// Returning early on the same type avoids rebuilding and disposing a painter that is
			// already correct.
			if (m_Type == value) {
				return;
			}
			SetType(value, true);
			if (m_host != null) {
				m_host.OnAdornmentDirty(true, true);
			}
		}
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public bool ShouldSerializeColor() {
		// Checks FallbackColor, the same field that IPersistable.Serialize writes, rather than the
		// Color property.
		return !m_painter.FallbackColor.IsEmpty;
	}

	// undocumented, for Windows Forms Designer only
	[EditorBrowsable(EditorBrowsableState.Never)]
	public bool ShouldSerializeAssemblyName() {
		return false;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public void ResetColor() {
		// Goes through the property setter so the host is notified.
		Color = Color.Empty;
	}

	#region IDisposable Members

	/// <summary>
	/// The painter is always disposed. The source is disposed only when it is not cached, because a
	/// cached source stays in ms_map for other instances of the same type.
	/// </summary>
	void IDisposable.Dispose() {
		m_painter.Dispose();
		if (!m_bCache) {
			m_source.Dispose();
		}
	}

	#endregion

	/// <summary>
	/// Rebuilds painter and source for a type. It reuses the slot's cached source if one is
	/// attached. Otherwise it loads the base type's resource set, follows a redirect named in
	/// border.txt, builds a BorderPainterSource keyed by the type's own name and attaches it to the
	/// slot when caching is on.
	/// </summary>
	private void SetType(ImageBorderType type, bool bDispose) {
		string typeKey;
		int index = (int)type;
		BorderBase dib;
		// note we save Color & Host and restore them after creation
		Color clrSave = Color.Empty;
		// Both stay empty or null on the first call from a constructor, when no painter exists
		// yet.
		IFrameAmbient ambientSave = null;
		if (m_painter != null) {
			clrSave = m_painter.FallbackColor;
			ambientSave = m_painter.FrameAmbient;
		}
		// dispose the stuff created for the previous material
		if (bDispose) {
			((IDisposable)this).Dispose();
		}
		// recreate for the new material
		m_Type = type;
		// Set before drawing can occur so that Draw locks the mutex of the right slot.
		m_slotIndex = index;
		// BorderSlot is a value type, so slot is a copy; Attach below is called on the array
		// element so that the table itself keeps the source.
		BorderSlot slot = ms_map[index];
		if (slot.Source != null) {
			dib = slot.Source;
		} else {
			typeKey = type.ToString(CultureInfo.InvariantCulture);
			ImageBorderType baseType = slot.BorderType;
			IBorderSource dibRes = new ResourceBorderSource(ResourceBorderSource.ResourcePrefix, baseType.ToString());
			IBorderSource dibDefault = dibRes;
			string str;
			// A non-empty border.txt names another source for the default artwork, which
			// ResolveSource opens.
			BorderBase.ReadFlags(dibRes, "border.txt", out str);
			if (str != null && str.Length > 0) {
				dibDefault = BorderHelper.ResolveSource(dibRes, str);
			}
			dib = new BorderPainterSource(dibDefault, null, dibRes, typeKey, null, null);
			// With caching off, nothing is stored and every instance builds its own source.
			if (ms_bCache) {
				ms_map[index].Attach(dib);
			}
			dibRes.Dispose();
			// dibDefault is disposed separately only when ResolveSource returned a different
			// object, so dibRes is never disposed twice.
			if (dibDefault != dibRes) {
				dibDefault.Dispose();
			}
		}
		m_painter = dib.BuildPainter();
		m_source = dib;
		// The static flag decides ownership, whether the source was just built or came from the
		// cache.
		m_bCache = ms_bCache;
		// restore Color & Host
		if (!clrSave.IsEmpty) {
			m_painter.FallbackColor = clrSave;
		}
		m_painter.FrameAmbient = ambientSave;
		// The new type may add or drop the Shadow flag, so the host's shadow element is refreshed.
		UpdateShadowColor();
	}

	/// <summary>
	/// Draws only the outer surface with no background. The rectangle changes made by drawing stay
	/// in the local copy of r.
	/// </summary>
	public void Draw(Graphics g, Rectangle r, Color clrExternal) {
		GraphicsEx gx = new GraphicsEx(g);
		AdornmentInfo ai = default(AdornmentInfo);
		ai.bNoBack = true;
		ai.clrExternal = clrExternal;
		PaintInfo pi = default(PaintInfo);
		pi.adornment = this;
		pi.gx = gx;
		((IAdornment)this).Draw(AdornmentItem.Surface, gx, ref r, ref ai, ref pi);
		// Detaching the Graphics leaves the wrapper holding no reference to the caller's Graphics.
		gx.Graphics = null;
	}

	/// <summary>
	/// Draws one row as a left corner cell, a stretched middle edge and a right corner cell,
	/// reading source pixels at style.SourceY. For a bottom row (BottomInfluence in the left code),
	/// style.RowY is the bottom line and each segment is lifted by its own height, but never above
	/// TopMargin. Example: RowY 200 and a 12-pixel segment give Y 188. nLeft returns the row height
	/// and nRight the right cell's height.
	/// </summary>
	private void DrawRow(ref PaintInfo pi, ref Rectangle r, ref BorderStyle style, BorderCode left, BorderCode middle, BorderCode right, out int nLeft, out int nRight) {
		Size szLeft = m_painter.GetSegmentSize(left);
		Size szMiddle = m_painter.GetSegmentSize(middle);
		Size szRight = m_painter.GetSegmentSize(right);
		bool bottom = (left & BorderCode.BottomInfluence) != 0;

		int leftWidth = szLeft.Width;
		int rowHeight = szLeft.Height;

		int rowY = style.RowY;
		Rectangle srcRect = new Rectangle(0, style.SourceY, leftWidth, rowHeight);
		Rectangle dstRect = new Rectangle(r.Left, rowY, leftWidth, rowHeight);

		int nRectBottom = style.TopMargin;
		Bitmap bmp = null;
		IGraphicsEx g2 = null;
		Point ptDst = dstRect.Location;

		// In layout mode the row is drawn into a bitmap as tall as the tallest segment. Drawing
		// restarts at 0,0, RowY becomes the bitmap height and the clamp becomes 0.
		if ((pi.paintBar & PaintBarFlags.BorderLayout) != 0) {
			rowHeight = Math.Max(Math.Max(szLeft.Height, szMiddle.Height), szRight.Height);
			bmp = new Bitmap(r.Width, rowHeight);
			g2 = pi.gx;
			Graphics gBmp = Graphics.FromImage(bmp);
			pi.gx = new GraphicsEx(gBmp);
			dstRect.X = 0;
			dstRect.Y = 0;
			rowY = rowHeight;
			nRectBottom = 0;
		}

		if (bottom) {
			dstRect.Y = Math.Max(rowY - szLeft.Height, nRectBottom);
		}

		m_painter.DrawCell(ref pi, left, ref srcRect, ref dstRect, ref style);
		srcRect.Offset(leftWidth, 0);
		dstRect.Offset(leftWidth, 0);

		// Example: a 300-pixel row with a 20-pixel left cell and a 24-pixel right cell stretches
		// the middle edge over 256 pixels.
		dstRect.Width = r.Width - leftWidth - szRight.Width;
		dstRect.Height = szMiddle.Height;
		if (bottom) {
			dstRect.Y = Math.Max(rowY - szMiddle.Height, nRectBottom);
		}

		// Bottom rows use Thickness.Height and top rows Thickness.Top.
		m_painter.DrawEdge(ref pi, middle, ref srcRect, ref dstRect, bottom ?
			m_source.Thickness.Height : m_source.Thickness.Top, true, ref style);
		srcRect.Offset(leftWidth, 0);
		dstRect.X = dstRect.Right;
		dstRect.Size = szRight;
		if (bottom) {
			dstRect.Y = Math.Max(rowY - szRight.Height, nRectBottom);
		}

		m_painter.DrawCell(ref pi, right, ref srcRect, ref dstRect, ref style);

		nLeft = rowHeight;
		nRight = szRight.Height;
		// With FillBack, the margins widen to cover the corner cells.
		if ((style.Option & BorderOption.FillBack) != 0) {
			style.LeftMargin = Math.Max(style.LeftMargin, leftWidth);
			style.RightMargin = Math.Max(style.RightMargin, szRight.Width);
		}
		// The bitmap goes back at the original point; for a bottom row that point is the bottom
		// line, so it is raised by the row height first.
		if (bmp != null) {
			if (bottom) {
				ptDst.Y -= rowHeight;
			}
			g2.Graphics.DrawImageUnscaled(bmp, ptDst);
			pi.gx.Dispose();
			pi.gx = g2;
			bmp.Dispose();
		}
	}

	/// <summary>
	/// Draws a vertical edge stretched over dstRect.Height, reading source pixels from nAccumSize
	/// down. A right column arrives with X at the frame's right edge and is shifted left by its
	/// width. The segment height is returned even when nothing is drawn, so DrawFrame can still
	/// advance its source offset.
	/// </summary>
	private int DrawColumn(ref PaintInfo pi, ref Rectangle dstRect, int nAccumSize, BorderCode code, ref BorderStyle style) {
		int thickness;
		Size sz = m_painter.GetSegmentSize(code);
		if (dstRect.Height > 0) {
			Rectangle srcRect = new Rectangle(0, nAccumSize, sz.Width, sz.Height);
			// The left column uses Thickness.Left and every other code uses Thickness.Width.
			if (code == BorderCode.OuterLeft) {
				thickness = m_source.Thickness.Left;
			} else {
				thickness = m_source.Thickness.Width;
			}
			if ((code & BorderCode.RightInfluence) != 0) {
				dstRect.X -= sz.Width;
			}
			dstRect.Width = sz.Width;

			Bitmap bmp = null;
			IGraphicsEx g2 = null;
			Point ptDst = dstRect.Location;
			// In layout mode the column is drawn into its own bitmap at 0,0 and composited
			// afterwards.
			if ((pi.paintBar & PaintBarFlags.BorderLayout) != 0) {
				bmp = new Bitmap(sz.Width, dstRect.Height);
				g2 = pi.gx;
				Graphics gBmp = Graphics.FromImage(bmp);
				pi.gx = new GraphicsEx(gBmp);
				dstRect.X = 0;
				dstRect.Y = 0;
			}

			m_painter.DrawEdge(ref pi, code, ref srcRect, ref dstRect, thickness, false, ref style);

			// g2 is non-null exactly when layout mode created the bitmap, so this restores the
			// caller's graphics.
			if (g2 != null) {
				g2.Graphics.DrawImageUnscaled(bmp, ptDst);
				pi.gx.Dispose();
				pi.gx = g2;
				bmp.Dispose();
			}
		}
		return sz.Height;
	}

	#region IAdornment Members

	/// <summary>
	/// Smoothing is switched off while drawing. When caching is on and the instance has a slot, the
	/// slot's Guard is held, and the finally block releases it even if drawing throws. Every item
	/// returns SurfaceLayout.
	/// </summary>
	AdornmentFlags IAdornment.Draw(AdornmentItem item,
		IGraphicsEx g, ref Rectangle rect, ref AdornmentInfo ai, ref PaintInfo pi) {
		SmoothFlags sf = g.Smooth;
		g.Smooth = SmoothFlags.None;
		// serializes access to a cached border shared between instances
		Mutex mtx = null;
		if (ms_bCache && m_slotIndex != -1) {
			mtx = ms_map[m_slotIndex].Guard;
			if (mtx != null) {
				mtx.WaitOne();
			}
		}
		try {
			switch (item) {
				case AdornmentItem.Surface:
					DrawSurface(ref ai, ref pi, ref rect, true);
					break;
				case AdornmentItem.InternalPart:
					// For this item nParam carries the InternalBorder side being drawn.
					DrawInternalPart(ref pi, ref rect, (InternalBorder)ai.nParam, ref ai);
					break;
				case AdornmentItem.InternalRect:
					if ((m_source.Flags & PainterFlags.InternalRect) != 0) {
						DrawInternalRect(ref pi, ref rect, ref ai);
					}
					break;
			}
		} finally {
			if (mtx != null) {
				mtx.ReleaseMutex();
			}
		}
		g.Smooth = sf;
		return AdornmentFlags.SurfaceLayout;
	}

	/// <summary>
	/// Shrinks rect to the drawable interior for the item. For Surface, nParam has opposite effects
	/// in the two modes: with MaskExternal the inset is applied only when nParam is non-zero, while
	/// without it rectInternal becomes the margin-inset area and the inset is applied only when
	/// nParam is zero.
	/// </summary>
	void IAdornment.RecalcLayout(AdornmentItem item, ref Rectangle rect, ref Rectangle rectInternal, int nParam) {
		switch (item) {
			case AdornmentItem.Surface: {
				if (m_host != null && m_source.Elements != null) {
					foreach (AdornmentElementEntry entry in m_source.Elements) {
						entry.DrawDefault(m_host);
					}
				}
				if ((m_source.Flags & PainterFlags.MaskExternal) != 0) {
					if (nParam != 0) {
						m_painter.ApplyInset(ref rect, true, m_source);
					}
				} else {
					rectInternal = m_painter.InsetRect(ref rect, ref m_source.MarginBounds);

					if (nParam == 0) {
						m_painter.ApplyInset(ref rect, true, m_source);
					}
				}
				break;
			}
			case AdornmentItem.InternalPart: {
				RecalcInternalPart(ref rect, ref rectInternal, (InternalBorder)nParam);
				break;
			}
			case AdornmentItem.InternalRect: {
				if ((m_source.Flags & PainterFlags.InternalRect) != 0) {
					RecalcInternalRect(ref rect);
				}
				break;
			}
		}
	}

	/// <summary>
	/// Vertical sides report ContentBounds Top and Height, horizontal sides Left and Width.
	/// </summary>
	void IAdornment.GetInternalOffset(IAdornment ad, InternalBorder border, out int before, out int after) {
		if ((border & InternalBorder.Vertical) != 0) {
			before = m_source.ContentBounds.Top;
			after = m_source.ContentBounds.Height;
		} else {
			before = m_source.ContentBounds.Left;
			after = m_source.ContentBounds.Width;
		}
	}

	AdornmentFlags IAdornment.Flags {
		get {
			// PaintProcess is always set; the source flags add the rest.
			AdornmentFlags flags = AdornmentFlags.PaintProcess;
			if ((m_source.Flags & PainterFlags.AdvancedDib) != 0) {
				flags |= AdornmentFlags.AdvancedDib;
			}
			if ((m_source.Flags & PainterFlags.MaskExternal) == 0) {
				flags |= AdornmentFlags.InternalRectUseLayout;
			}
			if ((m_source.Flags & PainterFlags.InternalLine) != 0) {
				flags |= AdornmentFlags.HasLineInternal;
			}
			return flags;
		}
	}

	IAdornmentHost IAdornment.Host {
		get {
			return m_host;
		}
		// value must be non-null, because its FrameAmbient is read at once.
		set {
			m_host = value;
			m_painter.FrameAmbient = value.FrameAmbient;
			UpdateShadowColor();
		}
	}

	/// <summary>
	/// With the Shadow flag the host gets the source's color element; otherwise it gets
	/// ElementColor.None. With no host it does nothing, and the Host setter calls it again once one
	/// is set.
	/// </summary>
	private void UpdateShadowColor() {
		if (m_host != null) {
			ElementColor color = ElementColor.None;
			// adornment has shadow element, then shadow color should be provided
			if ((m_source.Flags & PainterFlags.Shadow) == PainterFlags.Shadow) {
				color = m_source.ColorSource;
			}
			m_host.SetElementInfo(AdornmentElement.Shadow, color);
		}
	}

	#endregion

	/// <summary>
	/// After AdjustSize shrinks r, the top row is drawn, then each column fills the space between
	/// its top and bottom corners. Example: r height 200, top-left 16 and bottom-left 14 give a
	/// left column 170 pixels tall starting at r.Top + 16. The bottom row's artwork is read below
	/// the top row plus the left column segment in the source, and it is bottom-aligned on
	/// r.Bottom.
	/// </summary>
	private void DrawFrame(ref PaintInfo pi, ref Rectangle r, ref BorderStyle style) {
		int nLeftCol, nLeft, nRight;
		Rectangle rc = new Rectangle(0, 0, 0, 0);
		m_painter.AdjustSize(ref r, m_source);
		DrawRow(ref pi, ref r, ref style, style.TopLeftCode, style.TopCode, style.TopRightCode, out nLeft, out nRight);
		style.TopMargin = Math.Max(nLeft, nRight);
		rc.X = r.Left;
		rc.Y = r.Top + nLeft;
		rc.Height = r.Height - (nLeft + m_painter.GetSegmentSize(style.BottomLeftCode).Height);
		nLeftCol = DrawColumn(ref pi, ref rc, nLeft, style.LeftCode, ref style);
		rc.X = r.Right;
		rc.Y = r.Top + nRight;
		rc.Height = r.Height - (nRight + m_painter.GetSegmentSize(style.BottomRightCode).Height);
		// Both columns read their source starting at the top-left row height.
		DrawColumn(ref pi, ref rc, nLeft, style.RightCode, ref style);
		nLeft += nLeftCol;
		style.SourceY = nLeft;
		style.RowY = r.Bottom;
		DrawRow(ref pi, ref r, ref style, style.BottomLeftCode, style.BottomCode, style.BottomRightCode, out nLeft, out nRight);
		style.BottomMargin = Math.Max(nLeft, nRight);
	}

	/// <summary>
	/// An optional gradient is filled first, with colors taken from the frame ambient. The
	/// rectangle is then adjusted, the outer bands are painted in the external color, and the
	/// background area is recorded in ai.rBack. The frame and its elements are drawn next, and rect
	/// is finally inset to the interior left for the caller.
	/// </summary>
	private void DrawSurface(ref AdornmentInfo ai, ref PaintInfo pi, ref Rectangle rect, bool bDrawElements) {
		Rectangle rc;
		Brush brush;
		Rectangle rOrig = rect;
		int dx, dy;
		IGraphicsEx gx = pi.gx;
		if ((m_source.Flags & PainterFlags.GradientList) != 0 && m_painter.FrameAmbient != null) {
			Rectangle[] rects = m_painter.ComputeRects(m_source.GradientSegments, rect);
			if (rects != null) {
				Color clrFrom = m_painter.FrameAmbient.GetElementColor(m_source.ColorSource, m_painter.FallbackColor);
				Color clrTo = m_painter.FrameAmbient.GetElementColor(m_source.GradientColor, Color.Empty);
				Brush gradient = new LinearGradientBrush(rOrig, clrFrom, clrTo, m_source.GradientMode);
				pi.gx.FillRectangles(gradient, rects);
				gradient.Dispose();
			}
		}
		m_painter.UpdateColor(m_source, ref ai);
		m_painter.AdjustSize(ref rect, m_source);
		// dx and dy measure how much AdjustSize removed, so the bottom and right bands can be
		// widened to cover it. Example: width 300 to 296 with outer.Width 5 gives a right band 9
		// pixels wide.
		dx = rOrig.Width - rect.Width;
		dy = rOrig.Height - rect.Height;
		Rectangle outer;
		// A transparent external color skips the outer fill and the external corners.
		if (ai.clrExternal != Color.Transparent) {
			brush = new SolidBrush(ai.clrExternal);
			outer = m_source.OuterBounds;
			if (outer.Top != 0) {
				rc = new Rectangle(rOrig.Left, rOrig.Top, rOrig.Width, outer.Top);
				gx.FillRectangle(brush, rc);
			}
			if (outer.Left != 0) {
				rc = new Rectangle(rOrig.Left, rOrig.Top, outer.Left, rOrig.Height);
				gx.FillRectangle(brush, rc);
			}
			if (outer.Height != 0) {
				rc = new Rectangle(rOrig.Left, rOrig.Bottom - outer.Height - dy, rOrig.Width, outer.Height + dy);
				gx.FillRectangle(brush, rc);
			}
			if (outer.Width != 0) {
				rc = new Rectangle(rOrig.Right - outer.Width - dx, rOrig.Top, outer.Width + dx, rOrig.Height);
				gx.FillRectangle(brush, rc);
			}
			brush.Dispose();
			if ((m_source.Flags & PainterFlags.ExternalCorners) != 0) {
				m_painter.DrawCorners(ref pi, ref rOrig);
			}
		}
		// ai.rBack keeps the margin-inset background so that DrawInternalPart can carve strips
		// from it.
		rc = m_painter.InsetRect(ref rect, ref m_source.MarginBounds);
		if (!ai.bNoBack) {
			BorderHelper.PaintBorderBackground(ref pi, ref rc, ai.adornmentBack, ai.clrBack, null);
		}
		ai.rBack = rc;
		BorderStyle style = default(BorderStyle);
		style.Option = BorderOption.None;
		style.SourceY = 0;
		style.RowY = rect.Top;
		style.PrimaryColor = ai.clrBack;
		style.SecondaryColor = ai.clrExternal;
		style.TopLeftCode = BorderCode.OuterTopLeft;
		style.TopCode = BorderCode.OuterTop;
		style.TopRightCode = BorderCode.OuterTopRight;
		style.BottomLeftCode = BorderCode.OuterBottomLeft;
		style.BottomCode = BorderCode.OuterBottom;
		style.BottomRightCode = BorderCode.OuterBottomRight;
		style.LeftCode = BorderCode.OuterLeft;
		style.RightCode = BorderCode.OuterRight;
		DrawFrame(ref pi, ref rect, ref style);
		// DrawInternalPart passes false here so that elements are drawn only once.
		if (bDrawElements && ai.host != null && m_source.Elements != null) {
			foreach (AdornmentElementEntry entry in m_source.Elements) {
				entry.Draw(ai.host, pi.gx, ref rect);
			}
		}
		m_painter.ApplyInset(ref rect, false, m_source);
	}

	/// <summary>
	/// With MaskExternal, it removes a Spacing-wide or Gap-tall strip from rect, fills the strip
	/// with the external color and draws a full surface in the rest. Example: rect X 0, width 400,
	/// Spacing 8: for Right the strip is 0..8 and rect becomes X 8, width 392; for Left the strip
	/// starts at 392.
	/// </summary>
	private void DrawInternalPart(ref PaintInfo pi, ref Rectangle rect, InternalBorder border, ref AdornmentInfo ai) {
		int size, pos;
		Rectangle rc;
		if ((m_source.Flags & PainterFlags.MaskExternal) != 0) {
			if ((border & InternalBorder.Vertical) != 0) {
				size = m_source.Spacing;
				rect.Width -= size;
				if (border == InternalBorder.Right) {
					pos = rect.X;
					rect.X += size;
				} else {
					pos = rect.Right;
				}
				rc = new Rectangle(pos, rect.Y, size, rect.Height);
			} else {
				size = m_source.Gap;
				rect.Height -= size;
				if (border == InternalBorder.Bottom) {
					pos = rect.Y;
					rect.Y += size;
				} else {
					pos = rect.Bottom;
				}
				rc = new Rectangle(rect.X, pos, rect.Width, size);
			}
			BorderHelper.PaintBorderBackground(ref pi, ref rc, null, ai.clrExternal, null);
			DrawSurface(ref ai, ref pi, ref rect, false);
			return;
		}
		// Without the mask, the side's share of ai.rBack is painted and removed from it, a
		// separator is drawn (cap, stretched edge, cap), and rect shrinks by ContentBounds.Width
		// or TextBounds.Height.
		Rectangle srcRect = new Rectangle(0, 0, 0, 0);
		Rectangle dst = ai.rBack;
		BorderStyle style = default(BorderStyle);
		int consumed;
		if ((border & InternalBorder.Vertical) != 0) {
			if (border == InternalBorder.Left) {
				if ((m_source.Flags & PainterFlags.InternalLine) == 0) {
					dst.Width = dst.Left - rect.Left + rect.Width;
					dst.Width += m_source.ContentArea.Left;
					consumed = dst.Width + m_source.LabelArea.Left;
				} else {
					dst.Width = rect.Left - dst.Left + rect.Width;
					consumed = dst.Width;
				}
				// Moving rBack past the consumed strip keeps the next internal part from
				// overlapping it.
				ai.rBack.X += consumed;
			} else {
				dst.Width = dst.Right - rect.Right + rect.Width - m_source.ContentArea.Width;
				dst.X = ai.rBack.Right - dst.Width;
				consumed = dst.Width + m_source.LabelArea.Width;
			}
			ai.rBack.Width -= consumed;
		} else {
			if (border == InternalBorder.Top) {
				if ((m_source.Flags & PainterFlags.InternalLine) == 0) {
					dst.Height = dst.Top - rect.Top + rect.Height;
					dst.Height += m_source.ContentArea.Top;
					consumed = dst.Height + m_source.LabelArea.Top;
				} else {
					dst.Height = rect.Top - dst.Top + rect.Height;
					consumed = dst.Height;
				}
				ai.rBack.Y += consumed;
			} else {
				dst.Height = dst.Bottom - rect.Bottom + rect.Height - m_source.ContentArea.Height;
				dst.Y = ai.rBack.Bottom - dst.Height;
				consumed = dst.Height + m_source.LabelArea.Height;
			}
			ai.rBack.Height -= consumed;
		}
		if (!ai.bNoBack) {
			BorderHelper.PaintBorderBackground(ref pi, ref dst, ai.adornmentBack, ai.clrBack, ai.host);
		}
		dst = rect;
		if ((border & InternalBorder.Vertical) != 0) {
			if (!ai.bNoAdornment) {
				Size szTop = m_painter.GetSegmentSize(BorderCode.SeparatorVertTop);
				Size szBottom = m_painter.GetSegmentSize(BorderCode.SeparatorVertBottom);
				if (border == InternalBorder.Left) {
					dst.X = dst.Right - m_source.Spacing;
					style.IsVisible = false;
				} else {
					dst.X += m_source.ContentBounds.Left;
					style.IsVisible = true;
				}
				dst.Y -= m_source.ContentBounds.Top;
				dst.Size = szTop;
				m_painter.DrawCell(ref pi, BorderCode.SeparatorVertTop, ref srcRect, ref dst, ref style);
				dst.Y += szTop.Height;
				// Example: rect 100 tall, ContentBounds Top 4 and Height 6, caps 8 and 8 give a
				// 94-pixel edge.
				dst.Height = rect.Height + m_source.ContentBounds.Top + m_source.ContentBounds.Height - (szTop.Height + szBottom.Height);
				dst.Width = m_painter.GetSegmentSize(BorderCode.SeparatorVert).Width;
				m_painter.DrawEdge(ref pi, BorderCode.SeparatorVert, ref srcRect, ref dst, m_source.Thickness.Left, false, ref style);
				dst.Y = rect.Bottom - szBottom.Height + m_source.ContentBounds.Height;
				dst.Size = szBottom;
				m_painter.DrawCell(ref pi, BorderCode.SeparatorVertBottom, ref srcRect, ref dst, ref style);
			}
			int width = m_source.ContentBounds.Width;
			if (border == InternalBorder.Right) {
				rect.X += width;
			}
			rect.Width -= width;
			return;
		}
		if (!ai.bNoAdornment) {
			Size szLeft = m_painter.GetSegmentSize(BorderCode.SeparatorHorzLeft);
			Size szRight = m_painter.GetSegmentSize(BorderCode.SeparatorHorzRight);
			if (border == InternalBorder.Top) {
				dst.Y = dst.Bottom - m_source.Gap;
				style.IsVisible = false;
			} else {
				dst.Y += m_source.TextBounds.Top;
				style.IsVisible = true;
			}
			dst.X -= m_source.TextBounds.Left;
			dst.Size = szLeft;
			m_painter.DrawCell(ref pi, BorderCode.SeparatorHorzLeft, ref srcRect, ref dst, ref style);
			dst.X += szLeft.Width;
			// Same arithmetic as the vertical case, using TextBounds Left and Width with the
			// horizontal caps.
			dst.Width = rect.Width + m_source.TextBounds.Left + m_source.TextBounds.Width - (szLeft.Width + szRight.Width);
			dst.Height = m_painter.GetSegmentSize(BorderCode.SeparatorHorz).Height;
			m_painter.DrawEdge(ref pi, BorderCode.SeparatorHorz, ref srcRect, ref dst, m_source.Thickness.Top, true, ref style);
			dst.X = rect.Right - szRight.Width + m_source.TextBounds.Width;
			dst.Size = szRight;
			m_painter.DrawCell(ref pi, BorderCode.SeparatorHorzRight, ref srcRect, ref dst, ref style);
		}
		int height = m_source.TextBounds.Height;
		if (border == InternalBorder.Bottom) {
			rect.Y += height;
		}
		rect.Height -= height;
	}

	/// <summary>
	/// When the painter supplies an inner adornment, drawing is delegated to it with clrExternal
	/// temporarily set to the painter color and then restored. Otherwise an inner frame is drawn
	/// with Inner* edges when InternalRectExtra is set and separator edges when it is not, and rect
	/// is then reduced to the inner area.
	/// </summary>
	private void DrawInternalRect(ref PaintInfo pi, ref Rectangle rect, ref AdornmentInfo ai) {
		BorderCode top, left, right, bottom;
		IAdornment inner = m_painter.Adornment;
		if (inner != null) {
			Color clrSave = ai.clrExternal;
			ai.clrExternal = m_painter.Color;
			inner.Draw(AdornmentItem.Surface, pi.gx, ref rect, ref ai, ref pi);
			ai.clrExternal = clrSave;
			return;
		}
		m_painter.AdjustSize(ref rect, m_source);
		if ((m_source.Flags & PainterFlags.InternalRectExtra) == 0) {
			top = BorderCode.SeparatorHorz;
			left = BorderCode.SeparatorVert;
			right = BorderCode.SeparatorVert;
			bottom = BorderCode.SeparatorHorz;
		} else {
			top = BorderCode.InnerTop;
			left = BorderCode.InnerLeft;
			right = BorderCode.InnerRight;
			bottom = BorderCode.InnerBottom;
		}
		BorderStyle style = default(BorderStyle);
		style.Option = BorderOption.InternalRect;
		// The back is filled only when its color differs from the external color and is not
		// transparent; the fill happens before the frame so the frame draws over it.
		if (ai.clrBack != ai.clrExternal && ai.clrBack != Color.Transparent) {
			style.Option |= BorderOption.FillBack;
		}
		style.SourceY = 0;
		style.RowY = rect.Top;
		style.PrimaryColor = ai.clrBack;
		style.SecondaryColor = ai.clrExternal;
		style.TopLeftCode = BorderCode.InnerTopLeft;
		style.TopCode = top;
		style.TopRightCode = BorderCode.InnerTopRight;
		style.BottomLeftCode = BorderCode.InnerBottomLeft;
		style.BottomCode = bottom;
		style.BottomRightCode = BorderCode.InnerBottomRight;
		style.LeftCode = left;
		style.RightCode = right;
		if ((style.Option & BorderOption.FillBack) != 0) {
			Rectangle[] rects = m_painter.ComputeRects(m_source.Segments, rect);
			if (rects != null) {
				Brush brush = new SolidBrush(ai.clrBack);
				pi.gx.FillRectangles(brush, rects);
				brush.Dispose();
			}
		}
		DrawFrame(ref pi, ref rect, ref style);
		RecalcInternalRect(ref rect);
	}

	/// <summary>
	/// Repeats DrawInternalPart's geometry without drawing. rect loses Spacing or Gap when masked,
	/// and ContentBounds.Width or TextBounds.Height when not. rectInternal loses the matching
	/// LabelArea side, and for Right and Bottom both rectangles also move forward.
	/// </summary>
	private void RecalcInternalPart(ref Rectangle rect, ref Rectangle rectInternal, InternalBorder border) {
		int size;
		int offset = 0;
		bool masked = (m_source.Flags & PainterFlags.MaskExternal) != 0;
		if (masked) {
			m_painter.ApplyInset(ref rect, true, m_source);
		}
		if ((border & InternalBorder.Vertical) != 0) {
			if (masked) {
				size = m_source.Spacing;
			} else {
				size = m_source.ContentBounds.Width;
			}
			if (border == InternalBorder.Right) {
				offset = m_source.LabelArea.Width;
				rect.X += size;
				rectInternal.X += offset;
			} else {
				offset = m_source.LabelArea.Left;
			}
			rect.Width -= size;
			rectInternal.Width -= offset;
			return;
		}
		if (masked) {
			size = m_source.Gap;
		} else {
			size = m_source.TextBounds.Height;
		}
		if (border == InternalBorder.Bottom) {
			offset = m_source.LabelArea.Height;
			rect.Y += size;
			rectInternal.Y += offset;
		} else {
			offset = m_source.LabelArea.Top;
		}
		rect.Height -= size;
		rectInternal.Height -= offset;
	}

	/// <summary>
	/// Delegates to the inner adornment when there is one; otherwise insets by InnerBounds.
	/// </summary>
	private void RecalcInternalRect(ref Rectangle rect) {
		IAdornment inner = m_painter.Adornment;
		if (inner != null) {
			Rectangle rectInternal = rect;
			inner.RecalcLayout(AdornmentItem.Surface, ref rect, ref rectInternal, 0);
			return;
		}
		rect = m_painter.InsetRect(ref rect, ref m_source.InnerBounds);
	}

	#region ImageBorderConverter

	public class ImageBorderConverter : TypeConverter {
		#region TypeConverter implementation

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) {
			if (destinationType == typeof(InstanceDescriptor)) {
				return true;
			}
			return base.CanConvertTo(context, destinationType);
		}

		/// <summary>
		/// The descriptor is marked incomplete, so the designer serializer also writes the
		/// remaining properties such as Color.
		/// </summary>
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture,
			object value, Type destinationType) {
			if (destinationType == typeof(InstanceDescriptor)) {
				ImageBorder ib = (ImageBorder)value;
				ConstructorInfo ci = typeof(ImageBorder).GetConstructor(
					new Type[] { typeof(ImageBorderType) });
				object[] a = new object[] { ib.Type };
				return new InstanceDescriptor(ci, a, false);
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}

		/// <summary>
		/// Returning the instance's own properties lets a property grid expand the border.
		/// </summary>
		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context,
			object value, Attribute[] attributes) {
			return TypeDescriptor.GetProperties(value, attributes);
		}

		public override bool GetPropertiesSupported(ITypeDescriptorContext context) {
			return true;
		}

		#endregion // TypeConverter implementation
	}

	#endregion ImageBorderConverter
}
} // ns
