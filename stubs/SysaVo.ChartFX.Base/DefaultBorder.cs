// Stand-in for the chart control (SysaVo.ChartFX), which can't be had: its plain border adornment,
// a frame of its type (width 0, 1 or 2) in the color it is given.
using System.Drawing;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX
{
	public class DefaultBorder : IAdornment
	{
		private readonly BorderType type;

		public DefaultBorder(BorderType type)
		{
			this.type = type;
		}

		public AdornmentFlags Draw(AdornmentItem item, IGraphicsEx g, ref Rectangle r, ref AdornmentInfo ai, ref PaintInfo pi)
		{
			int width = (int)type;
			if (width == 0)
				return AdornmentFlags.None;
			// one-pixel rings, each covering exactly its rectangle's edge pixels
			using (Pen pen = new Pen(ai.clrExternal.IsEmpty ? Color : ai.clrExternal, 1))
			{
				for (int i = 0; i < width; i++)
					g.Graphics.DrawRectangle(pen, r.X + i, r.Y + i, r.Width - 1 - 2 * i, r.Height - 1 - 2 * i);
			}
			r.Inflate(-width, -width);
			return AdornmentFlags.Painted;
		}

		public void RecalcLayout(AdornmentItem item, ref Rectangle r, ref Rectangle rInternal, int nParam)
		{
			r.Inflate(-(int)type, -(int)type);
		}

		public void GetInternalOffset(IAdornment child, InternalBorder border, out int before, out int after)
		{
			before = after = 0;
		}

		public AdornmentFlags Flags { get { return AdornmentFlags.None; } }

		public IAdornmentHost Host { get; set; }

		public Color Color { get; set; }
	}
}
