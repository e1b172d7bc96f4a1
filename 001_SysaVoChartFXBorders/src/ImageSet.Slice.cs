using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace SysaVo.ChartFX.Borders
{
	internal sealed partial class ImageSet
	{
		// reads a count and that many rectangles, indexed by piece number
		internal static Rectangle[] ExtractShapes(IBorderSource resExtractor)
		{
			int count = resExtractor.GetInteger();
			if (count == 0)
				return null;

			Rectangle[] shapes = new Rectangle[count];
			for (int i = 0; i < count; i ++)
				shapes[i] = BorderBase.ReadRectangle(resExtractor);
			return shapes;
		}

		// cuts a piece out of the shared bitmap into a bitmap of its own, repeated along its tiling direction
		public void Slice(BorderCode shape, bool tile)
		{
			int index = (int) (shape & BorderCode.PieceMask);
			if (allShapes == null || index >= allShapes.Length)
				return;

			Rectangle r = allShapes[index];
			if (r.Width <= 0 || r.Height <= 0)
				return;

			// the stock's pieces (15 to 22) come from the mask bitmap, the others from the set's own
			if (bitmaps == null)
			{
				bitmaps = new Bitmap[allShapes.Length];
				for (int i = 0; i < bitmaps.Length; i ++)
					bitmaps[i] = (i >= 15 && i <= 22) ? maskBitmap : bitmap;
			}
			Bitmap src = bitmaps[index];
			if (src == null)
				return;

			bool alongX = (shape & BorderCode.HorizontalTile) != 0;
			bool alongY = (shape & BorderCode.VerticalTile) != 0;
			int width = (tile && alongX) ? r.Width * 2 : r.Width;
			int height = (tile && alongY) ? r.Height * 2 : r.Height;
			Bitmap dst = new Bitmap(width, height, PixelFormat.Format32bppArgb);
			Merge(src, r, dst, alongX);
			bitmaps[index] = dst;
			allShapes[index] = new Rectangle(0, 0, r.Width, r.Height);
		}
	}
}
