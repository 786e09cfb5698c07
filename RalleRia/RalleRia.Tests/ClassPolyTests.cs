using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading;
using Xunit;

namespace RalleRia.Tests
{
    // The rows of stubs/filter_table.dat that the tests use (CWL,FWHM:F1:F2:F3:F1W:F2W:F4W):
    // 550.0 and 551.0 with FWHM 5 and 10, 550.5 with 10; 505.2, 561.8, 562.2 and 562.6 with 3.
    public class ClassPolyTests : IClassFixture<StandInDevice>, IDisposable
    {
        private readonly StandInDevice device;
        /// <summary>
        /// Every instance opened through Connect, so that Dispose can close its port even when an
        /// assertion fails partway through a test.
        /// </summary>
        private readonly List<ClassPoly> connected = new List<ClassPoly>();

        /// <summary>
        /// xUnit builds a new instance for each test, so this constructor runs before every test
        /// and clears the frames that earlier tests left in the shared fixture.
        /// </summary>
        public ClassPolyTests(StandInDevice device)
        {
            this.device = device;
            device.Clear();
        }

        // A port left open would take the device's replies from the next test.
        public void Dispose() => connected.ForEach(poly => poly.Disconnect());

        private ClassPoly Connect()
        {
            var poly = new ClassPoly();
            connected.Add(poly);
            // PolyConnect scans the serial ports and returns 0 once a device matches the table's
            // header.
            Assert.Equal(0, poly.PolyConnect(StandInDevice.Table));
            // After connecting, the device must report every configured axis ready before the test
            // sends any moves.
            WaitUntil(() => poly.GetDeviceStatus() == (int)Polymsg.MSG_DEVICE_READY);
            return poly;
        }

        private static void WaitUntil(Func<bool> done)
        {
            // Polls every 100 ms and fails the test after 20 s instead of hanging.
            DateTime until = DateTime.Now.AddSeconds(20);
            while (!done())
            {
                Assert.True(DateTime.Now < until, "timed out");
                Thread.Sleep(100);
            }
        }

        private static string TableWithHeader(string header)
        {
            // Reads the private WATCrypt instance from a new ClassPoly, so the header is encrypted
            // with the same key that ReadDataFile decrypts with. The file holds only the header
            // line, and that line is all Connection checks before it compares devices.
            var crypt = (WATCrypt)typeof(ClassPoly).GetField("m_crypt", BindingFlags.NonPublic | BindingFlags.Instance)
                .GetValue(new ClassPoly());
            string path = Path.GetTempFileName();
            File.WriteAllText(path, crypt.Encrypt(header) + "\n");
            return path;
        }

        [Fact]
        public void GetDllVerAndGetStringMsg()
        {
            var poly = new ClassPoly();
            Assert.Equal("V5.7", poly.GetDllVer());
            // Disconnect returns the close code even though no port was opened.
            Assert.Equal("Device closed.", poly.GetStringMsg(poly.Disconnect()));
        }

        [Fact]
        public void PolyConnectThenInformation()
        {
            var poly = Connect();
            string model = "", serial = "", range = "";
            Assert.Equal(0, poly.GetInforData(ref model, ref serial, ref range));
            // Model, serial and range are the replies to PARM 101, 100 and 102.
            Assert.Equal(new[] { "SIM-6", "RPW00001", "400-700" }, new[] { model, serial, range });
            // GetInforData splits "400-700" on '-' to get 400 and 700.
            Assert.Equal(400, poly.StartPoint_nm);
            Assert.Equal(700, poly.EndPoint_nm);
            Assert.True(poly.GetDeviceEnabled());
            Assert.Equal("/dev/ttyUSB0", poly.GetComPortNumber());
        }

        [Fact]
        public void DeviceResetThenStatusInitThenReady()
        {
            var poly = Connect();
            // DeviceReset sends RST without waiting for a reply and returns the init code after
            // its 3 s delay.
            Assert.Equal((int)Polymsg.MSG_DEVICE_INIT, poly.DeviceReset());
            Assert.True(device.Received("$,RST*"));
            Assert.Equal((int)Polymsg.MSG_DEVICE_INIT, poly.GetDeviceStatus());
            WaitUntil(() => poly.GetDeviceStatus() == (int)Polymsg.MSG_DEVICE_READY);
        }

