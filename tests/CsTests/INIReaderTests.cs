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
                "<Dev3><name type=\"text\">Reactor3</name><empty></empty><port>COM4</port></Dev3>" +
                "</DEVICE_TABLE>");
            try
            {
                var reader = new INIReader();
                Assert.Equal("COM3", reader.GetXMLSection("Dev1", "port", file));
                Assert.Equal("2", reader.GetXMLSection("SYSCONFIG", "logoption", file));
                Assert.Equal("", reader.GetXMLSection("Dev2", "port", file));
                // Items written as elements: one with an attribute, one after closed siblings, one empty.
                Assert.Equal("Reactor3", reader.GetXMLSection("Dev3", "name", file));
                Assert.Equal("COM4", reader.GetXMLSection("Dev3", "port", file));
                Assert.Equal("", reader.GetXMLSection("Dev3", "empty", file));
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
