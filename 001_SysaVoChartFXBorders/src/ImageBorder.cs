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
[TypeConverter(typeof(ImageBorder.ImageBorderConverter))]
public sealed class ImageBorder : MarshalByRefObject, IAdornment, IDisposable, IPersistable, IBorderAdornment {
	internal const string BorderFileName = "border01.bmp";
	internal const string MaskFileName = "mask01.bmp";
	internal const string MaskExtFileName = "maskExt01.bmp";

	private BorderPainter m_b;
	private BorderBase m_MbmDib;
	private bool m_bCache;
	private ImageBorderType m_Type;
	private IAdornmentHost m_host;
	private int m_type;
	private static BorderSlot[] ms_map;
	private static bool ms_bCache;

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
		int count = Enum.GetValues(typeof(ImageBorderType)).Length;
		ms_map = new BorderSlot[count];
		for (int i = 0; i < count; i++) {
			ms_map[i].BorderType = (ImageBorderType)i;
		}
		ms_map[3].BorderType = ImageBorderType.Arch;
		ms_map[4].BorderType = ImageBorderType.Arch;
		ms_map[5].BorderType = ImageBorderType.Arch;
		ms_map[7].BorderType = ImageBorderType.Solid;
		ms_map[8].BorderType = ImageBorderType.Solid;
		ms_map[9].BorderType = ImageBorderType.Solid;
		ms_map[10].BorderType = ImageBorderType.Solid;
		ms_map[11].BorderType = ImageBorderType.Solid;
		ms_map[12].BorderType = ImageBorderType.Solid;
		ms_map[13].BorderType = ImageBorderType.Solid;
		ms_map[17].BorderType = ImageBorderType.Rounded;
		ms_map[18].BorderType = ImageBorderType.Rounded;
		ms_map[19].BorderType = ImageBorderType.Rounded;
	}

	void IPersistable.Serialize(bool bSave, IPersistBase sp) {
		m_Type = (ImageBorderType)sp.Serialize("Type", (Enum)m_Type, (Enum)ImageBorderType.Emboss);
		sp.Serialize("Color", ref m_b.FallbackColor, Color.Empty);
		if (!bSave) {
			SetType(m_Type, true);
		}
	}

	public ImageBorder() : this(ImageBorderType.Emboss)
		{}

	public ImageBorder(ImageBorderType type) : this(type, Color.Empty)
		{}

	public ImageBorder(ImageBorderType type, Color color) {
		SetType(type, false);
		if (!color.IsEmpty) {
			m_b.Color = color;
		}
	}

	public ImageBorder(string fileName) {
		m_type = -1;
		BorderBase dib = null;
		string ext = Path.GetExtension(fileName).ToLower(CultureInfo.CurrentCulture);
		m_bCache = false;
		if (ext == ".resources") {
			ResourceBorderSource source = new ResourceBorderSource(null, fileName);
			dib = new BorderPainterSource(source, null, source, BorderFileName,
				Path.GetFileNameWithoutExtension(fileName) + ".txt", null);
			source.Dispose();
		}
		if (dib != null) {
			m_b = dib.BuildPainter();
			m_MbmDib = dib;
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
		get {
			return m_b.Color;
		}
		set {
			m_b.Color = value;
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
		return !m_b.FallbackColor.IsEmpty;
	}

	// undocumented, for Windows Forms Designer only
	[EditorBrowsable(EditorBrowsableState.Never)]
	public bool ShouldSerializeAssemblyName() {
		return false;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public void ResetColor() {
		Color = Color.Empty;
	}

	#region IDisposable Members

	void IDisposable.Dispose() {
		m_b.Dispose();
		if (!m_bCache) {
			m_MbmDib.Dispose();
		}
	}

	#endregion

	private void SetType(ImageBorderType type, bool bDispose) {
		string typeKey;
		int type_ = (int)type;
		BorderBase dib;
		// note we save Color & Host and restore them after creation
		Color clrSave = Color.Empty;
		IFrameAmbient ambientSave = null;
		if (m_b != null) {
			clrSave = m_b.FallbackColor;
			ambientSave = m_b.FrameAmbient;
		}
		// dispose the stuff created for the previous material
		if (bDispose) {
			((IDisposable)this).Dispose();
		}
		// recreate for the new material
		m_Type = type;
		m_type = type_;
		BorderSlot slot = ms_map[type_];
		if (slot.Source != null) {
			dib = slot.Source;
		} else {
			typeKey = ((Enum)type).ToString(CultureInfo.InvariantCulture);
			bool bGreatScott = true;
			ImageBorderType dibbase = slot.BorderType;
			IBorderSource dibRes = new ResourceBorderSource("Res.", dibbase.ToString());
			IBorderSource dibDefault = dibRes;
			if (bGreatScott) {
				string str;
				BorderBase.ReadFlags(dibRes, "border.txt", out str);
				if (str != null && str.Length > 0) {
					dibDefault = BorderHelper.ResolveSource(dibRes, str);
				}
			}
			dib = new BorderPainterSource(dibDefault, null, dibRes, typeKey, null, null);
			if (ms_bCache) {
				ms_map[type_].Attach(dib);
			}
			dibRes.Dispose();
			if (dibDefault != dibRes) {
				dibDefault.Dispose();
			}
		}
		m_b = dib.BuildPainter();
		m_MbmDib = dib;
		m_bCache = ms_bCache;
		// restore Color & Host
		if (!clrSave.IsEmpty) {
			m_b.FallbackColor = clrSave;
		}
		m_b.FrameAmbient = ambientSave;
		UpdateShadowColor();
	}

	public void Draw(Graphics g, Rectangle r, Color clrExternal) {
		GraphicsEx gx = new GraphicsEx(g);
		AdornmentInfo ai;
		ai = default(AdornmentInfo);
		ai.bNoBack = true;
		ai.clrExternal = clrExternal;
		PaintInfo pi;
		pi = default(PaintInfo);
		pi.adornment = this;
		pi.gx = gx;
		((IAdornment)this).Draw(AdornmentItem.Surface, gx, ref r, ref ai, ref pi);
		gx.Graphics = null;
	}

	private void DrawRow(ref PaintInfo pi, ref Rectangle r, ref BorderStyle style, BorderCode left, BorderCode middle, BorderCode right, out int nLeft, out int nRight) {
		Size szLeft = m_b.GetSegmentSize(left);
		Size szMiddle = m_b.GetSegmentSize(middle);
		Size szRight = m_b.GetSegmentSize(right);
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

		m_b.DrawCell(ref pi, left, ref srcRect, ref dstRect, ref style);
		srcRect.Offset(leftWidth, 0);
		dstRect.Offset(leftWidth, 0);

		dstRect.Width = r.Width - leftWidth - szRight.Width;
		dstRect.Height = szMiddle.Height;
		if (bottom) {
			dstRect.Y = Math.Max(rowY - szMiddle.Height, nRectBottom);
		}

		m_b.DrawEdge(ref pi, middle, ref srcRect, ref dstRect, bottom ?
			m_MbmDib.Thickness.Height : m_MbmDib.Thickness.Top, true, ref style);
		srcRect.Offset(leftWidth, 0);
		dstRect.X = dstRect.Right;
		dstRect.Size = szRight;
		if (bottom) {
			dstRect.Y = Math.Max(rowY - szRight.Height, nRectBottom);
		}

		m_b.DrawCell(ref pi, right, ref srcRect, ref dstRect, ref style);

		nLeft = rowHeight;
		nRight = szRight.Height;
		if ((style.Option & BorderOption.FillBack) != 0) {
			style.LeftMargin = Math.Max(style.LeftMargin, leftWidth);
			style.RightMargin = Math.Max(style.RightMargin, szRight.Width);
		}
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

	private int DrawColumn(ref PaintInfo pi, ref Rectangle dstRect, int nAccumSize, BorderCode code, ref BorderStyle style) {
		int thickness;
		Size sz = m_b.GetSegmentSize(code);
		if (dstRect.Height > 0) {
			Rectangle srcRect = new Rectangle(0, nAccumSize, sz.Width, sz.Height);
			if (code == BorderCode.OuterLeft) {
				thickness = m_MbmDib.Thickness.Left;
			} else {
				thickness = m_MbmDib.Thickness.Width;
			}
			if ((code & BorderCode.RightInfluence) != 0) {
				dstRect.X -= sz.Width;
			}
			dstRect.Width = sz.Width;

			Bitmap bmp = null;
			IGraphicsEx g2 = null;
			Point ptDst = dstRect.Location;
			if ((pi.paintBar & PaintBarFlags.BorderLayout) != 0) {
				bmp = new Bitmap(sz.Width, dstRect.Height);
				g2 = pi.gx;
				Graphics gBmp = Graphics.FromImage(bmp);
				pi.gx = new GraphicsEx(gBmp);
				dstRect.X = 0;
				dstRect.Y = 0;
			}

			m_b.DrawEdge(ref pi, code, ref srcRect, ref dstRect, thickness, false, ref style);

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

	AdornmentFlags IAdornment.Draw(AdornmentItem item,
		IGraphicsEx g, ref Rectangle rect, ref AdornmentInfo ai, ref PaintInfo pi) {
		SmoothFlags sf = g.Smooth;
		g.Smooth = SmoothFlags.None;
		// serializes access to a cached border shared between instances
		Mutex mtx = null;
		if (ms_bCache && m_type != -1) {
			mtx = ms_map[m_type].Guard;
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
					DrawInternalPart(ref pi, ref rect, (InternalBorder)ai.nParam, ref ai);
					break;
				case AdornmentItem.InternalRect:
					if ((m_MbmDib.Flags & PainterFlags.InternalRect) != 0) {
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

	void IAdornment.RecalcLayout(AdornmentItem item, ref Rectangle rect, ref Rectangle rectInternal, int nParam) {
		switch (item) {
			case AdornmentItem.Surface: {
				if (m_host != null && m_MbmDib.Elements != null) {
					foreach (AdornmentElementEntry entry in m_MbmDib.Elements) {
						entry.DrawDefault(m_host);
					}
				}
				if ((m_MbmDib.Flags & PainterFlags.MaskExternal) != 0) {
					if (nParam != 0) {
						m_b.ApplyInset(ref rect, true, m_MbmDib);
					}
				} else {
					rectInternal = m_b.InsetRect(ref rect, ref m_MbmDib.MarginBounds);

					if (nParam == 0) {
						m_b.ApplyInset(ref rect, true, m_MbmDib);
					}
				}
				break;
			}
			case AdornmentItem.InternalPart: {
				RecalcInternalPart(ref rect, ref rectInternal, (InternalBorder)nParam);
				break;
			}
			case AdornmentItem.InternalRect: {
				if ((m_MbmDib.Flags & PainterFlags.InternalRect) != 0) {
					RecalcInternalRect(ref rect);
				}
				break;
			}
		}
	}

	void IAdornment.GetInternalOffset(IAdornment ad, InternalBorder border, out int before, out int after) {
		if ((border & InternalBorder.Vertical) != 0) {
			before = m_MbmDib.ContentBounds.Top;
			after = m_MbmDib.ContentBounds.Height;
		} else {
			before = m_MbmDib.ContentBounds.Left;
			after = m_MbmDib.ContentBounds.Width;
		}
	}

	AdornmentFlags IAdornment.Flags {
		get {
			AdornmentFlags flags = AdornmentFlags.PaintProcess;
			if ((m_MbmDib.Flags & PainterFlags.AdvancedDib) != 0) {
				flags |= AdornmentFlags.AdvancedDib;
			}
			if ((m_MbmDib.Flags & PainterFlags.MaskExternal) == 0) {
				flags |= AdornmentFlags.InternalRectUseLayout;
			}
			if ((m_MbmDib.Flags & PainterFlags.InternalLine) != 0) {
				flags |= AdornmentFlags.HasLineInternal;
			}
			return flags;
		}
	}

	IAdornmentHost IAdornment.Host {
		get {
			return m_host;
		}
		set {
			m_host = value;
			m_b.FrameAmbient = value.FrameAmbient;
			UpdateShadowColor();
		}
	}

	private void UpdateShadowColor() {
		if (m_host != null) {
			ElementColor color = ElementColor.None;
			// adornment has shadow element, then shadow color should be provided
			if ((m_MbmDib.Flags & PainterFlags.Shadow) == PainterFlags.Shadow) {
				color = m_MbmDib.ColorSource;
			}
			m_host.SetElementInfo(AdornmentElement.Shadow, color);
		}
	}

	#endregion

	private void DrawFrame(ref PaintInfo pi, ref Rectangle r, ref BorderStyle style) {
		int nLeftCol, nLeft, nRight;
		Rectangle rc = new Rectangle(0, 0, 0, 0);
		m_b.AdjustSize(ref r, m_MbmDib);
		DrawRow(ref pi, ref r, ref style, style.TopLeftCode, style.TopCode, style.TopRightCode, out nLeft, out nRight);
		style.TopMargin = Math.Max(nLeft, nRight);
		rc.X = r.Left;
		rc.Y = r.Top + nLeft;
		rc.Height = r.Height - (nLeft + m_b.GetSegmentSize(style.BottomLeftCode).Height);
		nLeftCol = DrawColumn(ref pi, ref rc, nLeft, style.LeftCode, ref style);
		rc.X = r.Right;
		rc.Y = r.Top + nRight;
		rc.Height = r.Height - (nRight + m_b.GetSegmentSize(style.BottomRightCode).Height);
		DrawColumn(ref pi, ref rc, nLeft, style.RightCode, ref style);
		nLeft += nLeftCol;
		style.SourceY = nLeft;
		style.RowY = r.Bottom;
		DrawRow(ref pi, ref r, ref style, style.BottomLeftCode, style.BottomCode, style.BottomRightCode, out nLeft, out nRight);
		style.BottomMargin = Math.Max(nLeft, nRight);
	}

	private void DrawSurface(ref AdornmentInfo ai, ref PaintInfo pi, ref Rectangle rect, bool bDrawElements) {
		Rectangle rc;
		Brush brush;
		Rectangle rOrig = rect;
		int dx, dy;
		IGraphicsEx gx = pi.gx;
		if ((m_MbmDib.Flags & PainterFlags.GradientList) != 0 && m_b.FrameAmbient != null) {
			Rectangle[] rects = m_b.ComputeRects(m_MbmDib.GradientSegments, rect);
			if (rects != null) {
				Color clrFrom = m_b.FrameAmbient.GetElementColor(m_MbmDib.ColorSource, m_b.FallbackColor);
				Color clrTo = m_b.FrameAmbient.GetElementColor(m_MbmDib.GradientColor, Color.Empty);
				Brush gradient = new LinearGradientBrush(rOrig, clrFrom, clrTo, m_MbmDib.GradientMode);
				pi.gx.FillRectangles(gradient, rects);
				gradient.Dispose();
			}
		}
		m_b.UpdateColor(m_MbmDib, ref ai);
		m_b.AdjustSize(ref rect, m_MbmDib);
		dx = rOrig.Width - rect.Width;
		dy = rOrig.Height - rect.Height;
		Rectangle outer;
		if (ai.clrExternal != Color.Transparent) {
			brush = new SolidBrush(ai.clrExternal);
			outer = m_MbmDib.OuterBounds;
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
			if ((m_MbmDib.Flags & PainterFlags.ExternalCorners) != 0) {
				m_b.DrawCorners(ref pi, ref rOrig);
			}
		}
		rc = m_b.InsetRect(ref rect, ref m_MbmDib.MarginBounds);
		if (!ai.bNoBack) {
			BorderHelper.PaintBorderBackground(ref pi, ref rc, ai.adornmentBack, ai.clrBack, null);
		}
		ai.rBack = rc;
		BorderStyle style;
		style = default(BorderStyle);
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
		if (bDrawElements && ai.host != null && m_MbmDib.Elements != null) {
			foreach (AdornmentElementEntry entry in m_MbmDib.Elements) {
				entry.Draw(ai.host, pi.gx, ref rect);
			}
		}
		m_b.ApplyInset(ref rect, false, m_MbmDib);
	}

	private void DrawInternalPart(ref PaintInfo pi, ref Rectangle rect, InternalBorder border, ref AdornmentInfo ai) {
		int size, pos;
		Rectangle rc;
		if ((m_MbmDib.Flags & PainterFlags.MaskExternal) != 0) {
			if ((border & InternalBorder.Vertical) != 0) {
				size = m_MbmDib.Spacing;
				rect.Width -= size;
				if (border == InternalBorder.Right) {
					pos = rect.X;
					rect.X += size;
				} else {
					pos = rect.Right;
				}
				rc = new Rectangle(pos, rect.Y, size, rect.Height);
			} else {
				size = m_MbmDib.Gap;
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
		Rectangle srcRect = new Rectangle(0, 0, 0, 0);
		Rectangle dst = ai.rBack;
		BorderStyle style;
		style = default(BorderStyle);
		int consumed;
		if ((border & InternalBorder.Vertical) != 0) {
			if (border == InternalBorder.Left) {
				if ((m_MbmDib.Flags & PainterFlags.InternalLine) == 0) {
					dst.Width = dst.Left - rect.Left + rect.Width;
					dst.Width += m_MbmDib.ContentArea.Left;
					consumed = dst.Width + m_MbmDib.LabelArea.Left;
				} else {
					dst.Width = rect.Left - dst.Left + rect.Width;
					consumed = dst.Width;
				}
				ai.rBack.X += consumed;
			} else {
				dst.Width = dst.Right - rect.Right + rect.Width - m_MbmDib.ContentArea.Width;
				dst.X = ai.rBack.Right - dst.Width;
				consumed = dst.Width + m_MbmDib.LabelArea.Width;
			}
			ai.rBack.Width -= consumed;
		} else {
			if (border == InternalBorder.Top) {
				if ((m_MbmDib.Flags & PainterFlags.InternalLine) == 0) {
					dst.Height = dst.Top - rect.Top + rect.Height;
					dst.Height += m_MbmDib.ContentArea.Top;
					consumed = dst.Height + m_MbmDib.LabelArea.Top;
				} else {
					dst.Height = rect.Top - dst.Top + rect.Height;
					consumed = dst.Height;
				}
				ai.rBack.Y += consumed;
			} else {
				dst.Height = dst.Bottom - rect.Bottom + rect.Height - m_MbmDib.ContentArea.Height;
				dst.Y = ai.rBack.Bottom - dst.Height;
				consumed = dst.Height + m_MbmDib.LabelArea.Height;
			}
			ai.rBack.Height -= consumed;
		}
		if (!ai.bNoBack) {
			BorderHelper.PaintBorderBackground(ref pi, ref dst, ai.adornmentBack, ai.clrBack, ai.host);
		}
		dst = rect;
		if ((border & InternalBorder.Vertical) != 0) {
			if (!ai.bNoAdornment) {
				Size szTop = m_b.GetSegmentSize(BorderCode.SeparatorVertTop);
				Size szBottom = m_b.GetSegmentSize(BorderCode.SeparatorVertBottom);
				if (border == InternalBorder.Left) {
					dst.X = dst.Right - m_MbmDib.Spacing;
					style.IsVisible = false;
				} else {
					dst.X += m_MbmDib.ContentBounds.Left;
					style.IsVisible = true;
				}
				dst.Y -= m_MbmDib.ContentBounds.Top;
				dst.Size = szTop;
				m_b.DrawCell(ref pi, BorderCode.SeparatorVertTop, ref srcRect, ref dst, ref style);
				dst.Y += szTop.Height;
				dst.Height = rect.Height + m_MbmDib.ContentBounds.Top + m_MbmDib.ContentBounds.Height - (szTop.Height + szBottom.Height);
				dst.Width = m_b.GetSegmentSize(BorderCode.SeparatorVert).Width;
				m_b.DrawEdge(ref pi, BorderCode.SeparatorVert, ref srcRect, ref dst, m_MbmDib.Thickness.Left, false, ref style);
				dst.Y = rect.Bottom - szBottom.Height + m_MbmDib.ContentBounds.Height;
				dst.Size = szBottom;
				m_b.DrawCell(ref pi, BorderCode.SeparatorVertBottom, ref srcRect, ref dst, ref style);
			}
			int width = m_MbmDib.ContentBounds.Width;
			if (border == InternalBorder.Right) {
				rect.X += width;
			}
			rect.Width -= width;
			return;
		}
		if (!ai.bNoAdornment) {
			Size szLeft = m_b.GetSegmentSize(BorderCode.SeparatorHorzLeft);
			Size szRight = m_b.GetSegmentSize(BorderCode.SeparatorHorzRight);
			if (border == InternalBorder.Top) {
				dst.Y = dst.Bottom - m_MbmDib.Gap;
				style.IsVisible = false;
			} else {
				dst.Y += m_MbmDib.TextBounds.Top;
				style.IsVisible = true;
			}
			dst.X -= m_MbmDib.TextBounds.Left;
			dst.Size = szLeft;
			m_b.DrawCell(ref pi, BorderCode.SeparatorHorzLeft, ref srcRect, ref dst, ref style);
			dst.X += szLeft.Width;
			dst.Width = rect.Width + m_MbmDib.TextBounds.Left + m_MbmDib.TextBounds.Width - (szLeft.Width + szRight.Width);
			dst.Height = m_b.GetSegmentSize(BorderCode.SeparatorHorz).Height;
			m_b.DrawEdge(ref pi, BorderCode.SeparatorHorz, ref srcRect, ref dst, m_MbmDib.Thickness.Top, true, ref style);
			dst.X = rect.Right - szRight.Width + m_MbmDib.TextBounds.Width;
			dst.Size = szRight;
			m_b.DrawCell(ref pi, BorderCode.SeparatorHorzRight, ref srcRect, ref dst, ref style);
		}
		int height = m_MbmDib.TextBounds.Height;
		if (border == InternalBorder.Bottom) {
			rect.Y += height;
		}
		rect.Height -= height;
	}

	private void DrawInternalRect(ref PaintInfo pi, ref Rectangle rect, ref AdornmentInfo ai) {
		BorderCode top, left, right, bottom;
		IAdornment inner = m_b.Adornment;
		if (inner != null) {
			Color clrSave = ai.clrExternal;
			ai.clrExternal = m_b.Color;
			inner.Draw(AdornmentItem.Surface, pi.gx, ref rect, ref ai, ref pi);
			ai.clrExternal = clrSave;
			return;
		}
		m_b.AdjustSize(ref rect, m_MbmDib);
		if ((m_MbmDib.Flags & PainterFlags.InternalRectExtra) == 0) {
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
		BorderStyle style;
		style = default(BorderStyle);
		style.Option = BorderOption.InternalRect;
		if (ai.clrBack != ai.clrExternal && ai.clrBack != Color.Transparent) {
			style.Option = style.Option | BorderOption.FillBack;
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
			Rectangle[] rects = m_b.ComputeRects(m_MbmDib.Segments, rect);
			if (rects != null) {
				Brush brush = new SolidBrush(ai.clrBack);
				pi.gx.FillRectangles(brush, rects);
				brush.Dispose();
			}
		}
		DrawFrame(ref pi, ref rect, ref style);
		RecalcInternalRect(ref rect);
	}

	private void RecalcInternalPart(ref Rectangle rect, ref Rectangle rectInternal, InternalBorder border) {
		int size;
		int offset = 0;
		bool masked = (m_MbmDib.Flags & PainterFlags.MaskExternal) != 0;
		if (masked) {
			m_b.ApplyInset(ref rect, true, m_MbmDib);
		}
		if ((border & InternalBorder.Vertical) != 0) {
			if (masked) {
				size = m_MbmDib.Spacing;
			} else {
				size = m_MbmDib.ContentBounds.Width;
			}
			if (border == InternalBorder.Right) {
				offset = m_MbmDib.LabelArea.Width;
				rect.X += size;
				rectInternal.X += offset;
			} else {
				offset = m_MbmDib.LabelArea.Left;
			}
			rect.Width -= size;
			rectInternal.Width -= offset;
			return;
		}
		if (masked) {
			size = m_MbmDib.Gap;
		} else {
			size = m_MbmDib.TextBounds.Height;
		}
		if (border == InternalBorder.Bottom) {
			offset = m_MbmDib.LabelArea.Height;
			rect.Y += size;
			rectInternal.Y += offset;
		} else {
			offset = m_MbmDib.LabelArea.Top;
		}
		rect.Height -= size;
		rectInternal.Height -= offset;
	}

	private void RecalcInternalRect(ref Rectangle rect) {
		IAdornment inner = m_b.Adornment;
		if (inner != null) {
			Rectangle rectInternal = rect;
			inner.RecalcLayout(AdornmentItem.Surface, ref rect, ref rectInternal, 0);
			return;
		}
		rect = m_b.InsetRect(ref rect, ref m_MbmDib.InnerBounds);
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
