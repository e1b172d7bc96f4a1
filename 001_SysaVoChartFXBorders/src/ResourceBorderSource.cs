/*
 * Serves border assets from .resources data. Icons and images are looked up by name, ignoring
 * case. OpenData decodes a base64 string resource into a binary stream, which GetInteger and
 * GetString read in stored order until CloseData. Nested sources share the prefix of their parent.
 */
namespace SysaVo.ChartFX.Borders
{
	using System;
	using System.IO;
	using System.Text;
	using System.Globalization;
	using System.Resources;
	using System.Drawing;

	#region class ResourceBorderSource

	internal sealed class ResourceBorderSource : IBorderSource
	{
		internal const string ResourcePrefix = "Res.";
		private BinaryReader data;
		private ResourceManager manager;
		private ResourceSet resources;
		private byte[] datum;
		private string sPrefix;
		
		// constructors

		public ResourceBorderSource(string sPrefix, string sName)
		{
			this.sPrefix = sPrefix;
			// A null prefix opens a resource file by name; otherwise an embedded set named
			// namespace + "." + prefix + name is loaded for the invariant culture.
			if (sPrefix == null)
				resources = new ResourceSet(sName);
			else
			{
				manager = BorderHelper.CreateResourceManager(sPrefix + sName);
				resources = manager.GetResourceSet(CultureInfo.InvariantCulture, true, true);
			}
		}
		
		public Icon GetIcon(string sName)
		{
			return (Icon)resources.GetObject(sName, true);
		}
		
		public Image GetImage(string sName)
		{
			return (Image)resources.GetObject(sName, true);
		}

		public int GetInteger()
		{
			// Reads a 16-bit signed value, so every number in the stream occupies two bytes.
			return data.ReadInt16();
		}

		public string GetString()
		{
			return data.ReadString();
		}

		public bool OpenData(string sName)
		{
			string s = (string)resources.GetObject(sName, true);
			if (s == null)
				return false;
			// The decoded bytes are kept in datum and read through a read-only stream; a missing
			// resource makes OpenData return false and leaves the reader untouched.
			datum = Convert.FromBase64String(s);
			MemoryStream stream = new MemoryStream(datum, false);
			data = new BinaryReader(stream);
			return true;
		}

		public void CloseData()
		{
			if (data != null)
			{
				data.Close();
				data = null;
			}
		}

		public string GetNameMask(string sBase, string sFull, string sExtension, BorderNameFlags flags)
		{
			string s = Path.GetFileNameWithoutExtension(sFull);
			StringBuilder sb = new StringBuilder(128);
			string sDir = Path.GetDirectoryName(sBase);
			if (sDir != null && sDir.Length != 0)
			{
				sb.Append(sDir);
				sb.Append(Path.DirectorySeparatorChar);
			}
			sb.Append(s);
			// For example, sBase "Img\Set.bin", sFull "Frame01.png", a null extension and the
			// Numbered flag: "Img\Frame01", trimmed to "Img\Frame", then "Img\Frame{0:d2}.png".
			// Formatting that mask with 3 gives "Img\Frame03.png".
			if ((flags & BorderNameFlags.NoTrim) == 0 && s.EndsWith("01"))
				sb.Length -= 2;
			if ((flags & BorderNameFlags.Numbered) != 0)
				sb.Append("{0:d2}");
			sb.Append(sExtension == null ? Path.GetExtension(sFull) : sExtension);
			return sb.ToString();
		}

		public IBorderSource GetExtractor(string sFullName)
		{
			// return 'this' for empty extractors
			if (sFullName == ".")
				return this;

			if (manager == null)
				return null;

			string sNewPath = Path.GetDirectoryName(sFullName);
			// For example, "..\Gel\Gel.bin" has the directory "..\Gel", which becomes "Gel". The
			// new source then loads prefix + "Gel". File-based sources (no manager) cannot nest
			// and return null.
			if (sNewPath.StartsWith(@"..\"))
				sNewPath = sNewPath.Substring(3);

			return new ResourceBorderSource(sPrefix, sNewPath);
		}

		/// <summary>
		/// Fields are set to null after release, so a second call finds nothing left to close.
		/// </summary>
		public void Dispose()
		{
			CloseData();
			manager = null;
			if (resources != null)
			{
				resources.Dispose();
				resources = null;
			}
		}
	}

	#endregion
}
