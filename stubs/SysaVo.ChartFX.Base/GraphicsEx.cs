// Stand-in for the chart control (SysaVo.ChartFX), which can't be had: its graphics wrapper,
// drawing on the System.Drawing.Graphics it wraps.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace SysaVo.ChartFX.Base
{
	public interface IGraphicsEx : IDisposable
	{
		Graphics Graphics { get; set; }
		SmoothFlags Smooth { get; set; }
		Region Clip { set; }
		void FillRectangle(Brush brush, Rectangle r);
		void FillRectangles(Brush brush, Rectangle[] rects);
		void DrawImage(Image image, Rectangle r);
		void DrawImage(Image image, int x, int y, Rectangle src);
	}

	public class GraphicsEx : IGraphicsEx
	{
		private SmoothFlags smooth;

		public GraphicsEx(Graphics g)
		{
			Graphics = g;
		}

		public Graphics Graphics { get; set; }

		public SmoothFlags Smooth
		{
			get { return smooth; }
			set
			{
				smooth = value;
				Graphics.SmoothingMode = value == SmoothFlags.None ? SmoothingMode.None : SmoothingMode.AntiAlias;
			}
		}

		public Region Clip
		{
			set
			{
				if (value == null)
					Graphics.ResetClip();
				else
					Graphics.Clip = value;
			}
		}

		public void FillRectangle(Brush brush, Rectangle r) { Graphics.FillRectangle(brush, r); }

		public void FillRectangles(Brush brush, Rectangle[] rects) { Graphics.FillRectangles(brush, rects); }

		public void DrawImage(Image image, Rectangle r) { Graphics.DrawImage(image, r); }

		public void DrawImage(Image image, int x, int y, Rectangle src)
		{
			Graphics.DrawImage(image, x, y, src, GraphicsUnit.Pixel);
		}

		public void Dispose()
		{
			if (Graphics != null)
				Graphics.Dispose();
			Graphics = null;
		}
	}
}
