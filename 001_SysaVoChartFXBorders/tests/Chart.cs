using System.Drawing;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders.Tests
{
	// Does what a chart control does with an adornment: hosts it, lays it out, has it paint one item.
	internal sealed class Chart
	{
		public readonly AdornmentHost Host = new AdornmentHost();
		public readonly Bitmap Bitmap;
		public PaintInfo Info;

		public Chart(IAdornment adornment, int width = 100, int height = 80)
		{
			Bitmap = new Bitmap(width, height);
			using (Graphics g = Graphics.FromImage(Bitmap))
				g.Clear(Color.White);
			adornment.Host = Host;
			Info.adornment = adornment;
			Info.adornmentInfo.host = Host;
			Info.adornmentInfo.clrExternal = Color.Transparent;
			Info.adornmentInfo.bNoBack = true;
		}

		public Rectangle Paint(AdornmentItem item, Rectangle r, int nParam = 0)
		{
			using (Graphics g = Graphics.FromImage(Bitmap))
			{
				Info.gx = new GraphicsEx(g);
				Info.adornmentInfo.nParam = nParam;
				Info.adornment.Draw(item, Info.gx, ref r, ref Info.adornmentInfo, ref Info);
			}
			return r;
		}

		public Color this[int x, int y] { get { return Bitmap.GetPixel(x, y); } }
	}
}
