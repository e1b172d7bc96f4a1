namespace SysaVo.ChartFX.Borders
{
	using System;
	using System.Reflection;
	using System.Resources;
	using System.Drawing;
	using System.Drawing.Text;
	using System.Drawing.Drawing2D;
	using SysaVo.ChartFX;
	using SysaVo.ChartFX.Base;
	using System.Threading;

	internal struct BorderSlot
	{
		internal BorderBase Source;
		internal Mutex Guard;
		internal ImageBorderType BorderType;
		public void Attach(BorderBase source)
		{
			Source = source;
			Guard = new Mutex();
		}
	}

	#region enum ImageBorderType

	// image border types
	/// <summary>
	/// Defines quick style image borders.
	/// </summary>
	public enum ImageBorderType
	{
		Embed,
		Emboss,
		Arch,
		ArchThick,
		ArchStroke,
		ArchStrokeThick,
		Solid,
		SolidRivet,
		SolidLines,
		SolidLinesRivet,
		Open,
		OpenRivet,
		OpenLines,
		OpenLinesRivet,
		Colonial,
		Slide,
		Rounded,
		RoundedCaption,
		RoundedShadow,
		RoundedCaptionShadow,
		Aqua,
		Butterfly,
		Gel,
		Museum,
		Pulsar,
	}

	#endregion

	#region enum GradientType

	// gradient types
	/// <summary>
	/// Defines the gradient directions.
	/// </summary>
	public enum GradientType	 	// supported gradient directions
	{
		Horizontal,
		Vertical,
		BackwardDiagonal,
		ForwardDiagonal,
		Radial,
		Angled
	}

	#endregion

	#region enum PainterFlags 

	internal enum PainterFlags
	{
		CornerMask = 0x0001,		// all definitions include a corner mask
		InternalLine = 0x0002,		// all definitions include an InternalLine
		MaskScale = 0x0004,			// corner masks use a fixed scale of 256 pixels
		MaskExternal = 0x0008,		// corner masks are external to the set
		RoundedRectStock = 0x0010,	// the definitions simply use the stock radial corner method
		InternalRectObj = 0x0020,	// internal line drawing is left to InternalRect()
		SquareRectStock = 0x0040,	// the definitions simply use the stock square corner method
		ExternalCorners = 0x0080,	// the definitions use the external corners (not effected by scale factor)
		GradientList =    0x0100,	// the definitions include a list of gradients
		ExtractBitmaps =  0x0200,	// the definitions include a list of exterior bitmaps
		ExternalColor =   0x0400,	// allow external control over the border color
		BorderColor =     0x0800,	// allow external control over the border gradient color
		InternalRect =    0x1000000,// allow external control over the internal rect drawing
		InternalRectExtra = 0x2000000,	// allow external control over the internal rect extra drawing
		AdvancedDib =	0x4000000,	// painter generating dib in a specific way
		EdgeMask =		0x1000,		// all definitions include an edge mask
		Shadow =		0x2000,		// the border has a shadow element
	}

	#endregion

	#region class BorderHelper

	internal sealed class BorderHelper
	{
		#region helpers

		internal static string GetResourceBaseName(string sResource)
		{
			return typeof(ImageBorderType).Namespace + "." + sResource;
		}

		internal static ResourceManager CreateResourceManager(string sResource)
		{
			return new ResourceManager(GetResourceBaseName(sResource), typeof(BorderHelper).Assembly);
		}

		internal static IBorderSource ResolveSource(IBorderSource extractor, string sFullName)
		{
			if (sFullName == null || sFullName.Length == 0)
				return extractor;
			if (sFullName[0] == ';')
			{
				// more than one extractor specfied (all borders don't have to be combined)
				CompositeBorderSource cEx = new CompositeBorderSource();
				int length = sFullName.Length;
				int i = 1;
				while (i < length)
				{
					int len;
					string s;
					int iSep = sFullName.IndexOf(';', i);
					if (iSep == -1)
						len = length - i;
					else
						len = iSep - i;
					s = sFullName.Substring(i, len);
					cEx.AddSource(extractor.GetExtractor(s));
					if (iSep == -1)
						break;
					i = iSep + 1;
				}
				return cEx;
			}
			return extractor.GetExtractor(sFullName);
		}

		internal static void PaintBorderBackground(ref PaintInfo pi, ref Rectangle rc,
			IAdornment adorn, Color clrFill, IAdornmentHost host)
		{
			ToolBorder tool = pi.adornmentInfo.toolBorder;
			if (adorn != null && tool != ToolBorder.Off)
			{
				if ((adorn.Draw(AdornmentItem.BorderBackground, pi.gx, ref rc, ref pi.adornmentInfo, ref pi) & AdornmentFlags.Painted) != 0)
					return;
			}
			if (clrFill.A != 255 && host != null)
				host.PaintBackground(ref pi, ref rc, tool);
			Brush internalBrush = new SolidBrush(clrFill);
			pi.gx.FillRectangle(internalBrush, rc);
			internalBrush.Dispose();
		}

		#endregion
	}
	#endregion
}
