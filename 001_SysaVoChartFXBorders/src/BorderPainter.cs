/*
 * Base for painters that draw a border from a loaded BorderBase: subclasses supply cell, edge and
 * corner drawing and segment sizes, while this class does inset math, segment layout and tint
 * attributes. The tint is cached in ImageAttrs together with the color it was built from.
 * UpdateColor rebuilds it when the resolved color changes, and the Color setter drops it so the
 * next update rebuilds it. Dispose releases the cached attributes.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using SysaVo.ChartFX;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders
{
	internal abstract class BorderPainter
	{
		internal Color ResolvedColor;
		internal ImageAttributes ImageAttrs;
		internal Color FallbackColor;
		internal IAdornment Adornment;
		internal IFrameAmbient FrameAmbient;
		private BorderBase res;

		public abstract void DrawCell(ref PaintInfo pi, BorderCode shape, ref Rectangle rBounds, ref Rectangle rSquare, ref BorderStyle style);
		public abstract void DrawEdge(ref PaintInfo pi, BorderCode shape, ref Rectangle rBounds, ref Rectangle rSquare, int extent, bool vert, ref BorderStyle style);
		public abstract Size GetSegmentSize(BorderCode shape);
		public abstract void DrawCorners(ref PaintInfo pi, ref Rectangle rLogicalShift);

		public BorderPainter(BorderBase res)
		{
			this.res = res;
		}

		public virtual void Dispose()
		{
			if (ImageAttrs != null)
			{
				ImageAttrs.Dispose();
				ImageAttrs = null;
			}
		}

		public void SetDefaultBorder(BorderType borderType)
		{
			Adornment = new DefaultBorder(borderType);
		}

#region helpers

		/// <summary>
		/// Trims the range so the span between the corner pieces is a whole multiple of the
		/// thickness. With corners 10 and 12 and a top thickness of 5, width 108 gives delta 86, so
		/// the width becomes 107.
		/// </summary>
		internal void AdjustSize(ref Rectangle rangeSize, BorderBase res)
		{
			int delta;
			if (res.Thickness.Top > 0)
			{
				delta = rangeSize.Width - GetSegmentSize(BorderCode.OuterTopLeft).Width - GetSegmentSize(BorderCode.OuterTopRight).Width;
				rangeSize.Width -= delta % res.Thickness.Top;
			}

			if (res.Thickness.Left > 0)
			{
				delta = rangeSize.Height - GetSegmentSize(BorderCode.OuterTopLeft).Height - GetSegmentSize(BorderCode.OuterBottomLeft).Height;
				rangeSize.Height -= delta % res.Thickness.Left;
			}
		}

		/// <summary>
		/// inner serves as four insets: Left and Top move the origin, and Width and Height act as
		/// the right and bottom insets. Outer (0,0,100,50) with inner (2,3,4,5) gives (2,3,94,42).
		/// </summary>
		internal Rectangle InsetRect(ref Rectangle outer, ref Rectangle inner)
		{
			return new Rectangle(outer.Left + inner.Left, outer.Top + inner.Top, outer.Width - inner.Left - inner.Width, outer.Height - inner.Top - inner.Height);
		}

		/// <summary>
		/// With FromLeft, Left is the offset from rInfl's left edge and Right is the width, or the
		/// right inset when StretchWidth is set. Without FromLeft, Left is the width and Right is
		/// the gap to the right edge. The vertical axis uses Top and Bottom the same way. Null or
		/// empty input returns null.
		/// </summary>
		internal Rectangle[] ComputeRects(BorderInsets[] backElements, Rectangle rInfl)
		{
			if (backElements == null)
				return null;

			int i;
			int length = backElements.Length;
			if (length == 0)
				return null;

			Rectangle[] recPad = new Rectangle[length];

			for (i = 0; i < length; i ++)
			{
				if ((backElements[i].Flags & BorderFlagSet.FromLeft) != 0)
				{
					recPad[i].X = backElements[i].Left + rInfl.X;
					if ((backElements[i].Flags & BorderFlagSet.StretchWidth) != 0)
						recPad[i].Width = rInfl.Right - backElements[i].Right - recPad[i].X;
					else
						recPad[i].Width = backElements[i].Right;
				}
				else
				{
					recPad[i].X = rInfl.Right - backElements[i].Right - backElements[i].Left;
					recPad[i].Width = backElements[i].Left;
				}

				if ((backElements[i].Flags & BorderFlagSet.FromTop) != 0)
				{
					recPad[i].Y = backElements[i].Top + rInfl.Y;
					if ((backElements[i].Flags & BorderFlagSet.StretchHeight) != 0)
						recPad[i].Height = rInfl.Bottom - backElements[i].Bottom - recPad[i].Y;
					else
						recPad[i].Height = backElements[i].Bottom;
				}
				else
				{
					recPad[i].Y = rInfl.Bottom - backElements[i].Bottom - backElements[i].Top;
					recPad[i].Height = backElements[i].Top;
				}
			}
			return recPad;
		}

		/// <summary>
		/// Scales each color channel by the color's component, so (255,128,0) keeps red, halves
		/// green and drops blue; tile wrapping repeats the source. The caller must dispose the
		/// result.
		/// </summary>
		internal static ImageAttributes CreateAttributes(Color color)
		{
			ImageAttributes imgAttr = new System.Drawing.Imaging.ImageAttributes();
			ColorMatrix matrix = new System.Drawing.Imaging.ColorMatrix();	// ignores Alpha chan

			matrix.Matrix00 = color.R / 255.0f;
			matrix.Matrix11 = color.G / 255.0f;
			matrix.Matrix22 = color.B / 255.0f;

			imgAttr.SetWrapMode(System.Drawing.Drawing2D.WrapMode.Tile);
			imgAttr.SetColorMatrix(matrix, System.Drawing.Imaging.ColorMatrixFlag.Default, System.Drawing.Imaging.ColorAdjustType.Bitmap);

			return imgAttr;
		}

		/// <summary>
		/// The color comes from the external adornment color when MaskExternal is set, otherwise
		/// from the ambient lookup, otherwise from FallbackColor. The attributes are rebuilt only
		/// when that color differs from ResolvedColor or when none exist.
		/// </summary>
		internal void UpdateColor(BorderBase di, ref AdornmentInfo ai)
		{
			Color clrInternal;
			if ((di.Flags & PainterFlags.MaskExternal) != 0)
				clrInternal = ai.clrExternal;
			else if (FrameAmbient != null)
				clrInternal = FrameAmbient.GetElementColor(di.ColorSource, FallbackColor);
			else
				clrInternal = this.FallbackColor;

			if (clrInternal != ResolvedColor)
				if (ImageAttrs != null)
				{
					ImageAttrs.Dispose();
					ImageAttrs = null;
				}

			if (ImageAttrs == null)
			{
				ResolvedColor = clrInternal;
				ImageAttrs = CreateAttributes(clrInternal);
			}
		}
#endregion
#region Painter implementation

		/// <summary>
		/// Returns true only when a non-zero Padding.Width was applied; AdjustSize runs first only
		/// when tune is set.
		/// </summary>
		public virtual bool ApplyInset(ref Rectangle range, bool tune, BorderBase res)
		{
			if (tune)
				AdjustSize(ref range, res);

			if (res.Padding.Width != 0)
			{
				range = InsetRect(ref range, ref res.Padding);
				return true;
			}
			return false;
		}

		public virtual Color Color
		{
			get { return FrameAmbient != null ? FrameAmbient.GetElementColor(res.ColorSource, FallbackColor) : FallbackColor; }
			// Also forwards the color to the adornment and drops the cached attributes so that
			// UpdateColor creates new ones.
			set
			{
				FallbackColor = value;
				if (ImageAttrs != null)
					ImageAttrs.Dispose();
				if (Adornment != null)
					Adornment.Color = value;
				ImageAttrs = null;
			}
		}

		#endregion
	}
}
