using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using SysaVo.ChartFX.Base;
using SysaVo.ChartFX.Borders;

// Does the chart's part with the host stand-in's classes: lays out and draws each border type,
// each gradient type and an image background into PNG files in the folder given on the command line.
static class Program
{
	static void Draw(IAdornment adornment, string file, params AdornmentItem[] items)
	{
		AdornmentHost host = new AdornmentHost();
		adornment.Host = host;
		using (Bitmap bmp = new Bitmap(160, 120))
		using (Graphics g = Graphics.FromImage(bmp))
		{
			g.Clear(Color.White);
			GraphicsEx gx = new GraphicsEx(g);
			Rectangle r = new Rectangle(0, 0, bmp.Width, bmp.Height), inner = r;
			adornment.RecalcLayout(AdornmentItem.Surface, ref r, ref inner, 0);
			PaintInfo pi = new PaintInfo();
			pi.gx = gx;
			pi.adornment = adornment;
			pi.adornmentInfo.host = host;
			pi.adornmentInfo.clrExternal = Color.LightGray;
			pi.adornmentInfo.clrBack = Color.White;
			foreach (AdornmentItem item in items)
			{
				Rectangle rc = new Rectangle(0, 0, bmp.Width, bmp.Height);
				adornment.Draw(item, gx, ref rc, ref pi.adornmentInfo, ref pi);
				if (item == AdornmentItem.Surface)
				{
					Rectangle rect = pi.adornmentInfo.rBack;
					rect.Inflate(-10, -10);
					adornment.Draw(AdornmentItem.InternalRect, gx, ref rect, ref pi.adornmentInfo, ref pi);
				}
			}
			bmp.Save(file, ImageFormat.Png);
		}
	}

	static int Main(string[] args)
	{
		if (args.Length != 1)
		{
			Console.Error.WriteLine("usage: BordersExample.exe <output folder>");
			return 2;
		}
		Directory.CreateDirectory(args[0]);
		foreach (ImageBorderType type in Enum.GetValues(typeof(ImageBorderType)))
			Draw(new ImageBorder(type, Color.SteelBlue), Path.Combine(args[0], "border-" + type + ".png"), AdornmentItem.Surface);
		foreach (GradientType type in Enum.GetValues(typeof(GradientType)))
		{
			GradientBackground gradient = new GradientBackground(type);
			gradient.ColorFrom = Color.Gold;
			gradient.ColorTo = Color.DarkRed;
			Draw(gradient, Path.Combine(args[0], "gradient-" + type + ".png"), AdornmentItem.Entire);
		}
		using (Bitmap tile = new Bitmap(20, 20))
		{
			using (Graphics g = Graphics.FromImage(tile))
			{
				g.Clear(Color.Navy);
				g.FillEllipse(Brushes.Orange, 2, 2, 16, 16);
			}
			ImageBackground background = new ImageBackground((Image)tile.Clone());
			background.Mode = ImageMode.Tile;
			Draw(background, Path.Combine(args[0], "image-Tile.png"), AdornmentItem.Entire);
		}
		Console.WriteLine("wrote {0}", Path.GetFullPath(args[0]));
		return 0;
	}
}
