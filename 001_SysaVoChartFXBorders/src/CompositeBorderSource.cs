namespace SysaVo.ChartFX.Borders
{
	using System.Text;
	using System.Resources;
	using System.Drawing;
	using System.Collections;

	#region class CompositeBorderSource

	internal sealed class CompositeBorderSource : IBorderSource
	{
		private ArrayList classes;
		
		// constructors

		public CompositeBorderSource()
		{
			classes = new ArrayList();
		}

		internal void AddSource(IBorderSource extractor)
		{
			classes.Add(extractor);
		}

		public Icon GetIcon(string sName)
		{
			Icon icon;
			foreach (IBorderSource border in classes)
			{
				icon = border.GetIcon(sName);
				if (icon != null)
					return icon;
			}
			return null;
		}
		
		public Image GetImage(string sName)
		{
			Image image;
			foreach (IBorderSource border in classes)
			{
				image = border.GetImage(sName);
				if (image != null)
					return image;
			}
			return null;
		}

		public int GetInteger()
		{
			return ((IBorderSource)classes[0]).GetInteger();
		}

		public string GetString()
		{
			return ((IBorderSource)classes[0]).GetString();
		}

		public bool OpenData(string sName)
		{
			return ((IBorderSource)classes[0]).OpenData(sName);
		}

		public void CloseData()
		{
			((IBorderSource)classes[0]).CloseData();
		}

		public string GetNameMask(string sBase, string sFull, string sExtension, BorderNameFlags flags)
		{
			return ((IBorderSource)classes[0]).GetNameMask(sBase, sFull, sExtension, flags);
		}

		public IBorderSource GetExtractor(string sFullName)
		{
			return ((IBorderSource)classes[0]).GetExtractor(sFullName);
		}

		public void Dispose()
		{
			foreach (IBorderSource border in classes)
				border.Dispose();
		}
	}
	#endregion
}
