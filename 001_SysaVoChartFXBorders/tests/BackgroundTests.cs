using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using SysaVo.ChartFX.Base;
using SysaVo.ChartFX.Borders.Design;
using Xunit;

namespace SysaVo.ChartFX.Borders.Tests
{
	public class BackgroundTests
	{
		static Chart Fill(IAdornment background)
		{
			Chart chart = new Chart(background);
			Rectangle r = new Rectangle(0, 0, 100, 80), area = r;
			background.RecalcLayout(AdornmentItem.Surface, ref r, ref area, 0);
			chart.Info.paintBar = PaintBarFlags.Negative | PaintBarFlags.Entire;
			chart.Paint(AdornmentItem.Entire, r);
			return chart;
		}

		static GradientBackground Gradient(GradientType type, params Color[] colors)
		{
			GradientBackground g = new GradientBackground(type);
			for (int i = 0; i < colors.Length; i ++)
				g.Color[i] = colors[i];
			return g;
		}

		static bool Red(Color c) { return c.R > 200 && c.B < 55; }
		static bool Blue(Color c) { return c.B > 200 && c.R < 55; }

		[Fact]
		public void GradientFillsInEachDirection()
		{
			Chart h = Fill(Gradient(GradientType.Horizontal, Color.Red, Color.Blue));
			Assert.True(Red(h[2, 40]) && Blue(h[97, 40]));
			Chart v = Fill(Gradient(GradientType.Vertical, Color.Red, Color.Blue));
			Assert.True(Red(v[50, 2]) && Blue(v[50, 77]));
			Chart f = Fill(Gradient(GradientType.ForwardDiagonal, Color.Red, Color.Blue));
			Assert.True(Red(f[2, 2]) && Blue(f[97, 77]));
			Chart b = Fill(Gradient(GradientType.BackwardDiagonal, Color.Red, Color.Blue));
			Assert.True(Red(b[97, 2]) && Blue(b[2, 77]));
			GradientBackground angled = Gradient(GradientType.Angled, Color.Red, Color.Blue);
			angled.Angle = 90;
			Chart a = Fill(angled);
			Assert.True(Red(a[50, 2]) && Blue(a[50, 77]));
			Chart r = Fill(Gradient(GradientType.Radial, Color.Red, Color.Blue));
			Assert.True(Blue(r[50, 40]) && Red(r[1, 1]));
		}

		[Fact]
		public void GradientBlendsAColorListOrFactors()
		{
			GradientBackground list = Gradient(GradientType.Horizontal, Color.Red, Color.Lime, Color.Blue);
			list.Position.Add(0f); list.Position.Add(0.5f); list.Position.Add(1f);
			Chart c = Fill(list);
			Assert.True(c[50, 40].G > 200 && c[50, 40].R < 50);

			GradientBackground blend = Gradient(GradientType.Horizontal, Color.Red, Color.Blue);
			blend.Position.Add(0f); blend.Position.Add(0.5f); blend.Position.Add(1f);
			blend.Factor.Add(0f); blend.Factor.Add(0f); blend.Factor.Add(1f);
			c = Fill(blend);
			Assert.True(c[45, 40].R > 200);

			// a factor blend weights between the radial's two colors
			GradientBackground radial = Gradient(GradientType.Radial, Color.Red, Color.Blue);
			radial.Position.Add(0f); radial.Position.Add(0.5f); radial.Position.Add(1f);
			radial.Factor.Add(0f); radial.Factor.Add(1f); radial.Factor.Add(1f);
			c = Fill(radial);
			Assert.True(Red(c[1, 1]) && Blue(c[50, 40]));
		}

		[Fact]
		public void GradientFallsBackToTheHostsColorsThenWhiteAndBlack()
		{
			GradientBackground g = new GradientBackground(GradientType.Horizontal);
			Chart chart = new Chart(g);
			chart.Host.Ambient.Colors[ElementColor.Background] = Color.Red;
			chart.Host.Ambient.Colors[ElementColor.Border] = Color.Blue;
			chart.Info.paintBar = PaintBarFlags.Negative | PaintBarFlags.Entire;
			chart.Paint(AdornmentItem.Entire, new Rectangle(0, 0, 100, 80));
			Assert.True(Red(chart[1, 40]) && Blue(chart[98, 40]));

			using (Bitmap bmp = new Bitmap(100, 80))
			{
				using (Graphics gr = Graphics.FromImage(bmp))
					new GradientBackground(GradientType.Horizontal).Draw(gr, new Rectangle(0, 0, 100, 80), Color.Empty);
				Assert.True(bmp.GetPixel(1, 40).R > 240 && bmp.GetPixel(98, 40).R < 15);

				// ColorTo set alone is the end color; the start falls back
				GradientBackground to = new GradientBackground(GradientType.Horizontal);
				to.ColorTo = Color.Blue;
				using (Graphics gr = Graphics.FromImage(bmp))
					to.Draw(gr, new Rectangle(0, 0, 100, 80), Color.Empty);
				Assert.True(bmp.GetPixel(1, 40).R > 240 && Blue(bmp.GetPixel(98, 40)));
			}
		}

