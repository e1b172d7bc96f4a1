/*
 * Declares the value types that describe image borders: option and flag enums, inset and style
 * structs, and BorderCode, whose values pack a piece number together with placement bits.
 */
namespace SysaVo.ChartFX.Borders
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using SysaVo.ChartFX;
	using SysaVo.ChartFX.Base;

	#region enum BorderOption

	/// <summary>
	/// The values are distinct powers of two, so several options can be combined into one value.
	/// </summary>
	internal enum BorderOption
	{
		None = 0,
		Primary = 1,
		Secondary = 2,
		FillBack = 4,
		InternalRect = 8,
		NoBackground = 16,
	}

	#endregion

	#region enum BorderFlagSet

	/// <summary>
	/// Bit values come in pairs, one pair per axis: FromLeft and StretchWidth for width, FromTop
	/// and StretchHeight for height.
	/// </summary>
	internal enum BorderFlagSet
	{
		FromLeft = 0x0001,
		StretchWidth = 0x0002,
		FromTop = 0x0004,
		StretchHeight = 0x0008,
	}

	#endregion

	#region struct BorderInsets

	/// <summary>
	/// Four edge amounts, plus BorderFlagSet bits that are stored alongside them.
	/// </summary>
	internal struct BorderInsets
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;
		public BorderFlagSet Flags;
	}

	#endregion

	#region enum BorderCode

	/// <summary>
	/// Each composite code is a piece number in the low five bits (PieceMask 31) OR-ed with
	/// placement bits from 256 to 65536 (PlacementMask 130816). For example, OuterTopLeft 4353 =
	/// TopInfluence 4096 + LeftInfluence 256 + Piece1. OuterLeft 41218 = VerticalTile 32768 +
	/// MiddleInfluence 8192 + LeftInfluence 256 + Piece2. InnerTopLeft 69903 adds SafeMask 65536 to
	/// 4096 + 256 + Piece15.
	/// </summary>
	internal enum BorderCode
	{
		LeftInfluence		= 256,
		Center				= 512,
		RightInfluence		= 1024,
		HorizontalTile		= 2048,
		TopInfluence		= 4096,
		MiddleInfluence		= 8192,
		BottomInfluence		= 16384,
		VerticalTile		= 32768,
		SafeMask			= 65536,
		PlacementMask		= 130816,
		Piece1				= 1,
		Piece2				= 2,
		Piece3				= 3,
		Piece4				= 4,
		Piece5				= 5,
		Piece6				= 6,
		Piece7				= 7,
		Piece8				= 8,
		Piece9				= 9,
		Piece10				= 10,
		Piece11				= 11,
		Piece12				= 12,
		Piece13				= 13,
		Piece14				= 14,
		Piece15				= 15,
		Piece16				= 16,
		Piece17				= 17,
		Piece18				= 18,
		Piece19				= 19,
		Piece20				= 20,
		Piece21				= 21,
		Piece22				= 22,
		Piece23				= 23,
		Piece24				= 24,
		Piece25				= 25,
		Piece26				= 26,
		PieceMask			= 31,
		OuterTopLeft		= 4353,
		OuterLeft			= 41218,
		OuterBottomLeft		= 16643,
		OuterTop			= 6660,
		OuterBottom			= 18949,
		OuterTopRight		= 5126,
		OuterRight			= 41991,
		OuterBottomRight	= 17416,
		SeparatorHorzLeft	= 2057,
		SeparatorHorz		= 2058,
		SeparatorHorzRight	= 2059,
		SeparatorVertTop	= 32780,
		SeparatorVert		= 32781,
		SeparatorVertBottom	= 32782,
		InnerTopLeft		= 69903,
		InnerBottomLeft		= 82193,
		InnerTopRight		= 70676,
		InnerBottomRight	= 82966,
		InnerLeft			= 106768,
		InnerTop			= 72210,
		InnerBottom			= 84499,
		InnerRight			= 107541,
		ExtraTopLeft		= 4375,
		ExtraBottomLeft		= 16664,
		ExtraTopRight		= 5145,
		ExtraBottomRight	= 17434,
	}

	#endregion

	#region struct BorderStyle

	/// <summary>
	/// Holds one BorderCode for each of the four corners and four sides, plus options, two colors
	/// and four margins.
	/// </summary>
	internal struct BorderStyle
	{
		public int RowY;
		public int SourceY;
		public BorderCode TopLeftCode;
		public BorderCode TopCode;
		public BorderCode TopRightCode;
		public BorderCode BottomLeftCode;
		public BorderCode BottomCode;
		public BorderCode BottomRightCode;
		public BorderCode LeftCode;
		public BorderCode RightCode;
		public BorderOption Option;
		public Color PrimaryColor;
		public Color SecondaryColor;
		public bool IsVisible;
		public int LeftMargin;
		public int RightMargin;
		public int TopMargin;
		public int BottomMargin;
	}
	#endregion

	#region flags BorderNameFlags

	/// <summary>
	/// GetNameMask in ResourceBorderSource tests only Numbered and NoTrim, using bitwise AND.
	/// </summary>
	[Flags]
	internal enum BorderNameFlags
	{
		Numbered =		0x0001,		// appends a running index to the bitmap name to extract
		NoTrim =		0x0002,		// keeps a trailing '01' when building bitmap names
		Scaled =		0x0004,
		UseRelativePath =	0x0008,
	}
	#endregion
}
