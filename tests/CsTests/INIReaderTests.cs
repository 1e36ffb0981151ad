using System.IO;
using INIXMLReader;
using Xunit;

namespace CsTests
{
    public class INIReaderTests
    {
        [Fact]
        public void GetXMLSectionReturnsTheItemOfTheNamedSection()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file,
                "<DEVICE_TABLE>" +
                "<SYSCONFIG><item key=\"logoption\" value=\"2\"/></SYSCONFIG>" +
                "<Dev1><item key=\"name\" value=\"Reactor1\"/><item key=\"port\" value=\"COM3\"/></Dev1>" +
                "</DEVICE_TABLE>");
            try
            {
                var reader = new INIReader();
                Assert.Equal("COM3", reader.GetXMLSection("Dev1", "port", file));
                Assert.Equal("2", reader.GetXMLSection("SYSCONFIG", "logoption", file));
                Assert.Equal("", reader.GetXMLSection("Dev2", "port", file));
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
