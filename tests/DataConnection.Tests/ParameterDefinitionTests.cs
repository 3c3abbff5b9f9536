/*
 * Tests ParameterDefinition's conversions between stored values, display text and splicer commands
 * for signed scaled numbers, enums, dates and sleeve codes, then a ParameterCollection that asks a
 * simulated splicer for initial values. Definitions come from pipe-separated strings or XML
 * elements. The last test sets up a real XML group, plugs in a splicer whose data holds extra
 * initial values, and checks they replace the XML default.
 */
using System.Linq;
using System.Xml;
using Xunit;

namespace DATACONNECTION.Tests
{
    public class ParameterDefinitionTests
    {
        [Fact]
        public void NumberWithBaseAndSignsConvertsBothWays()
        {
            // The trailing fields match the XML's Minimum, Increment, Maximum and DecimalPoint;
            // with one decimal, value -15 shows as -1.5 and 20 as +2.0.
            ParameterDefinition arc = new ParameterDefinition("ARCPOWER|Arc Power||REL|ALL_MODE|ALL_MODE|MODE_DEFAULT:0,Std,-,+||MODE_DEFAULT:0|bit|-50|1|50|1");
            Assert.Equal("-1.5", arc.ReplaceValueToText("-15"));
            Assert.Equal("Std", arc.ReplaceValueToText("0"));
            Assert.Equal("+2.0", arc.ReplaceValueToText("20"));
            Assert.Equal("-15", arc.ReplaceTextToValue("-1.5", "MODE_DEFAULT"));
            // Zero is shown by its label Std rather than 0.0, and Std converts back to 0.
            Assert.Equal("0", arc.ReplaceTextToValue("Std", "MODE_DEFAULT"));
            // A value without its sign is read as positive; a whole number is scaled.
            Assert.Equal("20", arc.ReplaceTextToValue("2.0", "MODE_DEFAULT"));
            // Command text always carries the sign, unlike the stored value 20.
            Assert.Equal("+2.0", arc.ReplaceTextToCommand("2.0", "MODE_DEFAULT"));
            Assert.Equal("20", arc.ReplaceTextToValue("+2", "MODE_DEFAULT"));
        }

        [Fact]
        public void EnumAndDateConvert()
        {
            ParameterDefinition list = new ParameterDefinition("CLEAVE|Cleave||ENUM|ALL_MODE|ALL_MODE|MODE_DEFAULT:OFF,ON|MODE_DEFAULT:オフ,オン|MODE_DEFAULT:0");
            Assert.Equal("ON", list.ReplaceValueToText("1"));
            Assert.Equal("0", list.ReplaceTextToValue("OFF", null));
            Assert.Equal("ON", list.ReplaceTextToCommand("ON", null));
            // An initial value the list lacks leaves the default.
            list.UpdateIntialValue("SM", "MAYBE");
            Assert.Equal("OFF", list.GetInitial("SM"));

            // Stored and command form is yyyymmdd; the text form inserts slashes.
            ParameterDefinition date = new ParameterDefinition("DATE|Date||DATE|ALL_MODE|ALL_MODE|||MODE_DEFAULT:20200101||20000101|1|20991231|0");
            Assert.Equal("2021/03/04", date.ReplaceValueToText("20210304"));
            Assert.Equal("20210304", date.ReplaceTextToCommand("2021/03/04", null));
        }

        [Fact]
        public void SleeveCodesConvertBothWaysHoweverTheDefinitionIsMade()
        {
            XmlDocument xml = new XmlDocument();
            xml.LoadXml("<Parameter><Name>Sleeve Type</Name><NameJp></NameJp><Type>ENUM</Type></Parameter>");
            ParameterDefinition read = new ParameterDefinition("SLEEVETYPE", xml.DocumentElement);
            // A definition read from XML, its clone and one parsed from a string must all give the
            // same nine sleeves and the same mappings.
            foreach (ParameterDefinition sleeve in new[] { read, read.Clone(), new ParameterDefinition("SLEEVETYPE|Sleeve Type||ENUM") })
            {
                Assert.Equal(9, sleeve.GetValueListEnglish(null).Length);
                Assert.Equal("15mmS", sleeve.ReplaceCommandToText("15MMB", null));
                // Each mm size maps to its own command suffix, so text alone picks the code.
                Assert.Equal(new[] { "60MM", "40MMR", "15MMB", "20MMC", "28MMF", "45MMF" },
                    new[] { "60mmS", "40mmR", "15mmS", "20mmS", "28mmS", "45mmS" }.Select(text => sleeve.ReplaceTextToCommand(text, null)));
                Assert.Equal("15MMB", sleeve.ReplaceTextToCommand_("15mmS", null));
            }
        }

        [Fact]
        public void AFiberTypeOfTwoDigitsAsksItsInitialValues()
        {
            Assert.NotNull(TestHost.Main);
            XmlDocument xml = new XmlDocument();
            xml.LoadXml("<ParameterGroup><Parameter Index='0' Identifier='FIBERTYPE'><Type>ENUM</Type><ValueList Mode='MODE_DEFAULT'>BLANK,SM12</ValueList></Parameter>"
                + "<Parameter Index='1' Identifier='ARCTIME'><Type>ABS</Type><InitialValue Mode='MODE_DEFAULT'>2000</InitialValue>"
                + "<Minimum>0</Minimum><Increment>1</Increment><Maximum>9000</Maximum><DecimalPoint>0</DecimalPoint></Parameter></ParameterGroup>");
            ParameterCollection spl = new ParameterCollection("12S", FsmCommand.COMMANDS_SPLICE);
            spl.ParseXML(xml.DocumentElement);
            // The added line gives the SM type with 12 fibers an arc time of 2700, replacing the
            // XML's 2000.
            SettingTests.Plug("sm12.txt", SettingTests.S12 + "SPLINITIAL-SM-12|ARCTIME=2700\n");
            try
            {
                // False here, with the splicer answering every request.
                Assert.False(spl.UpdateInitialValue());
                Assert.Equal("2700", spl[1].definition.GetInitial("SM12"));
            }
            finally
            {
                // Unplugged in finally so later tests start with no splicer attached.
                SettingTests.Unplug();
            }
        }
    }
}
