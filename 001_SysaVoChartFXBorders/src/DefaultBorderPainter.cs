/*
 * Draws a border from the image and mask slices prepared by BorderPainterSource, copying its image
 * sets and flags at construction. Each piece draws the mask tinted through ImageAttrs, then the
 * border image on top when one exists. Cells are stretched into their square, while edges are
 * stretched or tiled along their length. Inner corners use a separate tint built from the external
 * color. Segment sizes taken from the slices drive insets and size adjustment.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using SysaVo.ChartFX;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders
{
	internal sealed class DefaultBorderPainter : BorderPainter
	{
		BorderPainterSource source;
		internal ImageSet				Images;
		internal ImageSet				MaskImages;
		internal PainterFlags			Flags;

		public DefaultBorderPainter(BorderPainterSource source) : base(source)
		{
			this.source = source;
			Images = source.BorderImages;
			MaskImages = source.MaskImages;
			Flags = source.Flags;

			// With InternalRectObj set, a DefaultBorder of the loaded type also becomes the
			// adornment.
			if ((Flags & PainterFlags.InternalRectObj) != 0)
				SetDefaultBorder(source.Type);
		}

		#region painter abstracts
		public override void DrawCell(ref PaintInfo pi, BorderCode shape, ref Rectangle rBounds, ref Rectangle rSquare, ref BorderStyle style)
		{
			// The background is filled only when corner masks are on and the style doesn't ask for
			// no background.
			if ((Flags & PainterFlags.CornerMask) != 0 && (style.Option & BorderOption.NoBackground) == 0)
			{
				BorderHelper.PaintBorderBackground(ref pi, ref rSquare, null, style.PrimaryColor, null);
			}
			Graphics g = pi.gx.Graphics;
			ImageSlice msMask = MaskImages[shape];
			ImageSlice msImage = Images[shape];

			g.DrawImage(msMask.Image, rSquare, msMask.Bounds.X, msMask.Bounds.Y, msMask.Bounds.Width, msMask.Bounds.Height, GraphicsUnit.Pixel, ImageAttrs);
			if (msImage.Image != null)
				g.DrawImage(msImage.Image, rSquare, msImage.Bounds, GraphicsUnit.Pixel);
		}

		public override void DrawEdge(ref PaintInfo pi, BorderCode shape, ref Rectangle rBounds, ref Rectangle rSquare, int extent, bool vert, ref BorderStyle style)
		{
			ImageSlice msMask = MaskImages[shape];
			ImageSlice msImage = Images[shape];
			Rectangle rcImage = msImage.Bounds;
			Rectangle rcMask = msMask.Bounds;

			int	xMask = rcMask.X, yMask = rcMask.Y, widthMask = rcMask.Width, heightMask = rcMask.Height;
			int	xImage = rcImage.X, yImage = rcImage.Y, widthImage = rcImage.Width, heightImage = rcImage.Height;

			bool drawLines = false;
			Graphics g = pi.gx.Graphics;
			// Without MaskScale, or when the extent is zero, the mask is stretched in one call
			// with one source pixel cropped from each side: left and right when vert is set, top
			// and bottom otherwise. Otherwise the mask is tiled further down.
			if ((Flags & PainterFlags.MaskScale) == 0 || extent == 0)
			{
				if (vert)
					g.DrawImage(MaskImages[shape].Image, rSquare, xMask + 1, yMask, widthMask - 2, heightMask, GraphicsUnit.Pixel, ImageAttrs);
				else
					g.DrawImage(MaskImages[shape].Image, rSquare, xMask, yMask + 1, widthMask, heightMask - 2, GraphicsUnit.Pixel, ImageAttrs);
			}
			else
				drawLines = true;

			// With a zero extent, the image is stretched the same way and the method returns
			// before any tiling.
			if (extent == 0)
			{
				if (msImage.Image != null)
				{
					if (vert)
						g.DrawImage(msImage.Image, rSquare, xImage + 1, yImage, widthImage - 2, heightImage, GraphicsUnit.Pixel);
					else
						g.DrawImage(msImage.Image, rSquare, xImage, yImage + 1, widthImage, heightImage - 2, GraphicsUnit.Pixel);
				}
				return;
			}

			int	nXDst = rSquare.Left, nYDst = rSquare.Top;
			int	nXDstR, nYDstB;
			Rectangle	dst = new Rectangle(nXDst, nYDst, rcImage.Width, rcImage.Height);
			// When vert is set, tiles advance along X; otherwise they advance along Y. Whole tiles
			// are placed while they fit, then a partial tile copies only the remaining span. For a
			// span of 0 to 50 with tile width 16, tiles land at 0, 16 and 32, then a 2-pixel piece
			// lands at 48.
			if (vert)
			{
				if (drawLines)
				{
					nXDstR = rSquare.Right - widthMask;
					while (nXDst <= nXDstR)
					{
						g.DrawImage(MaskImages[shape].Image, dst, xMask, yMask, widthMask, heightMask, GraphicsUnit.Pixel, ImageAttrs);
						dst.X += widthMask;
						nXDst += widthMask;
					}
					if (nXDst < rSquare.Right)
					{
						dst.Width = rSquare.Right - nXDst;
						g.DrawImage(MaskImages[shape].Image, dst, xMask, yMask, dst.Width, heightMask, GraphicsUnit.Pixel, ImageAttrs);
					}

					// The image pass restarts at the edge's start because the mask pass moved the
					// cursor.
					nXDst = rSquare.Left;
					dst = new Rectangle(nXDst, nYDst, rcImage.Width, rcImage.Height);
				}
				if (msImage.Image != null)
				{
					nXDstR = rSquare.Right - widthImage;
					while (nXDst <= nXDstR)
					{
						g.DrawImage(Images[shape].Image, dst, xImage, yImage, widthImage, heightImage, GraphicsUnit.Pixel);
						dst.X += widthImage;
						nXDst += widthImage;
					}
					if (nXDst < rSquare.Right)
					{
						dst.Width = rSquare.Right - nXDst;
						g.DrawImage(Images[shape].Image, dst, xImage, yImage, dst.Width, heightImage, GraphicsUnit.Pixel);
					}
				}
			}
			else
			{
				if (drawLines)
				{
					nYDstB = rSquare.Bottom - heightMask;
					while (nYDst <= nYDstB)
					{
						g.DrawImage(MaskImages[shape].Image, dst, xMask, yMask, widthMask, heightMask, GraphicsUnit.Pixel, ImageAttrs);
						dst.Y += heightMask;
						nYDst += heightMask;
					}
					if (nYDst < rSquare.Bottom)
					{
						dst.Height = rSquare.Bottom - nYDst;
						g.DrawImage(MaskImages[shape].Image, dst, xMask, yMask, widthMask, dst.Height, GraphicsUnit.Pixel, ImageAttrs);
					}

					nYDst = rSquare.Top;
					dst = new Rectangle(nXDst, nYDst, rcImage.Width, rcImage.Height);
				}

				if (msImage.Image != null)
				{
					nYDstB = rSquare.Bottom - heightImage;
					while (nYDst <= nYDstB)
					{
						g.DrawImage(Images[shape].Image, dst, rcImage, GraphicsUnit.Pixel);
						dst.Y += heightImage;
						nYDst += heightImage;
					}
					if (nYDst < rSquare.Bottom)
					{
						dst.Height = rSquare.Bottom - nYDst;
						g.DrawImage(Images[shape].Image, dst, rcImage.X, rcImage.Y, widthImage, dst.Height, GraphicsUnit.Pixel);
					}
				}
			}
		}

		/// <summary>
		/// Right- and bottom-influenced codes are anchored at their far side, so the point moves
		/// back by the slice size: an 8x8 slice at (100,0) with right influence draws at (92,0).
		/// </summary>
		void DrawAttrib(Graphics g, BorderCode shape, Point pos, ImageAttributes imgAttr)
		{
			ImageSlice msMask = MaskImages[shape];
			Rectangle rect = msMask.Bounds;

			if ((shape & BorderCode.RightInfluence) != 0)
				pos.X -= rect.Width;
			if ((shape & BorderCode.BottomInfluence) != 0)
				pos.Y -= rect.Height;

			Rectangle dst = new Rectangle(pos, rect.Size);
			g.DrawImage(msMask.Image, dst, rect.X, rect.Y, rect.Width, rect.Height, GraphicsUnit.Pixel, imgAttr);
		}

		public override void DrawCorners(ref PaintInfo pi, ref Rectangle rLogicalShift)
		{
			// A separate attribute set tinted with the external color is created for the corners
			// and disposed afterwards, leaving ImageAttrs untouched.
			ImageAttributes imgAttr = CreateAttributes(pi.adornmentInfo.clrExternal);

			Graphics g = pi.gx.Graphics;
			DrawAttrib(g, BorderCode.InnerTopLeft, new Point(0, 0), imgAttr);
			DrawAttrib(g, BorderCode.InnerTopRight, new Point(rLogicalShift.Right, 0), imgAttr);
			DrawAttrib(g, BorderCode.InnerBottomLeft, new Point(0, rLogicalShift.Bottom), imgAttr);
			DrawAttrib(g, BorderCode.InnerBottomRight, new Point(rLogicalShift.Right, rLogicalShift.Bottom), imgAttr);

			imgAttr.Dispose();
		}

		/// <summary>
		/// When padding isn't applied, the range shrinks by the larger corner size on each side.
		/// Top corners 10 and 12 high with bottom corners 8 high give Y += 12 and Height -= 20.
		/// Returns true in both cases.
		/// </summary>
		public override bool ApplyInset(ref Rectangle range, bool tune, BorderBase res)
		{
			if (!base.ApplyInset(ref range, tune, res))
			{
				Size	szTop = GetSegmentSize(BorderCode.TopInfluence);
				Size	szBottom = GetSegmentSize(BorderCode.BottomInfluence);
				Size		szLeft = GetSegmentSize(BorderCode.LeftInfluence);
				Size		szRight = GetSegmentSize(BorderCode.RightInfluence);

				range.Y += szTop.Height;
				range.Height -= szTop.Height + szBottom.Height;
				range.X += szLeft.Width;
				range.Width -= szLeft.Width + szRight.Width;
			}
			return true;
		}

		#endregion

		#region Mask-Related Logical Offsets

		/// <summary>
		/// Piece codes return their own slice size, taking the border image and falling back to the
		/// mask when the slice has no image. Influence codes return the larger width and height of
		/// the two corners on that side, and other codes give 0x0. An empty Images set means the
		/// mask set is used instead.
		/// </summary>
		public override Size GetSegmentSize(BorderCode shape)
		{
			ImageSet selInfo = Images.IsEmpty ? MaskImages : Images;
			if ((shape & BorderCode.PieceMask) != 0)
			{
				if (selInfo[shape].Image != null)
					return selInfo[shape].Bounds.Size;
				return MaskImages[shape].Bounds.Size;
			}

			BorderCode first, second;
			switch (shape)
			{
				case BorderCode.TopInfluence:
					first = BorderCode.OuterTopLeft;
					second = BorderCode.OuterTopRight;
					break;
				case BorderCode.MiddleInfluence:
					first = BorderCode.OuterLeft;
					second = BorderCode.OuterRight;
					break;
				case BorderCode.BottomInfluence:
					first = BorderCode.OuterBottomLeft;
					second = BorderCode.OuterBottomRight;
					break;
				case BorderCode.LeftInfluence:
					first = BorderCode.OuterTopLeft;
					second = BorderCode.OuterBottomLeft;
					break;
				case BorderCode.RightInfluence:
					first = BorderCode.OuterTopRight;
					second = BorderCode.OuterBottomRight;
					break;
				default:
					return new Size(0, 0);
			}

			Size szFirst = selInfo[first].Bounds.Size;
			Size szSecond = selInfo[second].Bounds.Size;
			return new Size(Math.Max(szFirst.Width, szSecond.Width), Math.Max(szFirst.Height, szSecond.Height));
		}

		#endregion
	}
}
