/*
 * Reads a border description from an IBorderSource as a fixed sequence of strings, integers and
 * rectangles, and keeps the geometry, colors, segment lists and adornment elements that painters
 * use. Load opens the named data, reads the fields in exact order, calls OnLoaded so a subclass
 * can read more, then closes the data. ReadFlags reads only the leading flags. Subclasses release
 * their resources and build a painter from the loaded values.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace SysaVo.ChartFX.Borders
{
	internal abstract class BorderBase : IDisposable
	{
		#region Borders
		internal Rectangle Thickness;
		internal Rectangle OuterBounds;
		internal Rectangle Padding;
		internal Rectangle InnerBounds;
		internal Rectangle MarginBounds;
		internal Rectangle TextBounds;
		internal Rectangle ContentBounds;
		internal int Spacing;
		internal int Gap;
		internal string MaskBaseName;
		internal string ImageBaseName;
		#endregion
		internal PainterFlags Flags;
		internal AdornmentElementEntry[] Elements;
		internal BorderInsets[] Segments;
		internal Rectangle ContentArea;
		internal Rectangle LabelArea;
		internal BorderType Type;
		internal BorderInsets[] GradientSegments;
		internal System.Drawing.Drawing2D.LinearGradientMode GradientMode;
		internal SysaVo.ChartFX.Base.ElementColor GradientColor;
		internal Color BorderColor;
		internal SysaVo.ChartFX.Base.ElementColor ColorSource;

		public abstract void Dispose();
		public abstract BorderPainter BuildPainter();

		public BorderBase()
		{
			ColorSource = SysaVo.ChartFX.Base.ElementColor.Axis;
		}

		#region Funcs
		
		/// <summary>
		/// Reads four integers as x, y, width, height; every caller depends on this order to stay
		/// in step with the source.
		/// </summary>
		internal static Rectangle ReadRectangle(IBorderSource bx)
		{
			int x = bx.GetInteger();
			int y = bx.GetInteger();
			int width = bx.GetInteger();
			int height = bx.GetInteger();
			return new Rectangle(x, y, width, height);
		}

		/// <summary>
		/// Accepts "r,g,b" or "a,r,g,b" decimal lists. Null or empty gives Transparent, any other
		/// part count gives Empty, and a non-numeric part makes int.Parse throw. For example,
		/// "128,255,0,0" gives red at alpha 128, and with three parts alpha stays 0.
		/// </summary>
		internal static Color ParseColor(string attr)
		{
			if (attr == null || attr.Length == 0)
				return Color.Transparent;

			string[] colors = attr.Split(',');

			int posIndex;
			int a, r, g, b;

			int length = colors.Length;
			if (length == 3)
				posIndex = a = 0;
			else if (length == 4)
			{
				posIndex = 1;
				a = int.Parse(colors[0]);
			}
			else
				return Color.Empty;

			r = int.Parse(colors[posIndex++]);
			g = int.Parse(colors[posIndex++]);
			b = int.Parse(colors[posIndex++]);

			return Color.FromArgb(a, r, g, b);
		}

		internal static Color ReadColor(IBorderSource bx)
		{
			return ParseColor(bx.GetString());
		}

		/// <summary>
		/// Reads a count, then flags and four insets for each segment; a count of zero returns null
		/// rather than an empty array.
		/// </summary>
		internal static BorderInsets[] ReadSegments(IBorderSource bx)
		{
			int i;

			int nCountOfMasks = bx.GetInteger();
			if (nCountOfMasks == 0)
				return null;

			BorderInsets[] res = new BorderInsets[nCountOfMasks];
			for (i = 0; i < nCountOfMasks; i ++)
			{
				res[i].Flags = (BorderFlagSet)bx.GetInteger();
				res[i].Left = bx.GetInteger();
				res[i].Top = bx.GetInteger();
				res[i].Right = bx.GetInteger();
				res[i].Bottom = bx.GetInteger();
			}
			return res;
		}

		static Enum ExtractEnum(IBorderSource bx, Type enumType)
		{
			string s = bx.GetString();
			// The parse ignores case; a name that is not in the enum makes Enum.Parse throw.
			return (Enum) Enum.Parse(enumType, s, true);
		}

		/// <summary>
		/// Returns without reading if the source is null or the data can't be opened; when no
		/// configName is given, a relative ".txt" name is built from shortName.
		/// </summary>
		protected void Load(IBorderSource bx, string shortName, string configName)
		{
			if (bx == null)
				return;
			if (configName == null)
				configName = bx.GetNameMask(null, shortName, ".txt", BorderNameFlags.UseRelativePath);
			if (!bx.OpenData(configName))
				return;

			Flags = (PainterFlags) ExtractEnum(bx, typeof(PainterFlags));
			// Optional fields depend on flags: Type only with InternalRectObj, a color only with
			// BorderColor, and gradient data only with GradientList.
			if ((Flags & PainterFlags.InternalRectObj) != 0)
				Type = (BorderType) ExtractEnum(bx, typeof(BorderType));

			if ((Flags & PainterFlags.BorderColor) != 0)
			{
				string s = bx.GetString();
				// A comma marks an explicit color list; otherwise the string names the
				// ElementColor to take the color from, replacing the Axis default.
				if (s.IndexOf(',') != -1)
					BorderColor = ParseColor(s);
				else
					ColorSource = (SysaVo.ChartFX.Base.ElementColor) Enum.Parse(typeof(SysaVo.ChartFX.Base.ElementColor), s, true);
			}

			ImageBaseName = bx.GetString();
			MaskBaseName = bx.GetString();
			OuterBounds = ReadRectangle(bx);
			Padding = ReadRectangle(bx);
			MarginBounds = ReadRectangle(bx);
			Thickness = ReadRectangle(bx);
			ContentBounds = ReadRectangle(bx);
			Spacing = bx.GetInteger();
			TextBounds = ReadRectangle(bx);
			Gap = bx.GetInteger();
			ContentArea = ReadRectangle(bx);
			LabelArea = ReadRectangle(bx);
			Segments = ReadSegments(bx);
			InnerBounds = ReadRectangle(bx);

			// A zero count leaves Elements null.
			int count = bx.GetInteger();
			if (count != 0)
			{
				Elements = new AdornmentElementEntry[count];
				for (int i = 0; i < count; i ++)
				{
					Elements[i] = new AdornmentElementEntry(bx);
				}
			}
			
			if ((Flags & PainterFlags.GradientList) != 0)
			{
				GradientMode = (System.Drawing.Drawing2D.LinearGradientMode)ExtractEnum(bx , typeof(System.Drawing.Drawing2D.LinearGradientMode));
				GradientColor = (SysaVo.ChartFX.Base.ElementColor)ExtractEnum(bx, typeof(SysaVo.ChartFX.Base.ElementColor));
				GradientSegments = ReadSegments(bx);
			}

			// OnLoaded runs before CloseData so a subclass can still read from the open source.
			OnLoaded(bx);

			bx.CloseData();
		}
		#endregion
		protected virtual void OnLoaded(IBorderSource bx)
		{
		}

		/// <summary>
		/// Reads the flags of dataName and skips the type name when it is present. Returns 0 when
		/// the data can't be opened; configName is set to null in every case.
		/// </summary>
		public static	PainterFlags		ReadFlags(IBorderSource bx, string dataName, out string configName)
		{
			PainterFlags flags = (PainterFlags) 0;
			configName = null;

			if (bx.OpenData(dataName))
			{
				flags = (PainterFlags) ExtractEnum(bx, typeof(PainterFlags));
				if ((flags & PainterFlags.InternalRectObj) != 0)
					bx.GetString();

				bx.CloseData();
			}
			return flags;
		}
	}
}