		[Fact]
		public void GradientSavesAndLoads()
		{
			GradientBackground g = Gradient(GradientType.Angled, Color.Red, Color.Blue);
			g.Angle = 30;
			g.Position.Add(0f); g.Position.Add(1f);
			PersistBag bag = new PersistBag();
			bag.Save(g);
			GradientBackground loaded = new GradientBackground();
			bag.Load(loaded);
			Assert.Equal(GradientType.Angled, loaded.Type);
			Assert.Equal(30f, loaded.Angle);
			Assert.Equal(Color.Blue, loaded.ColorTo);
			Assert.Equal(2, loaded.Position.Count);
		}

		static Bitmap Checker(bool alpha)
		{
			Bitmap bmp = new Bitmap(20, 10, alpha ? PixelFormat.Format32bppArgb : PixelFormat.Format24bppRgb);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.Clear(alpha ? Color.Transparent : Color.Navy);
				g.FillRectangle(Brushes.Orange, 0, 0, 10, 10);
			}
			return bmp;
		}

		[Fact]
		public void ImageDrawsInEachMode()
		{
			ImageBackground image = new ImageBackground(Checker(false));
			Chart c = Fill(image);
			Assert.Equal(Color.Orange.ToArgb(), c[20, 40].ToArgb());
			Assert.Equal(Color.Navy.ToArgb(), c[80, 40].ToArgb());

			image.Mode = ImageMode.Tile;
			c = Fill(image);
			Assert.Equal(Color.Orange.ToArgb(), c[25, 15].ToArgb());
			Assert.Equal(Color.Navy.ToArgb(), c[35, 75].ToArgb());

			image.Mode = ImageMode.NonScaled;
			image.BackColor = Color.Lime;
			c = Fill(image);
			Assert.Equal(Color.Orange.ToArgb(), c[5, 5].ToArgb());
			Assert.Equal(Color.Lime.ToArgb(), c[50, 50].ToArgb());

			image.Mode = ImageMode.Center;
			c = Fill(image);
			Assert.Equal(Color.Orange.ToArgb(), c[45, 40].ToArgb());
			Assert.Equal(Color.Navy.ToArgb(), c[55, 40].ToArgb());
			Assert.Equal(Color.Lime.ToArgb(), c[5, 5].ToArgb());

			// a bitmap in metafile mode is centered and faded to 40%
			image.Mode = ImageMode.Metafile;
			c = Fill(image);
			Assert.InRange(c[45, 40].R, 92, 112);
			Assert.Equal(Color.Lime.ToArgb(), c[5, 5].ToArgb());

			// with no image it paints nothing
			c = Fill(new ImageBackground());
			Assert.Equal(Color.White.ToArgb(), c[50, 40].ToArgb());
		}

		[Fact]
		public void ImageWithAlphaGetsItsBackColorBehind()
		{
			ImageBackground image = new ImageBackground(Checker(true));
			image.BackColor = Color.Lime;
			Chart c = Fill(image);
			Assert.Equal(Color.Orange.ToArgb(), c[20, 40].ToArgb());
			Assert.Equal(Color.Lime.ToArgb(), c[80, 40].ToArgb());
		}

		[Fact]
		public void ImageComesFromAFileAndSavesAndLoads()
		{
			string file = Path.Combine(Path.GetTempPath(), "background.png");
			Checker(true).Save(file, ImageFormat.Png);
			ImageBackground image = new ImageBackground(file);
			image.Mode = ImageMode.Tile;
			image.BackColor = Color.Lime;
			PersistBag bag = new PersistBag();
			bag.Save(image);
			ImageBackground loaded = new ImageBackground();
			bag.Load(loaded);
			Assert.Equal(ImageMode.Tile, loaded.Mode);
			Assert.Equal(Color.Lime, loaded.BackColor);
			Assert.Equal(new Size(20, 10), loaded.Image.Size);
			Chart c = Fill(loaded);
			Assert.Equal(Color.Lime.ToArgb(), c[15, 5].ToArgb());
		}

		[Fact]
		public void DesignerGetsDescriptionsAndInstanceDescriptors()
		{
			PropertyDescriptor type = TypeDescriptor.GetProperties(typeof(GradientBackground))["Type"];
			Assert.Equal("GradientBackground.Type", type.Description);
			SfxDescriptionAttribute attribute = new SfxDescriptionAttribute("GradientBackground.Angle");
			attribute.Dictionary = new System.Collections.Specialized.StringDictionary();
			attribute.Dictionary["GradientBackground.Angle"] = "The angle of the gradient.";
			Assert.Equal("The angle of the gradient.", attribute.Description);
			attribute.Dictionary = null;

			TypeConverter converter = TypeDescriptor.GetConverter(typeof(ImageBackground));
			Assert.True(converter.CanConvertTo(typeof(InstanceDescriptor)));
			InstanceDescriptor d = (InstanceDescriptor)converter.ConvertTo(new ImageBackground(), typeof(InstanceDescriptor));
			Assert.IsType<ImageBackground>(d.Invoke());
		}
	}
}
