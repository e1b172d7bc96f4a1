/*
 * Defines a source of border assets. It looks up icons and images by name, builds file name masks
 * and nested sources, and reads a data stream sequentially between OpenData and CloseData.
 */
namespace SysaVo.ChartFX.Borders
{
	using System.Drawing;

	
	internal interface IBorderSource : System.IDisposable
	{
		Icon GetIcon(string sName);
		Image GetImage(string sName);
		int GetInteger();
		string GetString();
		bool OpenData(string sName);
		void CloseData();
		string GetNameMask(string sBase, string sName, string sExtension, BorderNameFlags flags);
		IBorderSource GetExtractor(string sName);
	}
}
