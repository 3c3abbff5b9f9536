using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>
    /// The simulated splicer (stubs/Fsm12) plugged in and out under FormMain: the plug file's
    /// presence means plugged in, and a path in it names the splicer's data.
    /// </summary>
    public class SplicerConnectionTests
    {
        private static string Status(FormMain main)
        {
            return main.Controls.OfType<StatusStrip>().First().Items[0].Text;
        }

        private static void Unplug(FormMain main)
        {
            File.Delete("splicer.plugged");
            Assert.True(TestHost.WaitFor(() => Status(main) == FsmText.LABEL_DESCONNECT));
        }

        [Fact]
        public void ASplicerConnectsWithItsInformationAndANewerOneRefreshesTheDefinition()
        {
            FormMain main = TestHost.Main;
            byte[] definition = File.ReadAllBytes(XMLTag.FILE_NAME);
            // Definitions of V9.00, a splicer of V10.00: newer, part by part.
            XmlDocument older = new XmlDocument();
            older.Load(XMLTag.FILE_NAME);
            older.DocumentElement.SetAttribute("VersionS", "V9.00");
            older.Save(XMLTag.FILE_NAME);
            FsmParam.DefineAllParametersFromFile();
            File.WriteAllText("newer.txt", "INF|MODELNAME=12S|FIRMVER=V10.00|SERNUM=S77|LICENSEDAREA=WORLD\nSPLINITIAL-SM|ARCTIME=2300\n");
            File.WriteAllText("splicer.plugged", Path.GetFullPath("newer.txt"));
            try
            {
                Assert.True(TestHost.WaitFor(() => Status(main) == FsmText.LABEL_GETTING_INFORMATION));
                Assert.True(TestHost.WaitFor(() => FsmUSBComm.isReady));
                Assert.Equal("CONNECTED      ---   Model: 12S   Version: V10.00   Serial No.: S77   ---", TestHost.Ui(() => Status(main)));
                // While another call waits on the splicer, a send that gets no answer in time fails.
                System.Threading.Thread waiting = new System.Threading.Thread(() => FsmUSBComm.UsbServer.ReceiveText(1000));
                waiting.Start();
                System.Threading.Thread.Sleep(200);
                Assert.True(FsmUSBComm.SendTextAndBinaryAndReceiveResponse("?SETCONFIGFLUID", new byte[1024], 100));
                waiting.Join();
                XmlDocument written = new XmlDocument();
                written.Load(XMLTag.FILE_NAME);
                Assert.Equal("V10.00", written.DocumentElement.GetAttribute("VersionS"));
                Assert.Equal("2300", written.SelectSingleNode("//ParameterGroup[@Model='12S'][@Identifier='SPL']/Parameter[@Identifier='ARCTIME']/InitialValue[@Mode='SM']").InnerText);

                Unplug(main);
                Assert.False(FsmUSBComm.isReady);
                Assert.Equal("", FsmParam.modelName);
            }
            finally
            {
                File.Delete("splicer.plugged");
                File.WriteAllBytes(XMLTag.FILE_NAME, definition);
                FsmParam.DefineAllParametersFromFile();
            }
        }

        [Fact]
        public void ASplicerThatRefusesItsInformationEndsInTheConnectionError()
        {
            FormMain main = TestHost.Main;
            // Without SERNUM and LICENSEDAREA the splicer answers =INF with NAK.
            File.WriteAllText("refusing.txt", "INF|MODELNAME=12S|FIRMVER=V1.00\n");
            File.WriteAllText("splicer.plugged", Path.GetFullPath("refusing.txt"));
            Assert.True(TestHost.WaitFor(() => Status(main) == FsmText.LABEL_GETTING_INFORMATION));
            // The 31 tries come a second apart; here 20 ms.
            Timer retry = (Timer)typeof(FormMain).GetField("attachTimer_", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(main);
            TestHost.Ui(() => retry.Interval = 20);
            Assert.True(TestHost.WaitFor(() => Status(main) == FsmText.LABEL_ERROR_CONNECTION));
            Assert.False(FsmUSBComm.isReady);
            Unplug(main);
        }
    }
}
