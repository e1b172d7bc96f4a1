using System;
using System.Drawing;
using System.Drawing.Imaging;
using SysaVo.ChartFX;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders
{
	internal sealed class DefaultBorderPainter : BorderPainter
	{
		BorderPainterSource painter;
		internal ImageSet				Images;
		internal ImageSet				MaskImages;
		internal PainterFlags			Flags;

		public DefaultBorderPainter(BorderPainterSource painter) : base(painter)
		{
			this.painter = painter;
			Images = painter.BorderImages;
			MaskImages = painter.MaskImages;
			Flags = painter.Flags;

			if ((Flags & PainterFlags.InternalRectObj) != 0)
				SetDefaultBorder(painter.Type);
		}

		#region painter abstracts
		public override void DrawCell(ref PaintInfo pi, BorderCode shape, ref Rectangle rBounds, ref Rectangle rSquare, ref BorderStyle backFlags)
		{
			if ((Flags & PainterFlags.CornerMask) != 0 && (backFlags.Option & BorderOption.NoBackground) == 0)
			{
				BorderHelper.PaintBorderBackground(ref pi, ref rSquare, null, backFlags.PrimaryColor, null);
			}
			Graphics g = pi.gx.Graphics;
			ImageSlice msMask = MaskImages[shape];
			ImageSlice msdst = Images[shape];

			g.DrawImage(msMask.Image, rSquare, msMask.Bounds.X, msMask.Bounds.Y, msMask.Bounds.Width, msMask.Bounds.Height, GraphicsUnit.Pixel, ImageAttrs);
			if (msdst.Image != null)
				g.DrawImage(msdst.Image, rSquare, msdst.Bounds, GraphicsUnit.Pixel);
		}

		public override void DrawEdge(ref PaintInfo pi, BorderCode shape, ref Rectangle rBounds, ref Rectangle rSquare, int extent, bool vert, ref BorderStyle backFlags)
		{
			ImageSlice msMask = MaskImages[shape];
			ImageSlice msdst = Images[shape];
			Rectangle rcMaskOri = msdst.Bounds;
			Rectangle rcMaskMask = msMask.Bounds;

			int	xMaskOri = rcMaskMask.X, yMaskOri = rcMaskMask.Y, widthMaskOri = rcMaskMask.Width, heightMaskOri = rcMaskMask.Height;
			int	xMask = rcMaskOri.X, yMask = rcMaskOri.Y, widthMask = rcMaskOri.Width, heightMask = rcMaskOri.Height;

			bool drawLines = false;
			Graphics g = pi.gx.Graphics;
			if ((Flags & PainterFlags.MaskScale) == 0 || extent == 0)
			{
				if (vert)
					g.DrawImage(MaskImages[shape].Image, rSquare, xMaskOri + 1, yMaskOri, widthMaskOri - 2, heightMaskOri, GraphicsUnit.Pixel, ImageAttrs);
				else
					g.DrawImage(MaskImages[shape].Image, rSquare, xMaskOri, yMaskOri + 1, widthMaskOri, heightMaskOri - 2, GraphicsUnit.Pixel, ImageAttrs);
			}
			else
				drawLines = true;

			if (extent == 0)
			{
				if (msdst.Image != null)
				{
					if (vert)
						g.DrawImage(msdst.Image, rSquare, xMask + 1, yMask, widthMask - 2, heightMask, GraphicsUnit.Pixel);
					else
						g.DrawImage(msdst.Image, rSquare, xMask, yMask + 1, widthMask, heightMask - 2, GraphicsUnit.Pixel);
				}
				return;
			}

			int	nXDst = rSquare.Left, nYDst = rSquare.Top;
			int	nXDstR, nYDstB;
			Rectangle	dst = new Rectangle(nXDst, nYDst, rcMaskOri.Width, rcMaskOri.Height);
			if (vert)
			{
				if (drawLines)
				{
					nXDstR = rSquare.Right - widthMaskOri;
					while (nXDst <= nXDstR)
					{
						g.DrawImage(MaskImages[shape].Image, dst, xMaskOri, yMaskOri, widthMaskOri, heightMaskOri, GraphicsUnit.Pixel, ImageAttrs);
						dst.X += widthMaskOri;
						nXDst += widthMaskOri;
					}
					if (nXDst < rSquare.Right)
					{
						dst.Width = rSquare.Right - nXDst;
						g.DrawImage(MaskImages[shape].Image, dst, xMaskOri, yMaskOri, dst.Width, heightMaskOri, GraphicsUnit.Pixel, ImageAttrs);
					}

					nXDst = rSquare.Left;
					dst = new Rectangle(nXDst, nYDst, rcMaskOri.Width, rcMaskOri.Height);
				}
				if (msdst.Image != null)
				{
					nXDstR = rSquare.Right - widthMask;
					while (nXDst <= nXDstR)
					{
						g.DrawImage(Images[shape].Image, dst, xMask, yMask, widthMask, heightMask, GraphicsUnit.Pixel);
						dst.X += widthMask;
						nXDst += widthMask;
					}
					if (nXDst < rSquare.Right)
					{
						dst.Width = rSquare.Right - nXDst;
						g.DrawImage(Images[shape].Image, dst, xMask, yMask, dst.Width, heightMask, GraphicsUnit.Pixel);
					}
				}
			}
			else
			{
				if (drawLines)
				{
					nYDstB = rSquare.Bottom - heightMaskOri;
					while (nYDst <= nYDstB)
					{
						g.DrawImage(MaskImages[shape].Image, dst, xMaskOri, yMaskOri, widthMaskOri, heightMaskOri, GraphicsUnit.Pixel, ImageAttrs);
						dst.Y += heightMaskOri;
						nYDst += heightMaskOri;
					}
					if (nYDst < rSquare.Bottom)
					{
						dst.Height = rSquare.Bottom - nYDst;
						g.DrawImage(MaskImages[shape].Image, dst, xMaskOri, yMaskOri, widthMaskOri, dst.Height, GraphicsUnit.Pixel, ImageAttrs);
					}

					nYDst = rSquare.Top;
					dst = new Rectangle(nXDst, nYDst, rcMaskOri.Width, rcMaskOri.Height);
				}

				if (msdst.Image != null)
				{
					nYDstB = rSquare.Bottom - heightMask;
					while (nYDst <= nYDstB)
					{
						g.DrawImage(Images[shape].Image, dst, rcMaskOri, GraphicsUnit.Pixel);
						dst.Y += heightMask;
						nYDst += heightMask;
					}
					if (nYDst < rSquare.Bottom)
					{
						dst.Height = rSquare.Bottom - nYDst;
						g.DrawImage(Images[shape].Image, dst, rcMaskOri.X, rcMaskOri.Y, widthMask, dst.Height, GraphicsUnit.Pixel);
					}
				}
			}
		}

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
			ImageAttributes imgAttr = CreateAttributes(pi.adornmentInfo.clrExternal);

			Graphics g = pi.gx.Graphics;
			DrawAttrib(g, BorderCode.InnerTopLeft, new Point(0, 0), imgAttr);
			DrawAttrib(g, BorderCode.InnerTopRight, new Point(rLogicalShift.Right, 0), imgAttr);
			DrawAttrib(g, BorderCode.InnerBottomLeft, new Point(0, rLogicalShift.Bottom), imgAttr);
			DrawAttrib(g, BorderCode.InnerBottomRight, new Point(rLogicalShift.Right, rLogicalShift.Bottom), imgAttr);

			imgAttr.Dispose();
		}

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

		public override Size GetSegmentSize(BorderCode state)
		{
			ImageSet selInfo = Images.IsEmpty ? MaskImages : Images;
			if (((int) state & 0x1f) != 0)
			{
				if (selInfo[state].Image != null)
					return selInfo[state].Bounds.Size;
				return MaskImages[state].Bounds.Size;
			}

			BorderCode first, second;
			switch (state)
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
