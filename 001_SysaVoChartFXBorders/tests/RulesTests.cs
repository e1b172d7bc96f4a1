using System.Drawing;
using Xunit;

namespace SysaVo.ChartFX.Borders.Tests
{
	public class RulesTests
	{
		[Fact]
		public void ParseColorReadsRgbArgbAndRejectsOtherLists()
		{
			Assert.Equal(Color.FromArgb(0, 10, 20, 30), BorderBase.ParseColor("10,20,30"));
			Assert.Equal(Color.FromArgb(128, 10, 20, 30), BorderBase.ParseColor("128,10,20,30"));
			Assert.Equal(Color.Transparent, BorderBase.ParseColor(""));
			Assert.Equal(Color.Empty, BorderBase.ParseColor("1,2"));
		}
	}
}
