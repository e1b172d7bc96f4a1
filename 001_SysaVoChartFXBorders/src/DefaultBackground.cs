/*
 * Implements the adornment and background interfaces with no behavior: drawing does nothing and
 * reports no flags, layout and serialization are empty, internal offsets are zero, and the color
 * reads as Empty and ignores sets. Only the host reference is stored.
 */
using System;
using System.Drawing;
using SysaVo.ChartFX;
using SysaVo.ChartFX.Base;

namespace SysaVo.ChartFX.Borders
{
	public class DefaultBackground : MarshalByRefObject, IAdornment, IDisposable, IPersistable, IBackAdornment
	{
		IAdornmentHost host;

		void	IPersistable.Serialize(bool toWriter, IPersistBase bag){}
		AdornmentFlags	IAdornment.Draw(AdornmentItem item, IGraphicsEx g, ref Rectangle r, ref AdornmentInfo ai, ref PaintInfo pi)
			{return AdornmentFlags.None;}
		public void	Draw(Graphics g, Rectangle r, Color clrExternal){}
		void	IAdornment.RecalcLayout(AdornmentItem item, ref Rectangle range, ref Rectangle rcRequired, int dpiZoom){}
		void	IAdornment.GetInternalOffset(IAdornment child, InternalBorder intb, out int xOffs, out int yOffs) {xOffs = yOffs = 0;}
		AdornmentFlags	IAdornment.Flags {get {return AdornmentFlags.None;}}
		IAdornmentHost	IAdornment.Host {get{return host;} set{host = value;}}
		Color			IAdornment.Color {get{return Color.Empty;} set{}}
		void	IDisposable.Dispose(){}
	}
}
