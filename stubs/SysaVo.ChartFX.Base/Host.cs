// Stand-in for the chart control (SysaVo.ChartFX), which can't be had: the host's side of the
// adornment contract, as plain classes that an example or a test uses in the chart's place.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace SysaVo.ChartFX.Base
{
	/// <summary>The chart's colors, by element.</summary>
	public class FrameAmbient : IFrameAmbient
	{
		public readonly Dictionary<ElementColor, Color> Colors = new Dictionary<ElementColor, Color>();

		public Color GetElementColor(ElementColor element, Color fallback)
		{
			Color c;
			return Colors.TryGetValue(element, out c) ? c : fallback;
		}
	}

	/// <summary>The chart: its ambient colors, a repaint flag and the elements (with their places) an adornment asks for.</summary>
	public class AdornmentHost : IAdornmentHost
	{
		private readonly FrameAmbient ambient = new FrameAmbient();
		public bool Dirty;
		public readonly Dictionary<AdornmentElement, Rectangle> Elements = new Dictionary<AdornmentElement, Rectangle>();
		public readonly Dictionary<AdornmentElement, ElementColor> ElementColors = new Dictionary<AdornmentElement, ElementColor>();

		public FrameAmbient Ambient { get { return ambient; } }

		public IFrameAmbient FrameAmbient { get { return ambient; } }

		public void DrawElement(IGraphicsEx g, AdornmentElement element, ref Rectangle r)
		{
			Elements[element] = r;
		}

		public void PaintBackground(ref PaintInfo pi, ref Rectangle r, ToolBorder tool)
		{
			using (Brush brush = new SolidBrush(ambient.GetElementColor(ElementColor.Background, Color.White)))
				pi.gx.FillRectangle(brush, r);
		}

		public void OnAdornmentDirty(bool layout, bool all)
		{
			Dirty = true;
		}

		public void SetElementInfo(AdornmentElement element, ElementColor color)
		{
			ElementColors[element] = color;
		}
	}

	/// <summary>A name-to-value bag that an adornment saves itself into and loads itself from.</summary>
	public class PersistBag : IPersistBase
	{
		public readonly Dictionary<string, object> Values = new Dictionary<string, object>();
		private bool saving;

		public CultureInfo Culture { get { return CultureInfo.InvariantCulture; } }

		public void Save(IPersistable obj)
		{
			saving = true;
			obj.Serialize(true, this);
		}

		public void Load(IPersistable obj)
		{
			saving = false;
			obj.Serialize(false, this);
		}

		private T Exchange<T>(string name, T value, T defaultValue, bool deleteDefault)
		{
			if (saving)
			{
				if (deleteDefault && Equals(value, defaultValue))
					Values.Remove(name);
				else
					Values[name] = value;
				return value;
			}
			object stored;
			return Values.TryGetValue(name, out stored) ? (T)stored : defaultValue;
		}

		public Enum Serialize(string name, Enum value, Enum defaultValue) { return Exchange(name, value, defaultValue, false); }

		public object Serialize(string name, object value, string defaultValue, ObjFlags flags)
		{
			return Exchange(name, value, (object)defaultValue, (flags & ObjFlags.DeleteValue) != 0);
		}

		public void Serialize(string name, ref Color value, Color defaultValue) { value = Exchange(name, value, defaultValue, false); }

		public void Serialize(string name, ref int value, int defaultValue) { value = Exchange(name, value, defaultValue, false); }

		public void Serialize(string name, ref float value, float defaultValue) { value = Exchange(name, value, defaultValue, false); }

		public void Serialize(string name, ref Image value, ObjFlags flags) { value = Exchange(name, value, null, (flags & ObjFlags.DeleteValue) != 0); }
	}
}
