// Stand-in for the chart control (SysaVo.ChartFX), which can't be had: the adornment contract
// as the Borders part calls it.
using System;
using System.Drawing;
using System.Globalization;

namespace SysaVo.ChartFX.Base
{
	public interface IAdornment
	{
		AdornmentFlags Draw(AdornmentItem item, IGraphicsEx g, ref Rectangle r, ref AdornmentInfo ai, ref PaintInfo pi);
		void RecalcLayout(AdornmentItem item, ref Rectangle r, ref Rectangle rInternal, int nParam);
		void GetInternalOffset(IAdornment child, InternalBorder border, out int before, out int after);
		AdornmentFlags Flags { get; }
		IAdornmentHost Host { get; set; }
		Color Color { get; set; }
	}

	public interface IBackAdornment : IAdornment {}

	public interface IBorderAdornment : IAdornment {}

	public interface IAdornmentHost
	{
		IFrameAmbient FrameAmbient { get; }
		void DrawElement(IGraphicsEx g, AdornmentElement element, ref Rectangle r);
		void PaintBackground(ref PaintInfo pi, ref Rectangle r, ToolBorder tool);
		void OnAdornmentDirty(bool layout, bool all);
		void SetElementInfo(AdornmentElement element, ElementColor color);
	}

	public interface IFrameAmbient
	{
		Color GetElementColor(ElementColor element, Color fallback);
	}

	public interface IPersistable
	{
		void Serialize(bool save, IPersistBase bag);
	}

	public interface IPersistBase
	{
		CultureInfo Culture { get; }
		Enum Serialize(string name, Enum value, Enum defaultValue);
		object Serialize(string name, object value, string defaultValue, ObjFlags flags);
		void Serialize(string name, ref Color value, Color defaultValue);
		void Serialize(string name, ref int value, int defaultValue);
		void Serialize(string name, ref float value, float defaultValue);
		void Serialize(string name, ref Image value, ObjFlags flags);
	}

	public struct PaintInfo
	{
		public IAdornment adornment;
		public IGraphicsEx gx;
		public AdornmentInfo adornmentInfo;
		public PaintBarFlags paintBar;
	}

	public struct AdornmentInfo
	{
		public IAdornmentHost host;
		public IAdornment adornmentBack;
		public Color clrExternal;
		public Color clrBack;
		public Rectangle rBack;
		public Point ptOffset;
		public bool bNoBack;
		public bool bNoAdornment;
		public int nParam;
		public ToolBorder toolBorder;
	}

	public enum AdornmentItem { Surface, InternalPart, InternalRect, BorderBackground, Entire }

	[Flags]
	public enum AdornmentFlags
	{
		None = 0,
		Painted = 0x01,
		SurfaceLayout = 0x02,
		PaintProcess = 0x04,
		AdvancedDib = 0x08,
		InternalRectUseLayout = 0x10,
		HasLineInternal = 0x20,
	}

	public enum AdornmentElement { None, Shadow }

	public enum ElementColor { None, Background, Border, Axis }

	[Flags]
	public enum InternalBorder { Top = 1, Bottom = 2, Vertical = 4, Left = Vertical | 1, Right = Vertical | 2 }

	public enum SmoothFlags { None, AntiAlias }

	[Flags]
	public enum PaintBarFlags { None = 0, BorderLayout = 1, Negative = 2, Entire = 4 }

	[Flags]
	public enum ObjFlags { None = 0, DeleteValue = 1, Arbitrary = 2 }

	public enum ToolBorder { Off, On }

	public enum ImageMode { Stretch, NonScaled, Tile, Center, Metafile }

	/// <summary>A description whose text is looked up in a dictionary when one is set.</summary>
	[AttributeUsage(AttributeTargets.Property)]
	public abstract class SfxDescriptionBaseAttribute : System.ComponentModel.DescriptionAttribute
	{
		protected SfxDescriptionBaseAttribute(string s) : base(s) {}

		public abstract System.Collections.Specialized.StringDictionary Dictionary { get; set; }

		public override string Description
		{
			get
			{
				string s = Dictionary != null ? Dictionary[DescriptionValue] : null;
				return s ?? DescriptionValue;
			}
		}
	}
}

namespace SysaVo.ChartFX
{
	public sealed class ChartInfo
	{
		public const string RegistryPath = @"Software\SysaVo\ChartFX";
	}

	public enum BorderType { None, Solid, Thick }
}
