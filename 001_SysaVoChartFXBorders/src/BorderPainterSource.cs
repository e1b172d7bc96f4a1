/*
 * Loads a border's configuration and images, then prepares image slices for painters. Load calls
 * OnLoaded, which builds BorderImages and MaskImages. The constructor then adds stock images when
 * stock flags are set, and slices either every shape or the edges with non-zero thickness.
 * BuildPainter passes the prepared sets to a new DefaultBorderPainter.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using SysaVo.ChartFX;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders
{
	internal sealed class BorderPainterSource : BorderBase
	{
		internal ImageSet BorderImages;
		internal ImageSet MaskImages;
		private static StockImageSet roundStock;
		private static StockImageSet squareStock;

		public BorderPainterSource(IBorderSource resExtractor, IBorderSource resExtractorMask, IBorderSource resExtractorConfig, string sFileName, string sConfig, Bitmap bmp)
		{
			Load(resExtractorConfig, sFileName, sConfig);
			// Both an internal rect object and a stock border turn on corner and edge masks; stock
			// borders also extend both image sets from the shared static stock set.
			if ((Flags & PainterFlags.InternalRectObj) != 0)
				Flags |= PainterFlags.CornerMask | PainterFlags.EdgeMask;
			else if ((Flags & (PainterFlags.RoundedRectStock | PainterFlags.SquareRectStock)) != 0)
			{
				// Both static stock sets are reloaded on each stock-flagged construction; if
				// Stock.txt can't be opened, they keep their previous values.
				LoadStock();
				Flags |= PainterFlags.CornerMask | PainterFlags.EdgeMask;
				StockImageSet stock;
				if ((Flags & PainterFlags.RoundedRectStock) != 0)
					stock = roundStock;
				else
					stock = squareStock;
				BorderImages.Extend(stock, false);
				MaskImages.Extend(stock, true);
			}

			// With ExtractBitmaps, shape codes 1 through 25 are sliced with false, and edge
			// slicing is skipped.
			if ((Flags & PainterFlags.ExtractBitmaps) != 0)
			{
				for (int index = 1; index < 26; index ++)
				{
					BorderImages.Slice((BorderCode) index, false);
					MaskImages.Slice((BorderCode) index, false);
				}
				return;
			}

			if (Thickness.Left != 0)
				SliceSegment(BorderCode.OuterLeft);
			if (Thickness.Right != 0)
				SliceSegment(BorderCode.OuterRight);
			if (Thickness.Top != 0)
				SliceSegment(BorderCode.OuterTop);
			if (Thickness.Bottom != 0)
				SliceSegment(BorderCode.OuterBottom);
		}

		private void SliceSegment(BorderCode shape)
		{
			BorderImages.Slice(shape, true);
			if ((Flags & PainterFlags.MaskScale) != 0)
				MaskImages.Slice(shape, true);
		}

		protected override void OnLoaded(IBorderSource bx)
		{
			// Black mask pixels become transparent. A missing border set is replaced with an empty
			// one, and a missing mask set with one built over the border set using the mask
			// bitmap.
			Bitmap bmp = (Bitmap) bx.GetImage("ImgBorder.bmp");
			Bitmap mask = (Bitmap) bx.GetImage("ImgMask.bmp");
			mask.MakeTransparent(Color.Black);
			BorderImages = ImageSet.Create(bx, bmp);
			if (BorderImages == null)
				BorderImages = new ImageSet();
			MaskImages = ImageSet.Create(bx, mask);
			if (MaskImages == null)
				MaskImages = new ImageSet(BorderImages, mask);
		}

		private static void LoadStock()
		{
			IBorderSource source = new ResourceBorderSource(ResourceBorderSource.ResourcePrefix, "Stock");
			if (source.OpenData("Stock.txt"))
			{
				roundStock = new StockImageSet(source, "Round");
				squareStock = new StockImageSet(source, "Square");
				source.CloseData();
			}
			source.Dispose();
		}

		public override void Dispose()
		{
			if (BorderImages != null)
				BorderImages.Dispose();
			if (MaskImages != null)
				MaskImages.Dispose();
		}

		/// <summary>
		/// Builds a new painter instance for this border.
		/// </summary>
		/// <returns>A new painter</returns>
		public override BorderPainter BuildPainter()
		{
			DefaultBorderPainter painter = new DefaultBorderPainter(this);
			// An explicit config color becomes the painter's fallback.
			if (!BorderColor.IsEmpty)
				painter.FallbackColor = BorderColor;
			return painter;
		}
	}
}
