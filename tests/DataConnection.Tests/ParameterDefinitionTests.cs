using Xunit;

namespace DATACONNECTION.Tests
{
    public class ParameterDefinitionTests
    {
        [Fact]
        public void NumberWithBaseAndSignsConvertsBothWays()
        {
            ParameterDefinition arc = new ParameterDefinition("ARCPOWER|Arc Power||REL|ALL_MODE|ALL_MODE|MODE_DEFAULT:0,Std,-,+||MODE_DEFAULT:0|bit|-50|1|50|1");
            Assert.Equal("-1.5", arc.ReplaceValueToText("-15"));
            Assert.Equal("Std", arc.ReplaceValueToText("0"));
            Assert.Equal("+2.0", arc.ReplaceValueToText("20"));
            Assert.Equal("-15", arc.ReplaceTextToValue("-1.5", "MODE_DEFAULT"));
            Assert.Equal("0", arc.ReplaceTextToValue("Std", "MODE_DEFAULT"));
        }

        [Fact]
        public void EnumAndDateConvert()
        {
            ParameterDefinition list = new ParameterDefinition("CLEAVE|Cleave||ENUM|ALL_MODE|ALL_MODE|MODE_DEFAULT:OFF,ON|MODE_DEFAULT:オフ,オン|MODE_DEFAULT:0");
            Assert.Equal("ON", list.ReplaceValueToText("1"));
            Assert.Equal("0", list.ReplaceTextToValue("OFF", null));
            Assert.Equal("ON", list.ReplaceTextToCommand("ON", null));

            ParameterDefinition date = new ParameterDefinition("DATE|Date||DATE|ALL_MODE|ALL_MODE|||MODE_DEFAULT:20200101||20000101|1|20991231|0");
            Assert.Equal("2021/03/04", date.ReplaceValueToText("20210304"));
            Assert.Equal("20210304", date.ReplaceTextToCommand("2021/03/04", null));
        }
    }
}
