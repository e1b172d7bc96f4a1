/*
 * Holds the rectangles that locate border pieces inside a bitmap and hands each piece out as an
 * ImageSlice pairing its bounds with the bitmap to draw from. A set is built from a border
 * source's shapes and can be extended with a stock set's slices and bitmap. The indexer then picks
 * the bitmap per piece, and Merge tiles one piece across a target bitmap.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace SysaVo.ChartFX.Borders
{
	internal struct ImageSlice
	{
		internal Rectangle	Bounds;
		internal	Bitmap		Image;

		public ImageSlice(Rectangle r, Bitmap bmp)
		{
			this.Bounds = r;
			this.Image = bmp;
		}
	}

	internal sealed partial class ImageSet
	{
		private Rectangle[]	allShapes;
		private Bitmap[]		bitmaps;
		private Bitmap    	bitmap;
		private Bitmap		maskBitmap;

		/// <summary>
		/// Both bitmaps start as the same image, so until Extend runs, masked and plain pieces read
		/// from one bitmap.
		/// </summary>
		private ImageSet(Rectangle[] r, Bitmap bmp)
		{
			allShapes = r;
			bitmap = maskBitmap = bmp;
		}

		public ImageSet()
		{
		}

		/// <summary>
		/// The copy gets its own shape array but draws from the given bitmap.
		/// </summary>
		public ImageSet(ImageSet imgSet, Bitmap bmp) :
			this((Rectangle[]) imgSet.allShapes.Clone(), bmp)
		{}

		public static ImageSet Create(IBorderSource resExtractor, Bitmap bmp)
		{
			Rectangle[] allShapes = ExtractShapes(resExtractor);
			if (allShapes == null)
				return null;

			return new ImageSet(allShapes, bmp);
		}

		public bool IsEmpty
		{
			get
			{
				if (allShapes != null)
					return false;

				return true;
			}
		}

		/// <summary>
		/// Own shapes keep indexes from 0 and stock slices start at 15; Array.Copy throws if either
		/// overflows the 23 slots.
		/// </summary>
		public void Extend(StockImageSet selInfo, bool mask)
		{
			Rectangle[] newShapes = new Rectangle[23];
			
			Array.Copy(allShapes, 0, newShapes, 0, allShapes.Length);
			Array.Copy(selInfo.Slices, 0, newShapes, 15, selInfo.Slices.Length);
			maskBitmap = mask ? selInfo.MaskBitmap : selInfo.BorderBitmap;
			allShapes = newShapes;
		}

		// releases the set's bitmap and the pieces cut from it; a stock's bitmap is shared and stays
		public void Dispose()
		{
			if (bitmaps != null)
			{
				foreach (Bitmap bmp in bitmaps)
				{
					// The main bitmap is skipped here because it is disposed once below.
					if (bmp != null && bmp != bitmap && bmp != maskBitmap)
						bmp.Dispose();
				}
			}
			if (bitmap != null)
				bitmap.Dispose();
		}

		public ImageSlice this[BorderCode shape]
		{
			get
			{
				// Out-of-range or missing shapes yield an empty slice with a null image.
				int index = (int) (shape & BorderCode.PieceMask);
				if (allShapes == null || index >= allShapes.Length)
					return new ImageSlice(Rectangle.Empty, null);

				Bitmap selBmp;
				if (bitmaps != null)
					selBmp = bitmaps[index];
				else
					selBmp = ((shape & BorderCode.SafeMask) != 0) ? this.maskBitmap : bitmap;
			
				return new ImageSlice(allShapes[index], selBmp);
			}
		}

		void Merge(Bitmap bmpSrc, Rectangle rSelected, Bitmap bmpDst, bool bVertical)
		{
			int width = rSelected.Width;
			int height = rSelected.Height;
			int xSel = rSelected.X, ySel = rSelected.Y;

			int xDst = 0, yDst = 0;
			for (;;)
			{
				for (int i = 0; i < width; i ++)
					for (int j = 0; j < height; j ++)
					{
						Color clr = bmpSrc.GetPixel(i + xSel, j + ySel);
						bmpDst.SetPixel(xDst + i, yDst + j, clr);
					}

				// When bVertical is true, copies advance along x: with width 4 and a destination
				// 12 wide, copies land at 0, 4 and 8.
				if (bVertical)
				{
					xDst += width;
					if (xDst >= bmpDst.Width)
						break;
				}
				else
				{
					yDst += height;
					if (yDst >= bmpDst.Height)
						break;
				}
			}
		}
	}
}
