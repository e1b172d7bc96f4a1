/*
 * Loads one kind of stock border: border and mask bitmaps named from the kind, with black made
 * transparent in the mask, plus slice rectangles read from the same source.
 */
using System.Drawing;
using System.Drawing.Imaging;
using SysaVo.ChartFX;

namespace SysaVo.ChartFX.Borders
{
	internal sealed class StockImageSet
	{
		internal Bitmap	BorderBitmap;
		internal Bitmap	MaskBitmap;
		internal Rectangle[]	Slices;

		public StockImageSet(IBorderSource resExtractor, string sKind)
		{
			this.BorderBitmap = (Bitmap)resExtractor.GetImage(string.Format("ImgBorder{0}.bmp", sKind));
			MaskBitmap = (Bitmap)resExtractor.GetImage(string.Format("ImgMask{0}.bmp", sKind));
			MaskBitmap.MakeTransparent(Color.Black);
			this.Slices = ImageSet.ExtractShapes(resExtractor);
		}
	}
}