        [Fact]
        public void SetWavelengthInBothFormsThenGetCurrentWavelength()
        {
            var poly = Connect();
            var events = new List<int>();
            poly.EventPolyUiUpdate += events.Add;
            // "550.0" with "10" matches the 550.0 row's FWHM-10 group, whose six positions become
            // the GOA frame.
            Assert.Equal(0, poly.SetWavelength("550.0", "10"));
            Assert.True(device.Received("$,GOA,1150,1250,1350,2,4,2"));
            Assert.Equal(0, poly.SetWavelength(551.0, 5.0));
            Assert.True(device.Received("$,GOA,1102,1202,1302,1,4,2"));
            // One MSG_SET_WAVE_OK per successful call, in order.
            Assert.Equal(new[] { (int)Polymsg.MSG_SET_WAVE_OK, (int)Polymsg.MSG_SET_WAVE_OK }, events);
            string sw = "", cw = "", lw = "", fwhm = "";
            Assert.Equal(0, poly.GetCurrentWavelength(ref sw, ref cw, ref lw, ref fwhm));
            // The second call wins: 551.0 ∓ 5/2 gives 548.5 and 553.5, and FWHM 5 is formatted
            // with no decimals.
            Assert.Equal(new[] { "548.5", "551.0", "553.5", "5" }, new[] { sw, cw, lw, fwhm });
        }

        [Fact]
        public void GoBlankPosition()
        {
            var poly = Connect();
            Assert.Equal(0, poly.GoBlankPosition());
            // The RPW serial prefix selects the 2048,2048,2048,9,9,4 blank position.
            Assert.True(device.Received("$,GOA,2048,2048,2048,9,9,4"));
        }

        [Fact]
        public void ScanWavelengthRunsToItsEnd()
        {
            var poly = Connect();
            // waveCnt = round((551 − 550) / 0.5) = 2, so the points 550.0, 550.5 and 551.0 are
            // each looked up with FWHM 10. The delay is 50 ms, and there is one pass.
            Assert.Equal(0, poly.ScanWavelength(550.0, 551.0, 10, 0.5, 0.05, 1));
            // TaskScanWave sets ScanRepeatCnt to 0 and ScanRunning to false only when it exits.
            WaitUntil(() => poly.ScanRepeatCnt == 0 && !poly.ScanRunning);
            Assert.True(device.Received("$,GOA,1150,1250,1350,2,4,2"));
            Assert.True(device.Received("$,GOA,1151,1251,1351,2,4,2"));
            Assert.True(device.Received("$,GOA,1152,1252,1352,2,4,2"));
        }

        [Fact]
        public void ScanWavelengthRamanRunsToItsEnd()
        {
            var poly = Connect();
            // waveCnt = (1020 − 1000) / 10 = 2, so the shifts are 1000, 1010 and 1020 cm⁻¹. At 532
            // nm these convert to 561.8, 562.2 and 562.6 nm, each about 3 nm wide.
            Assert.Equal(0, poly.ScanWavelengthRaman(532, 1000, 1020, 100, 10, 0.05, 1));
            WaitUntil(() => poly.ScanRepeatCnt == 0 && !poly.ScanRunning);
            Assert.True(device.Received("$,GOA,1123,1133,1143,3,6,3"));
            Assert.True(device.Received("$,GOA,1124,1134,1144,3,6,3"));
            Assert.True(device.Received("$,GOA,1125,1135,1145,3,6,3"));
        }

        [Fact]
        public void GetDeviceListNamesTheStandIn()
        {
            string list = "";
            Assert.Equal(0, new ClassPoly().GetDeviceList(ref list));
            // Each listed device adds "port,model,serial,range:", and other ports may add entries
            // too.
            Assert.Contains("/dev/ttyUSB0,SIM-6,RPW00001,400-700:", list);
        }

        [Fact]
        public void RamanStokesAndAntiStokesThenGetCurrentRaman()
        {
            var poly = Connect();
            string model = "", serial = "", range = "";
            // This sets StartPoint_nm and EndPoint_nm (400, 700), which the Raman conversions use
            // for the start and end points.
            poly.GetInforData(ref model, ref serial, ref range);
            int center = 0, bandwidth = 0, start = 0, end = 0, left = 0, right = 0;

            Assert.Equal(0, poly.SetRamanStokes(532, 1000, 100));
            Assert.True(device.Received("$,GOA,1123,1133,1143,3,6,3"));
            poly.GetCurrentRaman(ref center, ref bandwidth, ref start, ref end, ref left, ref right);
            // 1e7/532 − 1e7/561.8 ≈ 997. The start point is 0 because 532 is not below 400. The
            // end point is 18796.99 − 1e7/700 ≈ 4511.
            Assert.Equal(new[] { 997, 95, 0, 4511, 949, 1044 }, new[] { center, bandwidth, start, end, left, right });

            Assert.Equal(0, poly.SetAntiRamanStokes(532, 1000, 100));
            // 1000 cm⁻¹ above 532 nm gives 505.13 nm. That rounds to the odd tenth 505.1 and moves
            // up to 505.2.
            Assert.True(device.Received("$,GOA,1021,1031,1041,2,5,1"));
            poly.GetCurrentRaman(ref center, ref bandwidth, ref start, ref end, ref left, ref right);
            // The end point is 1e7/400 − 18796.99 ≈ 6203. Left exceeds right because the
            // anti-Stokes side reverses the order.
            Assert.Equal(new[] { 997, 118, 0, 6203, 1056, 939 }, new[] { center, bandwidth, start, end, left, right });
        }

