/*
 * Holds one adornment element, reading its id and then its offset rectangle from a border source,
 * and asks the host to draw it at a rectangle derived from the caller's.
 */
using System.Drawing;
using SysaVo.ChartFX;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders
{
	internal sealed class AdornmentElementEntry
	{
		internal Rectangle Offset;
		internal AdornmentElement Element;

		public AdornmentElementEntry(IBorderSource resExtractor)
		{
			Element = (AdornmentElement) resExtractor.GetInteger();
			Offset = BorderBase.ReadRectangle(resExtractor);
		}

		public void	DrawDefault(IAdornmentHost host)
		{
			Rectangle rect = new Rectangle(0, 0, 0, 0);
			host.DrawElement(null, Element, ref rect);
		}

		public void Draw(IAdornmentHost host, IGraphicsEx g, ref Rectangle r)
		{
			// Offset X/Y shift the origin. A negative offset size shrinks the caller's size, while
			// zero or a positive size replaces it: width 100 with Offset.Width -10 gives 90, and
			// Offset.Width 20 gives 20.
			Rectangle rTotal = r;
			rTotal.X += Offset.X;
			rTotal.Y += Offset.Y;
			if (Offset.Width < 0)
				rTotal.Width += Offset.Width;
			else
				rTotal.Width = Offset.Width;
			if (Offset.Height < 0)
				rTotal.Height += Offset.Height;
			else
				rTotal.Height = Offset.Height;

			host.DrawElement(g, Element, ref rTotal);
		}
	}
}
