using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;
using SysaVo.ChartFX.Base;
using Xunit;

namespace SysaVo.ChartFX.Borders.Tests
{
	public class RulesTests
	{
		static BorderPainter Painter(ImageBorderType type, out BorderBase res)
		{
			ImageBorder border = new ImageBorder(type);
			res = (BorderBase)typeof(ImageBorder).GetField("m_source", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(border);
			return (BorderPainter)typeof(ImageBorder).GetField("m_painter", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(border);
		}

		[Fact]
		public void ParseColorReadsRgbArgbAndRejectsOtherLists()
		{
			Assert.Equal(Color.FromArgb(0, 10, 20, 30), BorderBase.ParseColor("10,20,30"));
			Assert.Equal(Color.FromArgb(128, 10, 20, 30), BorderBase.ParseColor("128,10,20,30"));
			Assert.Equal(Color.Transparent, BorderBase.ParseColor(""));
			Assert.Equal(Color.Empty, BorderBase.ParseColor("1,2"));
		}

		[Fact]
		public void ComputeRectsPlacesFromEitherSideAndStretches()
		{
			BorderBase res;
			BorderPainter painter = Painter(ImageBorderType.Solid, out res);
			Rectangle r = new Rectangle(10, 20, 100, 50);
			BorderInsets stretched = new BorderInsets { Flags = BorderFlagSet.FromLeft | BorderFlagSet.StretchWidth | BorderFlagSet.FromTop | BorderFlagSet.StretchHeight, Left = 1, Top = 2, Right = 3, Bottom = 4 };
			BorderInsets fixedSize = new BorderInsets { Flags = BorderFlagSet.FromLeft | BorderFlagSet.FromTop, Left = 1, Top = 2, Right = 30, Bottom = 10 };
			BorderInsets fromFarSides = new BorderInsets { Left = 5, Top = 6, Right = 2, Bottom = 3 };
			Rectangle[] rects = painter.ComputeRects(new[] { stretched, fixedSize, fromFarSides }, r);
			Assert.Equal(new Rectangle(11, 22, 96, 44), rects[0]);
			Assert.Equal(new Rectangle(11, 22, 30, 10), rects[1]);
			Assert.Equal(new Rectangle(103, 61, 5, 6), rects[2]);
			Assert.Null(painter.ComputeRects(null, r));
			Assert.Null(painter.ComputeRects(new BorderInsets[0], r));
		}

		[Fact]
		public void AdjustSizeTrimsToWholeTilesAndApplyInsetUsesPaddingOrPieces()
		{
			BorderBase res;
			BorderPainter slide = Painter(ImageBorderType.Slide, out res);
			Rectangle r = new Rectangle(0, 0, 100, 80);
			slide.AdjustSize(ref r, res);
			Assert.Equal(new Rectangle(0, 0, 98, 78), r);

			BorderPainter solid = Painter(ImageBorderType.Solid, out res);
			r = new Rectangle(0, 0, 100, 80);
			solid.AdjustSize(ref r, res);
			Assert.Equal(new Rectangle(0, 0, 100, 80), r);
			Assert.True(solid.ApplyInset(ref r, true, res));
			Assert.Equal(new Rectangle(2, 2, 96, 76), r);

			BorderPainter colonial = Painter(ImageBorderType.Colonial, out res);
			r = new Rectangle(0, 0, 100, 80);
			Assert.True(colonial.ApplyInset(ref r, true, res));
			Assert.Equal(new Rectangle(8, 8, 84, 64), r);
		}

		[Fact]
		public void SliceCutsAPieceIntoABitmapOfItsOwnRepeatedAlongItsTiling()
		{
			// a border with edges that tile by their thickness: its mask's edge pieces are sliced, the rest stay shared
			ImageBorder border = new ImageBorder(BorderTests.UserBorder("CornerMask, MaskScale", 2));
			ImageSet mask = ((BorderPainterSource)typeof(ImageBorder).GetField("m_source", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(border)).MaskImages;
			Assert.Equal(new Rectangle(0, 0, 8, 3), mask[BorderCode.OuterTop].Bounds);
			Assert.Equal(new Size(16, 3), mask[BorderCode.OuterTop].Image.Size);
			Assert.Equal(new Rectangle(0, 0, 3, 8), mask[BorderCode.OuterLeft].Bounds);
			Assert.Equal(new Size(3, 16), mask[BorderCode.OuterLeft].Image.Size);
			Assert.Equal(new Rectangle(0, 0, 3, 3), mask[BorderCode.OuterTopLeft].Bounds);
			Assert.Equal(new Size(14, 14), mask[BorderCode.OuterTopLeft].Image.Size);
			Assert.Equal(Color.White.ToArgb(), mask[BorderCode.OuterTop].Image.GetPixel(12, 1).ToArgb());
		}

		[Fact]
		public void GetNameMaskTrimsOrNumbersTheName()
		{
			using (ResourceBorderSource source = new ResourceBorderSource(ResourceBorderSource.ResourcePrefix, "Solid"))
			{
				Assert.Equal("Solid.txt", source.GetNameMask(null, "Solid", ".txt", BorderNameFlags.UseRelativePath));
				Assert.Equal(Path.Combine("set", "mask.bmp"), source.GetNameMask(Path.Combine("set", "x.bmp"), "mask01.bmp", null, 0));
				Assert.Equal("mask01.bmp", source.GetNameMask(null, "mask01.bmp", null, BorderNameFlags.NoTrim));
				Assert.Equal("mask{0:d2}.png", source.GetNameMask(null, "mask01.bmp", ".png", BorderNameFlags.Numbered));
			}
		}

		[Fact]
		public void ResolveSourceCombinesASemicolonList()
		{
			using (ResourceBorderSource source = new ResourceBorderSource(ResourceBorderSource.ResourcePrefix, "Solid"))
			{
				Assert.Same(source, BorderHelper.ResolveSource(source, null));
				Assert.Same(source, BorderHelper.ResolveSource(source, "."));
				IBorderSource combined = BorderHelper.ResolveSource(source, ";Arch/border01.bmp;Stock/border01.bmp");
				Assert.IsType<CompositeBorderSource>(combined);
				Assert.True(combined.OpenData("ArchThick.txt"));
				Assert.Equal("ExtractBitmaps, CornerMask", combined.GetString());
				combined.CloseData();
				Assert.NotNull(combined.GetImage("ImgMaskRound.bmp"));
				Assert.Null(combined.GetImage("Missing.bmp"));
				combined.Dispose();
			}
		}

		[Fact]
		public void AUsersFileWithoutItsConfigLoadsNoDefinition()
		{
			string file = Path.Combine(Path.GetTempPath(), "noconfig.resources");
			using (ResourceWriter writer = new ResourceWriter(file))
				writer.AddResource("other.txt", "");
			IAdornment border = new ImageBorder(file);
			Assert.Equal(AdornmentFlags.PaintProcess | AdornmentFlags.InternalRectUseLayout, border.Flags);
			Assert.Throws<Exception>(() => new ImageBorder(Path.ChangeExtension(file, ".bmp")));
		}
	}
}
