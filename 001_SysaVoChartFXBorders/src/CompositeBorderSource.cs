/*
 * Chains several IBorderSource objects so that they act as one. BorderHelper.ResolveSource builds
 * one when a name starts with ';'. Icon and image lookups search each source in turn. Data
 * reading, name masks and nested extractors use only the first source added.
 */
namespace SysaVo.ChartFX.Borders
{
	using System.Text;
	using System.Resources;
	using System.Drawing;
	using System.Collections;

	#region class CompositeBorderSource

	internal sealed class CompositeBorderSource : IBorderSource
	{
		/// <summary>
		/// Holds IBorderSource items in the order AddSource received them; that order sets lookup
		/// priority.
		/// </summary>
		private ArrayList sources;
		
		// constructors

		public CompositeBorderSource()
		{
			sources = new ArrayList();
		}

		internal void AddSource(IBorderSource extractor)
		{
			sources.Add(extractor);
		}

		public Icon GetIcon(string sName)
		{
			Icon icon;
			// First match wins: a source that returns null for the name passes the lookup to the
			// next one. If no source has it, the result is null.
			foreach (IBorderSource source in sources)
			{
				icon = source.GetIcon(sName);
				if (icon != null)
					return icon;
			}
			return null;
		}
		
		public Image GetImage(string sName)
		{
			Image image;
			foreach (IBorderSource source in sources)
			{
				image = source.GetImage(sName);
				if (image != null)
					return image;
			}
			return null;
		}

		/// <summary>
		/// At least one source must be added before this call; with an empty list the index throws.
		/// OpenData, the reads and CloseData all go to this same first source, so its stream
		/// position stays consistent.
		/// </summary>
		public int GetInteger()
		{
			return ((IBorderSource)sources[0]).GetInteger();
		}

		public string GetString()
		{
			return ((IBorderSource)sources[0]).GetString();
		}

		public bool OpenData(string sName)
		{
			return ((IBorderSource)sources[0]).OpenData(sName);
		}

		public void CloseData()
		{
			((IBorderSource)sources[0]).CloseData();
		}

		public string GetNameMask(string sBase, string sFull, string sExtension, BorderNameFlags flags)
		{
			return ((IBorderSource)sources[0]).GetNameMask(sBase, sFull, sExtension, flags);
		}

		public IBorderSource GetExtractor(string sFullName)
		{
			return ((IBorderSource)sources[0]).GetExtractor(sFullName);
		}

		/// <summary>
		/// Disposes every source in the chain, so the composite owns all the sources it was given.
		/// </summary>
		public void Dispose()
		{
			foreach (IBorderSource source in sources)
				source.Dispose();
		}
	}
	#endregion
}