        [Fact]
        public void DimmingControlThenGetDimmingVal()
        {
            var poly = Connect();
            Assert.Equal(0, poly.DimmingControl(40));
            // GetDimmingVal returns 0 on a timeout, so 40 shows the GET_DIM reply was parsed.
            Assert.Equal(40, poly.GetDimmingVal());
        }

        [Fact]
        public void SetMovingWavelengthContOffsetsTheLookup()
        {
            var poly = Connect();
            Assert.Equal(0, poly.SetMovingWavelengthCont(0.5));
            Assert.Equal(0, poly.SetWavelength("550.0", "10"));
            // The 0.5 nm offset turns the lookup into 550.5, whose FWHM-10 row is sent.
            Assert.True(device.Received("$,GOA,1151,1251,1351,2,4,2"));
            string sw = "", cw = "", lw = "", fwhm = "";
            poly.GetCurrentWavelength(ref sw, ref cw, ref lw, ref fwhm);
            // The reported wavelength omits the offset.
            Assert.Equal("550.0", cw);
            // 561.7 + 0.1 is 561.8000000000001 in binary floating point.
            Assert.Equal(0, poly.SetMovingWavelengthCont(0.1));
            // SetWave rounds the sum to 561.8, which matches the FWHM-3 row that the Stokes test
            // also uses.
            Assert.Equal(0, poly.SetWavelength("561.7", "3"));
            Assert.True(device.Received("$,GOA,1123,1133,1143,3,6,3"));
        }

        [Fact]
        public void DisconnectThenCallsFindNoDevice()
        {
            var poly = Connect();
            Assert.Equal((int)Polymsg.MSG_DEVICE_CLOSE_PORT, poly.Disconnect());
            Assert.False(poly.GetDeviceEnabled());
            Assert.Equal((int)Polymsg.ERR_DEVICE_NOTCONNECTED, poly.SetWavelength("550.0", "10"));
            Assert.Equal((int)Polymsg.ERR_DEVICE_NOTCONNECTED, poly.DimmingControl(40));
            // Every call checks sPort.IsOpen first, so after closing they all return not-connected
            // without sending anything.
            Assert.Equal((int)Polymsg.ERR_DEVICE_NOTCONNECTED, poly.GetDeviceStatus());
        }

        [Fact]
        public void PolyConnectWithoutTable()
        {
            // PolyConnect retries all 10 times with 1 s pauses before returning this code, so the
            // test takes about 9 s.
            Assert.Equal((int)Polymsg.ERR_DEVICE_FILE_NOT_FOUND, new ClassPoly().PolyConnect(Path.Combine(StandInDevice.Stubs, "none.dat")));
        }

        [Theory]
        [InlineData("SIM-6 RPW99999 400-700", -7)]
        [InlineData("OTHER RPW00001 400-700", -6)]
        [InlineData("SIM-6 RPW00001 500-600", -8)]
        public void PolyConnectToAnotherDevice(string header, int expected)
        {
            // The device answers RPW00001, SIM-6 and 400-700. The serial and range must start with
            // the header's values and the model must contain it, which gives −7, −6 and −8 here.
            Assert.Equal(expected, new ClassPoly().PolyConnect(TableWithHeader(header)));
        }

        [Fact]
        public void ValuesOutsideTheTableAndTheDimmingRange()
        {
            var poly = Connect();
            Assert.Equal((int)Polymsg.ERR_NOT_FOUND_WAVE, poly.SetWavelength("600.0", "10"));
            // msgRaman is false, so the message shows the requested CWL and FWHM.
            Assert.Equal("ERRDV21 : Out of range. CWL:600.0 , FWHM:10", poly.GetStringMsg((int)Polymsg.ERR_NOT_FOUND_WAVE));
            // Rejected before any frame is sent, because only values up to 100 are accepted.
            Assert.Equal((int)Polymsg.ERR_SET_DIMMING_VAL_ERROR, poly.DimmingControl(101));
        }
    }
}
