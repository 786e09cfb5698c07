/*
 * Drives a serially connected wavelength device. It finds the device's port by matching version
 * and parameter replies against the header of a wavelength table file. It then turns wavelength,
 * Raman and scan requests into axis positions looked up in that table and sends them as one move
 * command. Every command goes out framed by STX and CR through WriteCommand or WriteCommandAll,
 * which poll a pending-reply counter that the DataReceived handler lowers as ProtocolPoly parses
 * each CR-terminated reply. The poly2 struct is the shared state: table rows, lookup targets, last
 * set values, the requested values that GetStringMsg reports, and the busy flag that commands set
 * and replies, timeouts and some status paths clear. PolyConnect must succeed first, since it
 * loads the table, picks the axis layout from the serial prefix and leaves the matching port open;
 * scans then run their points on a separate thread.
 */
using System;
using System.IO.Ports;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.Globalization;

namespace RalleRia
{
    /// <summary>
    /// The fixed Guid identifies this class to COM clients, so changing it breaks any client
    /// registered against it.
    /// </summary>
    [Guid("508BCEB9-755C-4521-899D-FE61C540DB8F")]
    public class ClassPoly : CPoly
    {
        /// <summary>
        /// Handlers receive a Polymsg code. The wavelength and Raman set methods raise the event
        /// after each attempt, with MSG_SET_WAVE_OK on success or the failing code otherwise.
        /// During a scan it is raised on the scan thread, so a WinForms handler has to marshal to
        /// the UI thread itself.
        /// </summary>
        public delegate void PolyUiEventHandler(int m);
        public event PolyUiEventHandler EventPolyUiUpdate;

        /// <summary>
        /// This one SerialPort instance is reused for every port tried during a search, so opening
        /// a new port always closes whatever it was connected to before.
        /// </summary>
        private SerialPort sPort = new SerialPort();
        /// <summary>
        /// Holds all device state shared between the public calls, the reply handler and the scan
        /// threads. target* fields come from the last table lookup, Current* fields from the last
        /// accepted set, and command* fields hold what the caller asked for, which is what the
        /// messages show.
        /// </summary>
        public struct structPoly
        {
            public bool bSetWaveOK;
            public string AppPath;
            public string ModelName;
            public string FirmwareVersion;
            public string SerialNumber;
            public string WaveRange;
            public double CurrentCWL;        // 설정된 파장
            public double CurrentFWHM;       // 설정된 파장의 스펙엄FWHM
            public double CurrentSW;         // 설정된 파장 Staring Wavelength
            public double CurrentLW;         // 설정된 파장 Leading Wavelength
            public double targetCWL;
            public double targetFWHM;
            public double targetSW;         // Staring Wavelength
            public double targetLW;         // Leading Wavelength
            /// <summary>
            /// Axis step targets filled by FindWave. Axes that the device type does not have are
            /// set to 0, and GoPosAll still sends all six of them.
            /// </summary>
            public int targetPosF1;
            public int targetPosF2;
            public int targetPosF3;
            public int targetPosFW1;
            public int targetPosFW2;
            public int targetPosFW4;
            public int PosF1;
            public int PosF2;
            public int PosF3;
            public int PosFW1;
            public int PosFW2;
            public int PosFW4;
            /// <summary>
            /// Holds the decrypted table file. Row 0 is the header (model, serial prefix, wave
            /// range) and rows from 1 on are wavelength entries searched by FindWave.
            /// </summary>
            public string[] waveData;
            /// <summary>
            /// Set by every command send and cleared by POS, GD or NG replies, by a timeout, by
            /// GetDeviceStatus reporting ready, and by GetStringMsg for some codes; replies to VER,
            /// PARM, STA and GET_DIM leave it set.
            /// </summary>
            public bool busy;
            public int CurrentRamanCenter;          // 설정된 라만 Center
            public int CurrentRamanBandwidth;       // 설정된 라만 Bandwidth
            public int CurrentRamanStartPoint;      // 설정된 라만 Starting Point
            public int CurrentRamanEndPoint;        // 설정된 라만 Ending Point
            public int CurrentRamanBandwidthLeft;   // 설정된 라만 Bandwidth Left
            public int CurrentRamanBandwidthRight;  // 설정된 라만 Bandwidth Right
            /// <summary>
            /// Despite the name, the Raman conversions store here the emission center in nm (1e7
            /// divided by a wavenumber), and SetRamanStokes passes it to SetWave as the CWL.
            /// </summary>
            public double calibrated_Center_Raman_shift;
            /// <summary>
            /// Width in nm between the two band edges computed from the requested Raman bandwidth;
            /// it becomes the FWHM for the table lookup.
            /// </summary>
            public double possible_bandwidth;
            public bool msgRaman;
            /// <summary>
            /// The command* values only feed the texts built by GetStringMsg. They keep the
            /// caller's request, not the offset wavelength actually looked up.
            /// </summary>
            public double commandWavelength;
            public int commandCenterRaman;
            public int commandBandwidth;
            public double commandFWHM;
            /// <summary>
            /// An offset in nm added to each wavelength before the table lookup; it is set only
            /// through SetMovingWavelengthCont.
            /// </summary>
            public double movingWave;
            public string DllVersion;
            public int dimmingVal;
        }
        /// <summary>
        /// Used to split both device replies and the table header, so a space, comma or CR all
        /// separate tokens.
        /// </summary>
        private char[] delimiterChars = { ' ', ',', '\r' };
        private string iniModelName = "";
        private string iniSerialNumber = "";
        private string iniWaveRange = "";

        /// <summary>
        /// strRcvData collects bytes across DataReceived events until a CR completes a frame.
        /// ElapsedTime holds the milliseconds from the last send to the last completed frame or
        /// timeout.
        /// </summary>
        private string strRcvData, ElapsedTime;
        /// <summary>
        /// checkRcv is the number of replies still awaited by the current command; the reply
        /// handler decrements it and the senders poll it for 0. checkRcvGDCnt counts GD replies
        /// during a move.
        /// </summary>
        private int checkRcv, checkRcvGDCnt;
        private int CommandPosF1;
        private int CommandPosF2;
        private int CommandPosF3;
        private int CommandPosFW1;
        private int CommandPosFW2;
        private int CommandPosFW4;

        private Stopwatch Stopwatch1;
        private string codeName;
        private structPoly poly2;
        private bool polyEnabled;
        private int ScanWaveRaman;
        private int ScanCenterRaman;
        private int ScanBandwidthRaman;
        private double ScanStart;
        private double ScanEnd;
        private double ScanFwhm;
        private double ScanStep;
        private double ScanDelay;
        public ulong ScanRepeatCnt;
        private Thread ScanWaveThread;
        public bool bScanWaveEnable;
        private bool polyDllStatus;
        public double StartPoint_nm;
        public double EndPoint_nm;
        /// <summary>
        /// ReadDataFile passes every line of the table file through this object's Decrypt before
        /// any parsing.
        /// </summary>
        private readonly WATCrypt m_crypt = new WATCrypt("RaRiTbl1");

        /// <summary>
        /// These six-element arrays are indexed by axis number minus one. polyDeviceAxisSetting
        /// marks present axes with a nonzero value and stays all zero until polyAxisSetting runs.
        /// </summary>
        private int[] polyDeviceAxisSetting = new int[6];
        private int[] polyDeviceStatus = new int[6];
        private byte[] inposVal = new byte[6];
        private int[] curPos = new int[6];
        private int[] servoError = new int[6];
        private int[] sensorError = new int[6];
        private string strSTX = "\x02";

        /// <summary>
        /// Bit masks for the status word in POS and STA replies; the low three bits (MASK_sys_sta)
        /// hold a Poly2_sta state.
        /// </summary>
        public const ushort MASK_sys_sta = 0x7;
        public const ushort MASK_uart_rcv_on = 0x8;
        public const ushort MASK_servo_org_en = 0x10;
        public const ushort MASK_servo_en = 0x20;
        public const ushort MASK_servo_running = 0x40;
        public const ushort MASK_servo_inpos = 0x80;
        public const ushort MASK_servo_error = 0x100;
        public const ushort MASK_sensor_error = 0x200;
        /// <summary>
        /// 1e7 converts between a wavelength in nm and a wavenumber in cm⁻¹ in both directions (1e7
        /// / 532 nm ≈ 18797 cm⁻¹).
        /// </summary>
        private const double c107 = 1e7;
        /// <summary>
        /// This is a count of polling steps, each lasting at least 1 ms through Delay_ms, so real
        /// waits can run longer than 2000 ms.
        /// </summary>
        private static int COMMAND_TIME_OUT = 2000;

        // variable polyDeviceStatus value for poly2 device's status 
        private enum Poly2_sta
        {
            /// <summary>
            /// GetDeviceStatus counts only status_ready as OK, returns early for running, init and
            /// the four error states, and treats status_setup as neither, which leads to
            /// ERR_COMM_CONN_LOST.
            /// </summary>
            status_ready=0,         //대기상태
            status_init=1,          // 초기화상태
            status_setup=2,         // Servo Ready 상태 (원점 복귀 미실행 )            
            status_error=3,         // Motor가 모션 에러(Trapez Generator Error) 발생 상태          
            status_error_angle_sensor = 4,
            status_error_TMC5130 = 5,
            status_error_eeprom = 6,
            status_running = 7,
        }

        // 폴리 함수에서 서브 함수들의 동작 상태 확인 변수
        private const short Poly_Index_fwhm = 0;
        private const short Poly_Index_f1 = 1;
        private const short Poly_Index_f2 = 2;
        private const short Poly_Index_f3 = 3;
        private const short Poly_Index_f1w = 4;
        private const short Poly_Index_f2w = 5;
        private const short Poly_Index_f4w = 6;

        // TML 함수에서 서브 함수들의 동작 상태 확인 변수
        private const short TML_Index_fwhm = 0;
        private const short TML_Index_f1 = 1;
        private const short TML_Index_fw1 = 2;
        private const short TML_Index_LW = 3;
        private const short TML_Index_SW = 4;
        // 현재 연결된 기기의 형식 확인
        private enum deviceType
        {
            /// <summary>
            /// polyAxisSetting picks the member from the serial prefix. The member decides which
            /// column layout FindWave reads and whether messages include an FWHM.
            /// </summary>
            Poly2_wave_2wheel,
            Poly2_wave_1wheel,
            poly2_raman_2wheel,
            Mono2_wave_2wheel,
            Mono2_wave_1wheel,
            Mono2_raman_2wheel,
            TML_wave
        }
        /// <summary>
        /// Holds the enum's first member until polyAxisSetting assigns it on connection.
        /// </summary>
        private deviceType curDeviceType;
        /// <summary>
        /// The number of GD or NG replies that a move command waits for; polyAxisSetting sets it
        /// equal to the count of nonzero entries in polyDeviceAxisSetting.
        /// </summary>
        private int deviceAxisCount;

        /// <summary>
        /// waveCnt is the index of the last scan point, so a scan covers waveCnt + 1 points;
        /// wavelist holds the prevalidated wavelengths for TaskScanWave.
        /// </summary>
        int waveCnt;
        double[] wavelist ;
        /// <summary>
        /// Set before a scan thread starts and cleared when it ends; the scan methods refuse a new
        /// scan while it is true.
        /// </summary>
        public bool ScanRunning;

        public ClassPoly()
        {
            // The fields set here can be read before any connection, so the strings start empty
            // instead of null.
            Stopwatch1 = new Stopwatch();
            poly2.ModelName = "";
            poly2.SerialNumber = "";
            poly2.WaveRange = "";
            poly2.bSetWaveOK = false;
            poly2.busy = false;
            poly2.CurrentRamanCenter = 0;
            poly2.CurrentRamanBandwidth = 0;
            poly2.CurrentRamanStartPoint = 0;
            poly2.CurrentRamanEndPoint = 0;
            poly2.CurrentRamanBandwidthLeft = 0;
            poly2.CurrentRamanBandwidthRight = 0;
            poly2.movingWave = 0;
            poly2.DllVersion = "V5.7";
        }

        // 파장 장치와 연결을 해제한다.
        public int Disconnect()
        {
            // Closes the port only. polyEnabled and a running scan flag are left as they are.
            return ClosePort();
        }

        //enabled 이진 파일을 읽고 연결된 포트들에서 사용 중인 해당 기기의 포트를 검색한다.
        // 연결된 포트들 중에 FWS-Poly2 장치에 연결된 포트를 검색한다.
        private int Connection(string path)
        {
            // Loads the table, then tries every serial port in turn. The first port whose version
            // and parameters match the table header is kept open and 0 is returned.
            int result = 0;
            if (File.Exists(path))
                poly2.AppPath = path;
            else
                return (int)Polymsg.ERR_DEVICE_FILE_NOT_FOUND;
            try
            {
                // Any exception here or in the port loop, such as a short header line, ends in
                // ERR_DEVICE_FILE_ERROR.
                ReadDataFile(poly2.AppPath);
                var portNames = SerialPort.GetPortNames();
                for (int i = 0; i < portNames.Length; i++)
                {
                    // PortOpen closes the previously tried port before opening the next one on the
                    // same object.
                    if (PortOpen(portNames[i]) == 0)
                    {
                        // Cleared so that a version reply left from a previously tried port cannot
                        // make this port pass the prefix check.
                        codeName = "";
                        if (GetVersion() == 0 && codeName.StartsWith("MELNOTIX"))
                        {
                            polyEnabled = true;
                            // codeName is built as token 2 + "," + token 3 of the VER reply, so
                            // element 1 is token 3.
                            poly2.FirmwareVersion = codeName.Split(delimiterChars)[1];
                            if (GetDeviceInfo() == 0)
                            {
                                // Checks run in this order: the device model must contain the
                                // header model, the device range must start with the header range,
                                // and the device serial must start with the header serial prefix
                                // and have a known three-letter prefix.
                                if (poly2.ModelName.IndexOf(iniModelName) < 0)
                                    result = (int)Polymsg.ERR_DEVICE_ERROR_MODEL_NO;
                                else if (!poly2.WaveRange.StartsWith(iniWaveRange))
                                    result = (int)Polymsg.ERR_DEVICE_ERROR_WAVE_RANGE;
                                else if (poly2.SerialNumber.StartsWith(iniSerialNumber))
                                {
                                    // This is the only success exit, and it leaves sPort open on
                                    // the matched port.
                                    if (polyAxisSetting(poly2.SerialNumber) == 0)
                                        return 0;
                                    else
                                        result = (int)Polymsg.ERR_DEVICE_ERROR_SERIAL_NO;
                                }
                                else
                                    result = (int)Polymsg.ERR_DEVICE_ERROR_SERIAL_NO;
                            }
                        }
                    }
                    // Reached for every port that did not fully match, whatever the reason, so
                    // only the last mismatch code survives in result.
                    ClosePort();
                }
            }
            catch
            {
                return (int)Polymsg.ERR_DEVICE_FILE_ERROR;
            }
            // A result still at 0 means no port answered with a matching version, so the error
            // becomes device-not-found instead of a mismatch code.
            if (result == 0) return (int)Polymsg.ERR_DEVICE_NOT_FOUND;
            return result;
        }

        // 시리얼 넘버에 따라서 전동장치의 축 설정을 한다.
        private int polyAxisSetting(string strSN)
        {
            // The first three characters of the serial choose the device type. A serial shorter
            // than three characters throws, which Connection reports as ERR_DEVICE_FILE_ERROR.
            switch (strSN.Substring(0, 3))
            {
                case "RPW":     // Poly-2 wavelength 2-wheel system with FW4
                    curDeviceType = deviceType.Poly2_wave_2wheel;
                    // Each entry covers one axis in command order F1, F2, F3, F1W, F2W, F4W. Only
                    // whether it is nonzero is tested, and deviceAxisCount must equal the number
                    // of nonzero entries.
                    polyDeviceAxisSetting = new int[6] { 1, 1, 1, 2, 2, 2 };
                    deviceAxisCount = 6;
                    break;
                case "RPR":     // Raman 3-wheel position with FW4
                    curDeviceType = deviceType.poly2_raman_2wheel;
                    polyDeviceAxisSetting = new int[6] { 1, 1, 1, 2, 2, 2 };
                    deviceAxisCount = 6;
                    break;
                case "RMW":     // Mono-2 wavelenght 2-wheel System with FW4
                    curDeviceType = deviceType.Mono2_wave_2wheel;
                    polyDeviceAxisSetting = new int[6] { 1, 1, 1, 0, 0, 0 };
                    deviceAxisCount = 3;
                    break;
                case "RMR":     // Mono-2 raman 2-wheel System with FW4
                    curDeviceType = deviceType.Mono2_raman_2wheel;
                    polyDeviceAxisSetting = new int[6] { 1, 1, 1, 0, 0, 0 };
                    deviceAxisCount = 3;
                    break;
                case "BPW":     // Poly-2 wavelength block type system
                    curDeviceType = deviceType.Poly2_wave_1wheel;
                    polyDeviceAxisSetting = new int[6] { 1, 0, 1, 2, 0, 2 };
                    deviceAxisCount = 4;
                    break;
                case "BMW":     // Mono-2 wavelength block type system
                    curDeviceType = deviceType.Mono2_wave_1wheel;
                    polyDeviceAxisSetting = new int[6] { 1, 0, 1, 0, 0, 0 };
                    deviceAxisCount = 2;
                    break;
                case "TML":     // TML wavelength system
                    curDeviceType = deviceType.TML_wave;
                    polyDeviceAxisSetting = new int[6] { 1, 0, 0, 2, 0, 0 };
                    deviceAxisCount = 2;
                    break;
                default:
                    return (int)Polymsg.ERR_DEVICE_ERROR_SERIAL_NO;
            }
            return 0;
        }

        // 파장 장치와 연결하고 관련 트리거를 설정한다.
        public int PolyConnect(string path)
        {
            int iResult = 0;
            // Makes up to ten connection attempts one second apart and returns the last attempt's
            // code, so a failure reports the most recent reason.
            for (int i = 0; i < 10; i++)
            {
                iResult = Connection(path);
                if (iResult == 0)
                {
                    break;
                }
                Delay_ms(1000);
            }
            return iResult;
        }

        // 장치 각 축의 상태를 확인한다.
        public int GetDeviceStatus()
        {
            if (sPort.IsOpen)
            {
                int okCnt = 0;
                int dCnt = 0;
                // Only configured axes are queried, and each STA reply refreshes polyDeviceStatus
                // for its axis before the switch reads it.
                for (int i = 0; i < 6; i++)
                {
                    if (polyDeviceAxisSetting[i] > 0)
                    {
                        dCnt++;
                        int iAxis = i + 1;
                        // Axis numbers are 1-based on the wire (index 0 is sent as "1,STA,?"). A
                        // missing reply aborts the whole check with ERR_COMM_ERROR.
                        if (WriteCommand(iAxis.ToString() + ",STA,?", COMMAND_TIME_OUT, 1) != 0)
                            return (int)Polymsg.ERR_COMM_ERROR;
                        // Adds a 50 ms pause between axis queries after the reply has been
                        // handled.
                        Delay_ms(50);
                        switch (polyDeviceStatus[i])
                        {
                            case (int)Poly2_sta.status_ready:  //대기상태
                                okCnt++;
                                break;
                            case (int)Poly2_sta.status_running:
                                return (int)Polymsg.MSG_DEVICE_BUSY;
                            case (int)Poly2_sta.status_init:  // init상태
                                return (int)Polymsg.MSG_DEVICE_INIT;
                            case (int)Poly2_sta.status_error:
                            case (int)Poly2_sta.status_error_angle_sensor:
                            case (int)Poly2_sta.status_error_TMC5130:
                            case (int)Poly2_sta.status_error_eeprom:
                                return (int)Polymsg.ERR_FUNC_ERROR;
                            default:
                                break;
                        }
                    }
                }
                // Every configured axis must be in status_ready. For example, with four axes and
                // one in status_setup, okCnt is 3 against dCnt 4 and the result is
                // ERR_COMM_CONN_LOST.
                if (okCnt == dCnt)
                {
                    poly2.busy = false;
                    return (int)Polymsg.MSG_DEVICE_READY;
                }
                else
                    return (int)Polymsg.ERR_COMM_CONN_LOST;
            }
            return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
        }

        // 파장 장치가 연결되어 있는 지 확인한다.
        public bool GetDeviceEnabled()
        {
            // Both a successful table load or match and an open port are required.
            return (polyEnabled && sPort.IsOpen);
        }

        // 파장 장치가 연결되어 있는 포트 번호를 반환한다.
        public string GetComPortNumber()
        {
            if (polyEnabled && sPort.IsOpen)
            {
                return sPort.PortName;
            }
            return "";
        }

        // 장치의 기본 항목을 읽어온다.
        public int GetInforData(ref string model, ref string serial, ref string range )
        {
            if (!sPort.IsOpen)
                return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;

            // On success this also sets StartPoint_nm and EndPoint_nm, which the Raman conversions
            // use for their start and end points, so it should run before them.
            int result = checkEnable();
            if (result == 0)
            {
                model = poly2.ModelName;
                serial = poly2.SerialNumber;
                range = poly2.WaveRange;
                try
                {
                    // The range is split on '-', so "400-700" gives a start of 400 nm and an end
                    // of 700 nm. A range without '-' throws and returns
                    // ERR_DEVICE_ERROR_WAVE_RANGE.
                    StartPoint_nm = Convert.ToDouble(range.Split('-')[0], CultureInfo.InvariantCulture);
                    EndPoint_nm = Convert.ToDouble(range.Split('-')[1], CultureInfo.InvariantCulture);
                    result = (int)Polymsg.MSG_NO_ERROR;
                }
                catch
                {
                    result = (int)Polymsg.ERR_DEVICE_ERROR_WAVE_RANGE;
                }
            }
            return result;
        }

        // 파장을 설정한다.
        // 주어지는 값은 CW, 즉 Center wavelength 값과 FWHM값 이다.
        public int SetWavelength(string CW, string FWHM)
        {
            // 장치가 연결되어 있는지 확인
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            // 장치가 사용중인지 확인
            if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;
            // Empty strings are rejected before parsing. Other text that does not parse returns
            // the same ERR_FUNC_ERROR from the catch.
            if (CW == "" || FWHM == "") return (int)Polymsg.ERR_FUNC_ERROR;

            poly2.msgRaman = false;
            try
            {
                // Invariant culture is used so that "550.5" parses the same on machines whose
                // decimal separator is a comma.
                poly2.targetCWL = Convert.ToDouble(CW, CultureInfo.InvariantCulture);
                poly2.targetFWHM = Convert.ToDouble(FWHM, CultureInfo.InvariantCulture);
            }
            catch
            {
                return (int)Polymsg.ERR_FUNC_ERROR;
            }

            // On success SetWave has also recorded CurrentCWL and CurrentFWHM for
            // GetCurrentWavelength.
            int result = SetWave(poly2.targetCWL, poly2.targetFWHM);
            if (result == 0)
            {
                EventPolyUiUpdate?.Invoke((int)Polymsg.MSG_SET_WAVE_OK);
            }
            else
            {
                EventPolyUiUpdate?.Invoke(result);
                // Clearing bScanWaveEnable stops a running wavelength scan at its next point.
                bScanWaveEnable = false;
            }
            return (result);
        }

        /// <summary>
        /// This overload runs each point of TaskScanWave. It does not clear bScanWaveEnable itself,
        /// since the scan thread does that on failure.
        /// </summary>
        public int SetWavelength(double CW, double FWHM)
        {
            // 장치가 연결되어 있는지 확인
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            // 장치가 사용중인지 확인
            if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;

            poly2.msgRaman = false;
            poly2.targetCWL = CW;
            poly2.targetFWHM = FWHM;

            int result = SetWave(poly2.targetCWL, poly2.targetFWHM);
            if (result == 0)
            {
                EventPolyUiUpdate?.Invoke((int)Polymsg.MSG_SET_WAVE_OK);
            }
            else
            {
                EventPolyUiUpdate?.Invoke(result);
            }
            return (result);
        }

        // 설정된 파장을 반환한다.
        // 주어지는 값은 CW, 즉 Center wavelength 값과 FWHM값 이다.
        public int GetCurrentWavelength(ref string sw, ref string cw, ref string lw, ref string fwhm)
        {
            // 장치가 연결되어 있는지 확인
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            // bSetWaveOK is false until a set succeeds and is cleared again by a failed move, so
            // stale values are not reported.
            if (poly2.bSetWaveOK)
            {
                // With CWL 550 and FWHM 20 this gives sw "540.0" and lw "560.0". No culture is
                // given, so the current culture's decimal separator is used.
                cw = poly2.CurrentCWL.ToString("0.0");
                fwhm = poly2.CurrentFWHM.ToString("0");
                sw = (poly2.CurrentCWL - poly2.CurrentFWHM / 2).ToString("0.0");
                lw = (poly2.CurrentCWL + poly2.CurrentFWHM / 2).ToString("0.0");
                return (int)Polymsg.MSG_NO_ERROR;
            }
            return (int)Polymsg.ERR_SET_WAVE_ERROR;
        }

        // 블랭크 위치로 모터 이동.
        public int GoBlankPosition()
        {
            // The move is refused when the device is disabled, closed or busy; busy is set before
            // the move so that other calls see it at once.
            int iResult = checkEnable();
            if (iResult != 0) return iResult;

            if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;

            poly2.busy = true;
            // Only TML, RPW and BPW serials have blank positions. For any other prefix iResult
            // stays 0, no move is sent and busy is cleared again.
            switch (poly2.SerialNumber.Substring(0, 3))
            {
                case "TML":
                    iResult = GoPosAll(0, 0, 0, 9, 9, 4);
                    break;
                case "RPW":
                    iResult = GoPosAll(2048, 2048, 2048, 9, 9, 4);
                    break;
                case "BPW":
                    iResult = GoPosAll(2048, 0, 1024, 9, 9, 4);
                    break;
                default:
                    poly2.busy = false;
                    break;
            }
            return iResult;
        }

        // 파장 범위를 스캔 한다.
        public int ScanWavelength(double start, double end, int fwhm, double step, double delay, uint repeat)
        {
            // Sets the repeat count used by the scan thread, then delegates.
            ScanRepeatCnt = repeat;
            return ScanWavelength(start, end, fwhm, step, delay);
        }
        public int ScanWavelength(double start, double end, int fwhm, double step, double delay)
        {
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            // ScanRunning stops a second scan from replacing ScanWaveThread while the first still
            // runs.
            if (ScanRunning) return (int)Polymsg.MSG_DEVICE_BUSY;
            int result = checkEnable();
            if (result == 0)
            {
                if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;
                ScanStart = start;
                ScanEnd = end;
                // The integer FWHM is stored as a double and is also used by every later scan that
                // does not pass its own FWHM.
                ScanFwhm = fwhm;
                ScanStep = step;
                // The delay is given in seconds and stored in ms, so 0.5 becomes 500 ms, which
                // TaskScanWave passes to Delay_ms between points.
                ScanDelay = delay * 1000;
                // Every point is looked up before the thread starts, so a range that leaves the
                // table fails here and nothing moves.
                result = Findwave_TaskScan();
                if (result == (int)Polymsg.MSG_NO_ERROR)
                {
                    // The flags are set before Start so that a second call arriving before the
                    // thread runs already sees ScanRunning.
                    bScanWaveEnable = true;
                    ScanRunning = true;
                    ScanWaveThread = new Thread(TaskScanWave);
                    ScanWaveThread.Start();
                    return (int)Polymsg.MSG_NO_ERROR;
                }
                else
                    return result;
            }
            return result;
        }

        public int ScanWavelength(double start, double end, double step, double delay, uint repeat)
        {
            ScanRepeatCnt = repeat;
            return ScanWavelength(start, end, step, delay);
        }
        /// <summary>
        /// No FWHM is passed here, so ScanFwhm keeps its last value, which is 0 until an FWHM scan
        /// has run. SetWave handles 0 by deriving CurrentFWHM from the table's LW and SW.
        /// </summary>
        public int ScanWavelength(double start, double end, double step, double delay)
        {
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;

            if (ScanRunning) return (int)Polymsg.MSG_DEVICE_BUSY;
            int result = checkEnable();
            if (result == 0)
            {
                if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;
                ScanStart = start;
                ScanEnd = end;
                ScanStep = step;
                ScanDelay = delay * 1000;
                result = Findwave_TaskScan();
                if (result == (int)Polymsg.MSG_NO_ERROR)
                {
                    bScanWaveEnable = true;
                    ScanRunning = true;
                    ScanWaveThread = new Thread(TaskScanWave);
                    ScanWaveThread.Start();
                    return (int)Polymsg.MSG_NO_ERROR;
                }
                else
                    return result;
            }
            return result;
        }

        // 라만파장을 스캔 한다.
        public int ScanWavelengthRaman(int wavelength, int start, int end, int bandwidth, int step, double delay, uint repeat)
        {
            ScanRepeatCnt = repeat;
            return ScanWavelengthRaman(wavelength, start, end, bandwidth, step, delay);
        }
        /// <summary>
        /// Unlike TaskScanWave, each Raman point is converted and looked up only when it is
        /// reached, so an out-of-range point stops the scan partway through.
        /// </summary>
        internal void TaskScanRaman()
        {
            ScanRunning = true;
            // Each full pass lowers ScanRepeatCnt by one, so a count of 2 with waveCnt 5 makes 12
            // set calls if none fails.
            while (ScanRepeatCnt >= 1)
            {
                // The bound is inclusive, so the end point is set when the range is an exact
                // multiple of the step.
                for (int i = 0; i <= waveCnt; i++)
                {
                    if (!bScanWaveEnable) break;

                    if (ScanEnd > ScanStart)
                    {
                        // Example: start 1000, end 500, step 100 takes the descending branch and
                        // sets centers 1000, 900, …, 500.
                        ScanCenterRaman = ((int)Math.Round(ScanStart + i * ScanStep, 0));
                    }
                    else
                    {
                        ScanCenterRaman = ((int)Math.Round(ScanStart - i * ScanStep, 0));
                    }

                    // A failed set (busy, conversion error or move failure) clears the enable
                    // flag, which also ends the repeat loop below.
                    if (SetRamanStokes(ScanWaveRaman, ScanCenterRaman, ScanBandwidthRaman) != 0)
                    {
                        bScanWaveEnable = false;
                        break;
                    }
                    else
                        Delay_ms((int)ScanDelay);
                }
                if (!bScanWaveEnable) break;
                // Reached only after a complete pass, so an aborted pass is not counted.
                ScanRepeatCnt--;
            }
            // Resetting the count means a later scan must set a new repeat count.
            ScanRepeatCnt = 0;
            ScanRunning = false;
        }
        /// <summary>
        /// Sets up the scan state and starts TaskScanRaman; no point is validated before the thread
        /// starts.
        /// </summary>
        public int ScanWavelengthRaman(int wavelength, int start, int end, int bandwidth, int step, double delay)
        {
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            if (ScanRunning) return (int)Polymsg.MSG_DEVICE_BUSY;
            int result = checkEnable();
            if (result == 0)
            {
                if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;
                ScanWaveRaman = wavelength;
                ScanBandwidthRaman = bandwidth;
                ScanStart = start;
                ScanEnd = end;
                ScanStep = step;
                ScanDelay = delay * 1000;
                // The count is truncated without the rounding used for wavelength scans. Start
                // 500, end 1000, step 150 gives 3, so the last center is 950 and 1000 is not
                // reached.
                if (ScanEnd > ScanStart)
                {
                    waveCnt = (int)((ScanEnd - ScanStart) / ScanStep);
                }
                else
                {
                    waveCnt = (int)((ScanStart - ScanEnd) / ScanStep);
                }
                // The flags are set before Start so that an overlapping call sees ScanRunning at
                // once.
                bScanWaveEnable = true;
                ScanRunning = true;
                ScanWaveThread = new Thread(TaskScanRaman);
                ScanWaveThread.Start();
                return (int)Polymsg.MSG_NO_ERROR;
            }
            return result;
        }

        // poly2 장치를 리셋
        public int DeviceReset()
        {
            // A reset requires a loaded table and an open port.
            int result = checkEnable();
            if (result == 0)
            {
                poly2.busy = true;
                // Written directly, without WriteCommand, so no reply is awaited. busy stays true
                // until GetDeviceStatus reports ready or another path clears it.
                sPort.Write(strSTX + "$,RST*\r");
                Delay_ms(3000);
                return (int)Polymsg.MSG_DEVICE_INIT;
            }
            return result;
        }

        // 연결된 포트들에서 장치 목록을 검색한다.
        public int GetDeviceList(ref string deviceList)
        {
            // Each port is opened on the shared sPort, so calling this while connected closes the
            // current connection and it is not reopened; the device fields in poly2 are
            // overwritten too.
            var portNames = SerialPort.GetPortNames();
            int j = portNames.Length;
            deviceList = "";
            if (j == 0)
            {
                return (int)Polymsg.MSG_NO_ERROR;
            }
            try
            {
                for (int i = 0; i < j; i++)
                {
                    // Ports that fail to open or do not answer the version query are skipped
                    // silently.
                    if (PortOpen(portNames[i]) == 0)
                    {
                        if (GetVersion() == 0)
                        {
                            poly2.FirmwareVersion = codeName.Split(delimiterChars)[1];
                            if (GetDeviceInfo() == 0)
                            {
                                // Each device adds "port,model,serial,range:", for example
                                // "COM3,MODEL,SN,400-700:", and the list keeps a trailing ':'.
                                deviceList += portNames[i];
                                deviceList += ",";
                                deviceList += poly2.ModelName;
                                deviceList += ",";
                                deviceList += poly2.SerialNumber;
                                deviceList += ",";
                                deviceList += poly2.WaveRange;
                                deviceList += ":";
                            }
                            else
                            {
                                // A device that answers the version query but not the parameter
                                // queries ends the whole search with ERR_DEVICE.
                                ClosePort();
                                return (int)Polymsg.ERR_DEVICE;
                            }
                        }
                        ClosePort();
                    }
                }
            }
            catch
            {
                return (int)Polymsg.ERR_DEVICE_FILE_ERROR;
            }
            return (int)Polymsg.MSG_NO_ERROR;
        }

        /// <summary>
        /// Returns the values from the last Raman conversion, which are updated even when the move
        /// that followed failed, and it needs no open port.
        /// </summary>
        public int GetCurrentRaman(ref int CenterRaman, ref int BandwidthRaman, ref int StartPoint, ref int EndPoint, ref int BandwidthLeft, ref int BandwidtRight)
        {
            CenterRaman = poly2.CurrentRamanCenter;
            BandwidthRaman = poly2.CurrentRamanBandwidth;
            StartPoint = poly2.CurrentRamanStartPoint;
            EndPoint = poly2.CurrentRamanEndPoint;
            BandwidthLeft = poly2.CurrentRamanBandwidthLeft;
            BandwidtRight = poly2.CurrentRamanBandwidthRight;
            return (int)Polymsg.MSG_NO_ERROR;
        }

        //Raman Stokes 파장을 설정한다.
        public int SetRamanStokes(double iExcWavelength, int iCenterRaman, int iBandwidthRaman)
        {
            // 장치가 연결되어 있는지 확인
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            // 장치가 사용중인지 확인
            if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;
            // The conversion fills the calibrated center, the bandwidth and the CurrentRaman*
            // fields before any move is tried.
            int result = Wave2RamanStokes(iExcWavelength, iCenterRaman, iBandwidthRaman);
            if (result == 0)
            {
                poly2.msgRaman = true;
                poly2.commandWavelength = iExcWavelength;
                poly2.commandCenterRaman = iCenterRaman;
                poly2.commandBandwidth = iBandwidthRaman;
                // The converted center wavelength and width in nm then go through the same lookup
                // and move path as a plain wavelength set.
                poly2.targetCWL = poly2.calibrated_Center_Raman_shift;
                poly2.targetFWHM = poly2.possible_bandwidth;
                result = SetWave(poly2.targetCWL, poly2.targetFWHM);
                if (result == 0)
                {
                    EventPolyUiUpdate?.Invoke((int)Polymsg.MSG_SET_WAVE_OK);
                }
                else
                {
                    EventPolyUiUpdate?.Invoke(result);
                }
            }
            return result;
        }

        // Raman Stokes 모드의 파장으로 변환한다.
        private int Wave2RamanStokes(double iExcWavelength, int iCenterRaman, int iBandwidthRaman)
        {
            try
            {

                poly2.calibrated_Center_Raman_shift = 0;
                poly2.possible_bandwidth = 0;

                // Stokes: the excitation wavelength becomes a wavenumber, the shift is subtracted,
                // and the emission wavenumber is turned back into nm. For 532 nm and 1000 cm⁻¹:
                // 18796.99 - 1000 = 17796.99 cm⁻¹, or about 561.89 nm.
                double CenterFrequency = Math.Round(c107 / iExcWavelength, 5);
                double Center_Raman_shift = c107 / (CenterFrequency - iCenterRaman);
                double CTRtemp = Math.Round(Center_Raman_shift, 1);
                poly2.calibrated_Center_Raman_shift = 0;

                // The center is forced onto an even tenth of a nm. An odd tenth moves 0.1 toward
                // the unrounded value, so 561.89 rounds to 561.9, which is odd and above 561.89,
                // and becomes 561.8. Any other remainder leaves the center at 0.
                if (((CTRtemp * 10) % 2) == 0)
                {
                    poly2.calibrated_Center_Raman_shift = CTRtemp;
                }
                else if (((CTRtemp * 10) % 2) == 1)
                {
                    if (((Center_Raman_shift - CTRtemp) > 0))
                    {
                        poly2.calibrated_Center_Raman_shift = CTRtemp + 0.1;
                    }
                    else
                    {
                        poly2.calibrated_Center_Raman_shift = CTRtemp - 0.1;
                    }

                }
                // CWL, FWHM 설정
                poly2.calibrated_Center_Raman_shift = Math.Round(poly2.calibrated_Center_Raman_shift, 1);
                // iBandwidthRaman / 2 is integer division, so 201 gives 100. For 561.8 nm and
                // bandwidth 200, the edges are 1e7/(17799.93 ± 100), which gives 558.7 nm and
                // 565.0 nm.
                double CTRh_nm = Math.Round(c107 / ((c107 / poly2.calibrated_Center_Raman_shift) + (iBandwidthRaman / 2)), 1);
                double CTRl_nm = Math.Round(c107 / ((c107 / poly2.calibrated_Center_Raman_shift) - (iBandwidthRaman / 2)), 1);
                // The edge difference is rounded to whole nm because the table FWHM values are
                // compared exactly; 565.0 - 558.7 = 6.3 becomes 6.
                poly2.possible_bandwidth = Math.Round(CTRl_nm - CTRh_nm, 0);

                // The reported values are rebuilt from the rounded center and width, so they show
                // what will actually be set and not what was asked.
                double bandwidth_max_nm = poly2.calibrated_Center_Raman_shift - (poly2.possible_bandwidth / 2);
                double bandwidth_min_nm = poly2.calibrated_Center_Raman_shift + (poly2.possible_bandwidth / 2);
                // The shift actually reached can differ from the request: 18796.99 - 1e7/561.8 ≈
                // 997 cm⁻¹ against the 1000 requested.
                poly2.CurrentRamanCenter = (int)(Math.Round(CenterFrequency - (c107 / poly2.calibrated_Center_Raman_shift), 0));
                poly2.CurrentRamanBandwidth = (int)(Math.Round((c107 / bandwidth_max_nm - c107 / bandwidth_min_nm), 0));
                // The start point is set only when the excitation lies below the device range;
                // otherwise it is 0.
                poly2.CurrentRamanStartPoint = (iExcWavelength < StartPoint_nm) ? (int)(Math.Round(CenterFrequency - (c107 / StartPoint_nm), 0)) : 0;
                // The end point is the shift at the device's long-wavelength end, EndPoint_nm.
                poly2.CurrentRamanEndPoint = (int)(Math.Round(CenterFrequency - (c107 / EndPoint_nm), 0));
                poly2.CurrentRamanBandwidthLeft = (int)(Math.Round(CenterFrequency - c107 / bandwidth_max_nm, 0));
                poly2.CurrentRamanBandwidthRight = (int)(Math.Round(CenterFrequency - c107 / bandwidth_min_nm, 0));
                // The catch below turns any exception into ERR_FUNC_ERROR. Division by zero on
                // doubles gives infinity, not an exception.
                return 0;
            }
            catch
            {

            }

            return (int)Polymsg.ERR_FUNC_ERROR;
        }
        //Raman Anti-Stokes 파장을 설정한다.
        public int SetAntiRamanStokes(double iExcWavelength, int iCenterRaman, int iBandwidthRaman)
        {
            // 장치가 연결되어 있는지 확인
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            // 장치가 사용중인지 확인
            if (poly2.busy) return (int)Polymsg.MSG_DEVICE_BUSY;
            // On failure this also clears bScanWaveEnable, which the Stokes version leaves to its
            // caller.
            int result = Wave2AntiRamanStokes(iExcWavelength, iCenterRaman, iBandwidthRaman);
            if (result == 0)
            {
                poly2.msgRaman = true;
                poly2.commandWavelength = iExcWavelength;
                poly2.commandCenterRaman = iCenterRaman;
                poly2.commandBandwidth = iBandwidthRaman;
                poly2.targetCWL = poly2.calibrated_Center_Raman_shift;
                poly2.targetFWHM = poly2.possible_bandwidth;
                result = SetWave(poly2.targetCWL, poly2.targetFWHM);
                if (result == 0)
                {
                    EventPolyUiUpdate?.Invoke((int)Polymsg.MSG_SET_WAVE_OK);
                }
                else
                {
                    EventPolyUiUpdate?.Invoke(result);
                    bScanWaveEnable = false;
                }
            }
            return result;
        }

        // Raman Anti_Stokes 모드의 파장으로 변환한다.
        private int Wave2AntiRamanStokes(double iExcWavelength, int iCenterRaman, int iBandwidthRaman)
        {
            try
            {
                poly2.calibrated_Center_Raman_shift = 0;
                poly2.possible_bandwidth = 0;

                // Anti-Stokes adds the shift instead, so the emission lies at a shorter
                // wavelength: 532 nm with 1000 cm⁻¹ gives 1e7/19796.99, about 505.1 nm.
                double AntiRamanCenterFrequency = Math.Round(c107 / iExcWavelength, 5);
                // The even-tenth rounding and band edge steps below match the Stokes conversion.
                double Center_Raman_shift = c107 / (AntiRamanCenterFrequency + iCenterRaman);
                double CTRtemp = Math.Round(Center_Raman_shift, 1);
                poly2.calibrated_Center_Raman_shift = 0;

                if (((CTRtemp * 10) % 2) == 0)
                {
                    poly2.calibrated_Center_Raman_shift = CTRtemp;
                }
                else if (((CTRtemp * 10) % 2) == 1)
                {
                    if (((Center_Raman_shift - CTRtemp) > 0))
                    {
                        poly2.calibrated_Center_Raman_shift = CTRtemp + 0.1;
                    }
                    else
                    {
                        poly2.calibrated_Center_Raman_shift = CTRtemp - 0.1;
                    }

                }
                // CWL, FWHM 설정
                poly2.calibrated_Center_Raman_shift = Math.Round(poly2.calibrated_Center_Raman_shift, 1);
                double CTRh_nm = Math.Round(c107 / ((c107 / poly2.calibrated_Center_Raman_shift) + (iBandwidthRaman / 2)), 1);
                double CTRl_nm = Math.Round(c107 / ((c107 / poly2.calibrated_Center_Raman_shift) - (iBandwidthRaman / 2)), 1);
                poly2.possible_bandwidth = Math.Round(CTRl_nm - CTRh_nm, 0);

                double bandwidth_max_nm = poly2.calibrated_Center_Raman_shift - (poly2.possible_bandwidth / 2);
                double bandwidth_min_nm = poly2.calibrated_Center_Raman_shift + (poly2.possible_bandwidth / 2);
                // The sign is reversed from Stokes, because here the emission wavenumber exceeds
                // the excitation's.
                poly2.CurrentRamanCenter = (int)(Math.Round(c107 / poly2.calibrated_Center_Raman_shift - AntiRamanCenterFrequency, 0));
                poly2.CurrentRamanBandwidth = (int)(Math.Round((c107 / bandwidth_max_nm - c107 / bandwidth_min_nm), 0));

                // The ends swap relative to Stokes. The long-wavelength limit EndPoint_nm gives
                // the smallest shift and becomes the start, used only when the excitation lies
                // above the range; StartPoint_nm gives the end.
                poly2.CurrentRamanStartPoint = (iExcWavelength > EndPoint_nm) ? (int)(Math.Round(c107 / EndPoint_nm - AntiRamanCenterFrequency, 0)) : 0;
                poly2.CurrentRamanEndPoint = (int)(Math.Round(c107 / StartPoint_nm - AntiRamanCenterFrequency, 0));
                poly2.CurrentRamanBandwidthLeft = (int)(Math.Round(c107 / bandwidth_max_nm - AntiRamanCenterFrequency, 0));
                poly2.CurrentRamanBandwidthRight = (int)(Math.Round(c107 / bandwidth_min_nm - AntiRamanCenterFrequency, 0));
                return (int)Polymsg.MSG_NO_ERROR;
            }
            catch
            {
            }

            return (int)Polymsg.ERR_FUNC_ERROR;
        }

        //  LED 빛의 밝기를 설정한다.
        // 0(Off) ~ 50: Low ~ 100: High %
        public int DimmingControl(uint dimVal)
        {
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;

            // Only values above 100 are rejected, since a uint cannot be negative.
            if (dimVal < 0 || dimVal > 100)
                return (int)Polymsg.ERR_SET_DIMMING_VAL_ERROR;
            // Axis 0 is addressed, and one reply is awaited.
            string cmd = "0,SET_DIM," + dimVal + "\r";
            return (WriteCommand(cmd, COMMAND_TIME_OUT, 1));
        }

        // 파장 이동 컨트롤
        public int SetMovingWavelengthCont(double MovingWavelengthCont)
        {
            // Only stored; nothing is sent. SetWave and Findwave_TaskScan add it before the
            // lookup, so 0.3 with a request of 550.0 searches the table for 550.3.
            poly2.movingWave = MovingWavelengthCont;
            return (int)Polymsg.MSG_NO_ERROR;
        }

        // DLL 버전 정보
        public string GetDllVer()
        {
            return poly2.DllVersion;
        }

        // LED 빛의 밝기를 반환한다.
        // 0(Off) ~ 50: Low ~ 100: High %
        public int GetDimmingVal()
        {
            if (!sPort.IsOpen) return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            string cmd = "0,GET_DIM\r";
            // The GET_DIM reply handler stores the level in poly2.dimmingVal before checkRcv
            // reaches 0.
            if (WriteCommand(cmd, COMMAND_TIME_OUT, 1) != 0)
            {
                // A query that times out or fails also returns 0, the same as a level of off.
                return 0;
            }
            return poly2.dimmingVal;
        }

        // 장치의 기본 항목을 확인한다.
        internal int checkEnable()
        {
            // polyEnabled is only ever set to true in the shown code, so once a table has loaded
            // the open state of the port decides the result.
            if (!polyEnabled)
                return (int)Polymsg.ERR_DEVICE_FILE_ERROR;

            if (!sPort.IsOpen)
                return (int)Polymsg.ERR_DEVICE_NOTCONNECTED;
            return (int)Polymsg.MSG_NO_ERROR;
        }

        // 스캔을 위한 파장값을 준비
        private int Findwave_TaskScan()
        {
            // The count is rounded to 6 places before it truncates, so that float error such as
            // 0.3 / 0.1 = 2.999… does not drop the end point.
            if (ScanEnd > ScanStart)
            {
                waveCnt = (int)Math.Round((ScanEnd - ScanStart) / ScanStep, 6);
            }
            else
            {
                waveCnt = (int)Math.Round((ScanStart - ScanEnd) / ScanStep, 6);
            }
            // One slot per point including both ends: start 500, end 510, step 2 gives waveCnt 5
            // and points 500, 502, …, 510.
            wavelist = new double[waveCnt + 1];
            for (int i = 0; i <= waveCnt; i++)
            {
                double cwl;
                if (ScanEnd > ScanStart)
                {
                    // Points are rounded to 0.1 nm because FindWave compares wavelengths exactly
                    // against the table's one-decimal values.
                    cwl = Math.Round((ScanStart + i * ScanStep), 1);
                }
                else
                {
                    cwl = Math.Round((ScanStart - i * ScanStep), 1);
                }
                // The lookup is done only to validate the point here, with the offset that SetWave
                // adds. Its target positions are overwritten by the next lookup and fetched again
                // when the scan sets each point.
                int result = FindWave(Math.Round(cwl + poly2.movingWave, 1), ScanFwhm);
                // These are overwritten for every point, so after validation they describe the
                // last point checked or the first one that failed.
                poly2.commandWavelength = cwl;
                poly2.commandFWHM = ScanFwhm;
                if (result == 0)
                {
                    wavelist[i] = cwl;
                }
                else
                {
                    // The first point missing from the table aborts the whole scan, and its code
                    // is returned to the caller.
                    bScanWaveEnable = false;
                    return result;
                }
            }
            return (int)Polymsg.MSG_NO_ERROR;
        }
        /// <summary>
        /// Sets each prevalidated point in order, then waits ScanDelay ms with the UI message pump
        /// running. Clearing bScanWaveEnable from outside stops it before the next point.
        /// </summary>
        internal void TaskScanWave()
        {
            ScanRunning = true;
            while (ScanRepeatCnt >= 1)
            {
                for (int i = 0; i <= waveCnt; i++)
                {
                    if (!bScanWaveEnable) break;
                    // Each point still goes through SetWavelength, so the offset, the busy check
                    // and the UI event all apply per point.
                    if (SetWavelength(wavelist[i], ScanFwhm)!=(int)Polymsg.MSG_NO_ERROR)
                    {
                        bScanWaveEnable = false;
                        break;
                    }
                    else
                        Delay_ms((int)ScanDelay);
                }
                if (!bScanWaveEnable) break;
                ScanRepeatCnt--;
            }
            ScanRepeatCnt = 0;
            ScanRunning = false;
        }

        // 파장 테이블을 검색한다.
        // Polter Table에 있는 리스트와 비교하여 모터 목표 스텝을 얻는다.
        private int FindWave(double cwl, double fwhm)
        {
            // Finds the first row whose CWL equals cwl and that has a field whose first ':' part
            // equals fwhm, then copies that field's positions into the target* fields for the
            // current device type.
            try
            {
                // Row 0 is the header and is skipped. waveData is null when no table has loaded;
                // the exception that follows is returned as ERR_MODULE_NOT_ENABLED.
                for (int i = 1; i < poly2.waveData.Length; i++)
                {
                    // The comparison is an exact double equality, so cwl has to be rounded the
                    // same way as the table values.
                    if (Convert.ToDouble(poly2.waveData[i].Split(',')[0], CultureInfo.InvariantCulture) == cwl)
                    {
                        // Every comma field of the row is tried, including the first one, which
                        // holds the CWL. A row whose CWL matches but has no matching FWHM lets the
                        // search continue to later rows.
                        foreach (var s in poly2.waveData[i].Split(','))
                        {
                            // No culture is passed here, unlike the CWL parse above, so the FWHM
                            // field is parsed with the current culture's decimal separator.
                            if (Convert.ToDouble(s.Split(':')[0]) == fwhm)
                            {
                                try
                                {
                                    // The field layout depends on the device type. targetSW and
                                    // targetLW are set only for block and TML types, and other
                                    // types keep whatever values they held before.
                                    switch (curDeviceType)
                                    {
                                        case deviceType.Poly2_wave_2wheel:     // Poly-2 wavelength 2-wheel system with FW4
                                        case deviceType.poly2_raman_2wheel:    // Raman 3-wheel position with FW4
                                                                               // gTable[0] ~ gTable[5] 구조는 "FWHM : F1 : F2 : F3 : F1W : F2W : F4W" 순서임.
                                            poly2.targetPosF1 = Convert.ToInt32(s.Split(':')[1]);
                                            poly2.targetPosF2 = Convert.ToInt32(s.Split(':')[2]);
                                            poly2.targetPosF3 = Convert.ToInt32(s.Split(':')[3]);
                                            poly2.targetPosFW1 = Convert.ToInt32(s.Split(':')[4]);
                                            poly2.targetPosFW2 = Convert.ToInt32(s.Split(':')[5]);
                                            poly2.targetPosFW4 = Convert.ToInt32(s.Split(':')[6]);
                                            break;

                                        case deviceType.Mono2_wave_2wheel:     // Mono-2 wavelenght 2-wheel System with FW4
                                        case deviceType.Mono2_raman_2wheel:    // Mono-2 raman 2-wheel System with FW4
                                                                               // gTable[0] ~ gTable[5] 구조는 "FWHM : F1 : F2 : F3" 순서임.
                                            poly2.targetPosF1 = Convert.ToInt32(s.Split(':')[1]);
                                            poly2.targetPosF2 = Convert.ToInt32(s.Split(':')[2]);
                                            poly2.targetPosF3 = Convert.ToInt32(s.Split(':')[3]);
                                            poly2.targetPosFW1 = 0;
                                            poly2.targetPosFW2 = 0;
                                            poly2.targetPosFW4 = 0;
                                            break;

                                        case deviceType.Poly2_wave_1wheel:     // Poly-2 wavelength block type system
                                        case deviceType.Mono2_wave_1wheel:     // Mono-2 wavelength block type system
                                                                               // gTable[0] ~ gTable[5] 구조는 "FWHM : F1 : F3 : F1W : F4W :LW(Leading Wavelength) : SW(Starting Wavelength)" 순서임.
                                            poly2.targetPosF1 = Convert.ToInt32(s.Split(':')[1]);
                                            poly2.targetPosF2 = 0;
                                            poly2.targetPosF3 = Convert.ToInt32(s.Split(':')[2]);
                                            poly2.targetPosFW1 = Convert.ToInt32(s.Split(':')[3]);
                                            poly2.targetPosFW2 = 0;
                                            poly2.targetPosFW4 = Convert.ToInt32(s.Split(':')[4]);
                                            poly2.targetSW = Convert.ToDouble(s.Split(':')[6], CultureInfo.InvariantCulture);
                                            poly2.targetLW = Convert.ToDouble(s.Split(':')[5], CultureInfo.InvariantCulture);
                                            break;
                                        case deviceType.TML_wave:     // TML wavelength system
                                                                      // gTable[0] ~ gTable[5] 구조는 "FWHM : F1 : F1W : LW(Leading Wavelength) : SW(Starting Wavelength)" 순서임.
                                            poly2.targetPosF1 = Convert.ToInt32(s.Split(':')[1]);
                                            poly2.targetPosF2 = 0;
                                            poly2.targetPosF3 = 0;
                                            poly2.targetPosFW1 = Convert.ToInt32(s.Split(':')[2]);
                                            poly2.targetPosFW2 = 0;
                                            poly2.targetPosFW4 = 0;
                                            poly2.targetSW = Convert.ToDouble(s.Split(':')[4], CultureInfo.InvariantCulture);
                                            poly2.targetLW = Convert.ToDouble(s.Split(':')[3], CultureInfo.InvariantCulture);
                                            break;
                                    }
                                    // The first match wins; later rows with the same CWL and FWHM
                                    // are never read.
                                    return (int)Polymsg.MSG_NO_ERROR;
                                }
                                catch
                                {
                                    // A match whose position fields are missing or not numbers is
                                    // reported as out of range, not as a file error.
                                    return (int)Polymsg.ERR_NOT_FOUND_WAVE;
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                // A row whose CWL field does not parse aborts the whole search with this code.
                return (int)Polymsg.ERR_MODULE_NOT_ENABLED;
            }
            return (int)Polymsg.ERR_NOT_FOUND_WAVE;
        }

        // 파장 테이블을 검색하고 모터를 구동하여 파장을 설정한다.
        private int SetWave(double cwl, double fwhm)
        {
            // The lookup uses the offset wavelength, rounded to the table's 0.1 nm, but
            // commandWavelength and CurrentCWL keep the requested one, so messages show what the
            // caller asked for.
            int iResult = FindWave(Math.Round(cwl+poly2.movingWave, 1), fwhm);
            poly2.commandWavelength = cwl;
            poly2.commandFWHM = fwhm;
            if (iResult == 0)
            {
                // The current values are recorded before the move is sent, and a failed move
                // clears bSetWaveOK, so they are not reported.
                poly2.bSetWaveOK = true;
                poly2.CurrentCWL = cwl;
                poly2.CurrentSW = poly2.targetSW;
                poly2.CurrentLW = poly2.targetLW;
                // With fwhm 0, the width comes from the table's band edges, truncated: LW 560.4
                // and SW 548.9 give 11.
                if (fwhm == 0)
                    poly2.CurrentFWHM = (int)(poly2.CurrentLW - poly2.CurrentSW);
                else
                    poly2.CurrentFWHM = fwhm;
                // 모터 이동 명령
                iResult = GoPosAll(poly2.targetPosF1, poly2.targetPosF2,
                    poly2.targetPosF3, poly2.targetPosFW1, poly2.targetPosFW2, poly2.targetPosFW4);
                // busy is left as the move replies set it; only the result of the move decides
                // bSetWaveOK.
                poly2.bSetWaveOK = iResult == 0;
            }
            return iResult;
        }

        // 시리얼포트를 닫는다.
        private int ClosePort()
        {
            if (sPort.IsOpen)
            {
                sPort.Close();
                // Disposing leaves this SerialPort instance in place. PortOpen reuses the same
                // object afterwards. The close code is returned whether or not a port was open.
                sPort.Dispose();
            }
            return (int)Polymsg.MSG_DEVICE_CLOSE_PORT;
        }

        // 시리얼 포트를 연다.
        private int PortOpen(string portName)
        {
            try
            {
                // Opening again on the same object needs the earlier port closed first.
                if (sPort.IsOpen)
                    sPort.Close();
                // Clearing the pending count means a reply still expected from a previous port
                // cannot affect the first command here.
                checkRcv = 0;
                sPort.PortName = portName;
                // The settings are 921600 baud with 8 data bits, no parity and one stop bit. The
                // 500 ms timeouts apply to single reads and writes, not to waits for replies.
                sPort.BaudRate = 921600;
                sPort.DataBits = 8;
                sPort.Parity = Parity.None;
                sPort.StopBits = StopBits.One;
                sPort.ReadTimeout = 500;
                sPort.WriteTimeout = 500;
                // The handler is detached first, so that opening again, as each port tried in a
                // scan does, leaves one subscription.
                sPort.DataReceived -= sPort_DataReceived;
                sPort.DataReceived += sPort_DataReceived;
                sPort.Open();
                if (!sPort.IsOpen)
                    return (int)Polymsg.ERR_COMM_CONN_ERROR;
                else
                    return (int)Polymsg.MSG_NO_ERROR;
            }
            catch
            {
                return (int)Polymsg.ERR_COMM_CONN_ERROR;
            }
        }

        // 암호화 된 파장 데이터 파일을 읽는다.
        private int ReadDataFile(string path)
        {
            // Decrypts every line and parses the header. An empty file returns
            // ERR_DEVICE_FILE_ERROR; a header with fewer than three tokens throws to the caller.
            string[] lines = File.ReadAllLines(path);
            if (lines.Length > 0)
            {
                poly2.waveData = new string[lines.Length];
                for (int i = 0; i < lines.Length; i++)
                {
                    poly2.waveData[i] = m_crypt.Decrypt(lines[i]);
                }
                // The header model is upper-cased, and Connection tests whether the device model
                // contains it. The serial and range entries are used as prefixes.
                iniModelName = poly2.waveData[0].Split(delimiterChars)[0].ToUpper();
                iniSerialNumber = poly2.waveData[0].Split(delimiterChars)[1];
                iniWaveRange = poly2.waveData[0].Split(delimiterChars)[2];
                polyEnabled = true;
                return 0;
            }
            return (int)Polymsg.ERR_DEVICE_FILE_ERROR;
        }

        // 시리얼 포트 수신 이벤트 핸들러
        private void sPort_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            // SerialPort raises this event on a secondary thread, so strRcvData, checkRcv and the
            // poly2 fields are written here while the sending thread polls them.
            int len = sPort.BytesToRead;    // 이벤트 발생 이후, 읽을 패킷 수
            if (len != 0)
            {
                byte[] readBuf = new byte[len];
                sPort.Read(readBuf, 0, len);
                for (int i = 0; i < len; i++)
                {
                    // Each byte becomes one char by its code. Zero bytes are dropped, and the CR
                    // itself stays in the frame.
                    char rcv = System.Convert.ToChar(readBuf[i]);
                    if (rcv != 0)
                    {
                        strRcvData += rcv.ToString();
                    }
                    // A CR completes a frame. The stopwatch then records the round trip, and the
                    // frame is parsed before the buffer is cleared for the next one.
                    if (rcv == 0x0D)
                    {
                        Stopwatch1.Stop();
                        ElapsedTime = Stopwatch1.ElapsedMilliseconds.ToString();
                        ProtocolPoly(strRcvData);
                        strRcvData = "";
                    }
                }
            }
        }

        // 휴시간을 위한 함수
        private void Delay_ms(int MS)
        {
            // Waits at least MS milliseconds while calling Application.DoEvents, so window
            // messages keep being processed during every wait. With 0 the loop still runs once.
            DateTime ThisMoment = DateTime.Now;
            TimeSpan duration = new TimeSpan(0, 0, 0, 0, MS);
            DateTime AfterWards = ThisMoment.Add(duration);
            do
            {
                Application.DoEvents();
                ThisMoment = DateTime.Now;
            } while (AfterWards >= ThisMoment);
        }

        // 폴리포트에 명령을 쓰고 응답을 대기한다.
        private int WriteCommand(string data, int tout, int rcvCount)
        {
            // Sends one framed command and waits until rcvCount replies have decremented checkRcv.
            // On success, busy is left as the reply handlers set it.
            try
            {
                if (sPort.IsOpen)
                {
                    // The do-while runs twice (count1 is tested as 1 and then 0), so a silent
                    // device gets the command twice and up to two full waits.
                    int count1 = 1;
                    do
                    {
                        poly2.busy = true;
                        checkRcv = rcvCount;
                        sPort.Write(strSTX + data + "\r");
                        Stopwatch1.Reset();
                        Stopwatch1.Start();
                        for (int i = 0; i < tout; i++)
                        {
                            Delay_ms(1);
                            // Success is only a count reaching 0; which replies arrived is not
                            // checked.
                            if (checkRcv == 0) return (int)Polymsg.MSG_NO_ERROR;
                        }
                    } while (count1-- > 0);

                    // After both attempts time out, busy and the pending count are cleared so the
                    // next command can start.
                    Stopwatch1.Stop();
                    ElapsedTime = Stopwatch1.ElapsedMilliseconds.ToString();
                    poly2.busy = false;
                    checkRcv = 0;
                    return (int)Polymsg.ERR_COMM_TIMEOUT;
                }
                checkRcv = 0;
                return (int)Polymsg.ERR_DEVICE_NOT_READY;
            }
            catch
            {
                return (int)Polymsg.ERR_DEVICE;
            }
        }

        // 폴리포트에 명령을 쓰고 응답을 대기한다.
        private int WriteCommandAll(string data, int tout, int rcvCount)
        {
            // Sends a move and waits for one GD or NG reply per axis; it succeeds only if every
            // reply was GD.
            try
            {
                if (sPort.IsOpen)
                {
                    int count1 = 1;
                    do
                    {
                        poly2.busy = true;
                        checkRcv = rcvCount;
                        // The GD count restarts with each send, so a resend counts only its own
                        // replies.
                        checkRcvGDCnt = 0;
                        sPort.Write(strSTX + data + "\r");
                        Stopwatch1.Reset();
                        Stopwatch1.Start();
                        for (int i = 0; i < tout; i++)
                        {
                            Delay_ms(1);
                            if (checkRcv == 0)
                            {
                                // With four axes, three GD replies and one NG bring checkRcv to 0
                                // with checkRcvGDCnt at 3, so the result is ERR_SET_WAVE_ERROR.
                                if (checkRcvGDCnt == rcvCount)
                                    return (int)Polymsg.MSG_NO_ERROR;
                                else
                                    return (int)Polymsg.ERR_SET_WAVE_ERROR;
                            }
                        }
                    } while (count1-- > 0);
                    Stopwatch1.Stop();
                    ElapsedTime = Stopwatch1.ElapsedMilliseconds.ToString();
                    poly2.busy = false;
                    checkRcv = 0;
                    return (int)Polymsg.ERR_COMM_TIMEOUT;
                }
                checkRcv = 0;
                return (int)Polymsg.ERR_DEVICE_NOT_READY;
            }
            catch
            {
                return (int)Polymsg.ERR_DEVICE;
            }
        }

        // 폴리포트 버전을 읽는다.
        private int GetVersion()
        {
            try
            {
                if (sPort.IsOpen)
                {
                    // The VER reply stores its tokens 2 and 3 in codeName; it allows 300 polling
                    // steps, twice.
                    return (WriteCommand("1,?", 300, 1));
                }
                return (int)Polymsg.ERR_DEVICE_NOT_READY;
            }
            catch
            {
                return (int)Polymsg.ERR_DEVICE;
            }
        }

        // 폴리포트 정보를 읽는다.
        private int GetDeviceInfo()
        {
            try
            {
                if (sPort.IsOpen)
                {
                    // Parameters 100, 101 and 102 fill the serial, model and range, in that order.
                    // The first one that fails ends the chain with ERR_DEVICE.
                    if ((WriteCommand("1,PARM,100,?\r", 300, 1)) == (int)Polymsg.MSG_NO_ERROR)
                        if ((WriteCommand("1,PARM,101,?\r", 300, 1)) == (int)Polymsg.MSG_NO_ERROR)
                            if ((WriteCommand("1,PARM,102,?\r", 300, 1)) == (int)Polymsg.MSG_NO_ERROR)
                                return (int)Polymsg.MSG_NO_ERROR;
                }
                else
                    return (int)Polymsg.ERR_DEVICE_NOT_READY;
            }
            catch
            {

            }
            return (int)Polymsg.ERR_DEVICE;
        }

        // 폴리 모터들을 이동한다.
        private int GoPosAll(string f1, string f2, string f3, string f1w, string f2w, string f4w)
        {
            if (sPort.IsOpen)
            {
                // All six positions are sent even when the device has fewer axes. The reply count
                // follows deviceAxisCount.
                string sSend = "$,GOA," + f1 + "," + f2 + "," + f3 + "," + f1w + "," + f2w + "," + f4w;
                return WriteCommandAll(sSend, COMMAND_TIME_OUT, deviceAxisCount);
            }
            return 1;
        }
        private int GoPosAll(int f1, int f2, int f3, int f1w, int f2w, int f4w)
        {
            int iResult = checkEnable();
            if (iResult == 0)
            {
                // The same "$,GOA" command as the string overload, built from integer positions,
                // but only after checkEnable has passed.
                string sSend = "$,GOA," + f1.ToString() + "," + f2.ToString() + "," +
                    f3.ToString() + "," + f1w.ToString() + "," + f2w.ToString() + "," + f4w.ToString();
                return WriteCommandAll(sSend, COMMAND_TIME_OUT, deviceAxisCount);
            }
            return iResult;
        }

        // 폴리포트에 데이터를 쓴다.
        private int WriteData(string data)
        {
            if (sPort.IsOpen)
            {
                // Writes without an STX prefix and waits for no reply.
                sPort.Write(data + "\r");
            }
            return 0;
        }

        // 폴리포트 명령 프로토콜 처리.
        private void ProtocolPoly(string frame)
        {
            // The first token selects the handler. Each handler except POS decrements checkRcv, so
            // a frame with an unknown first token never completes a wait.
            string[] token = frame.Split(delimiterChars);
            if (token[0].StartsWith("POS"))
            {
                // POS frames carry the 1-based axis in token 1, the position in token 2 and the
                // status word in token 4. They clear busy but do not count as a reply.
                int iAxis = Convert.ToInt32(token[1]) - 1;
                int iPosVal = Convert.ToInt32(token[2]);
                int iSensorVal = Convert.ToInt32(token[4]);
                curPos[iAxis] = iPosVal;

                // A status word of 0x87 gives state 7 (status_running) with the in-position flag
                // set and no error flags.
                polyDeviceStatus[iAxis] = iSensorVal & MASK_sys_sta;
                if ((iSensorVal & MASK_servo_inpos) > 0) inposVal[iAxis] = 1; else inposVal[iAxis] = 0;
                if ((iSensorVal & MASK_servo_error) > 0) servoError[iAxis] = 1; else servoError[iAxis] = 0;
                if ((iSensorVal & MASK_sensor_error) > 0) sensorError[iAxis] = 1; else sensorError[iAxis] = 0;
                poly2.busy = false;
            }
            else if (token[0].StartsWith("VER"))
            {
                // Connection and GetDeviceList split this combined string again, taking element 1
                // as the firmware version.
                codeName = token[2] + "," + token[3];
                checkRcv--;
            }
            else if (token[0].StartsWith("PARM"))
            {
                // Only parameters 100, 101 and 102 are stored; any other number still counts as a
                // reply.
                switch (Convert.ToInt32(token[1]))
                {
                    case 100:
                        poly2.SerialNumber = token[3];
                        break;
                    case 101:
                        poly2.ModelName = token[3];
                        break;
                    case 102:
                        poly2.WaveRange = token[3];
                        break;
                }
                checkRcv--;
            }
            else if (token[0].StartsWith("STA"))
            {
                // The status is stored only for configured axes, but the reply always counts, so a
                // query to any axis completes.
                int iAxis = Convert.ToInt32(token[1]) - 1;
                if (polyDeviceAxisSetting[iAxis] > 0)
                {
                    int iSensorVal = Convert.ToInt32(token[2]);
                    polyDeviceStatus[iAxis] = iSensorVal & MASK_sys_sta;
                    if ((iSensorVal & MASK_servo_inpos) > 0) inposVal[iAxis] = 1; else inposVal[iAxis] = 0;
                    if ((iSensorVal & MASK_servo_error) > 0) servoError[iAxis] = 1; else servoError[iAxis] = 0;
                    if ((iSensorVal & MASK_sensor_error) > 0) sensorError[iAxis] = 1; else sensorError[iAxis] = 0;
                }
                checkRcv--;
            }
            else if (token[0].StartsWith("GET_DIM"))
            {
                // The level is token 2 of the reply; GetDimmingVal returns it.
                poly2.dimmingVal = Convert.ToInt32(token[2]);
                checkRcv--;
            }
            else if (token[0].StartsWith("GD"))
            {
                // Each GD both counts toward a move's success and clears busy.
                poly2.busy = false;
                checkRcvGDCnt++;
                checkRcv--;
            }
            else if (token[0].StartsWith("NG"))
            {
                // NG counts as a reply for the wait but not as a GD, which makes WriteCommandAll
                // report a failed move.
                poly2.busy = false;
                checkRcv--;
            }
        }

        // 메세지 코드에 따른 메세지 리스팅
        public string GetStringMsg(int code)
        {
            // Beyond returning text, this sets busy for some codes: it clears it for no-error,
            // connected, set-OK, ready and port-closed, and sets it for searching and
            // initializing. Calling it for display can therefore change whether the next command
            // is refused.
            string rStr = "";
            switch ((Polymsg)code)
            {
                case Polymsg.MSG_NO_ERROR:
                    rStr = "No error.";
                    poly2.busy = false;
                    break;

                case Polymsg.MSG_DEVICE_SEARCHING:
                    rStr = "Device searching ...";
                    poly2.busy = true;
                    break;

                case Polymsg.MSG_CONNCTION_OK:
                    rStr = "Device connected.";
                    poly2.busy = false;
                    break;

                case Polymsg.MSG_SET_WAVE_OK:
                    // msgRaman, set by the last wavelength or Raman call, picks the Raman wording.
                    // TML devices omit the FWHM because it comes from the table's band edges.
                    if (poly2.msgRaman)
                        rStr = String.Format("Successfully changed wavelength. Wavelength:{0},Center:{1},Bandwidth:{2}",
                                                poly2.commandWavelength.ToString("0.0"), poly2.commandCenterRaman.ToString("0"), poly2.commandBandwidth.ToString("0"));

                    else if (curDeviceType == deviceType.TML_wave)
                        rStr = String.Format("Successfully changed wavelength and FWHM. CWL:{0}",
                            poly2.commandWavelength.ToString("0.0"));
                    else
                        rStr = String.Format("Successfully changed wavelength and FWHM. CWL:{0} , FWHM:{1}",
                            poly2.commandWavelength.ToString("0.0"), poly2.commandFWHM.ToString("0"));
                    poly2.busy = false;
                    break;

                case Polymsg.MSG_DEVICE_INIT:
                    rStr = "Device initializing.";
                    poly2.busy = true;
                    break;

                case Polymsg.MSG_DEVICE_BUSY:
                    rStr = "Device busy.";
                    break;

                case Polymsg.MSG_DEVICE_READY:
                    rStr = "Device ready.";
                    poly2.busy = false;
                    break;

                case Polymsg.MSG_DEVICE_CLOSE_PORT:
                    rStr = "Device closed.";
                    poly2.busy = false;
                    break;

                case Polymsg.ERR_DEVICE_NOT_FOUND:
                    rStr = "ERRDV01 : Device not found. Please connect FWS-Poly.";
                    break;

                case Polymsg.ERR_DEVICE_FILE_NOT_FOUND:
                    rStr = "ERRDV02 : File not found.";
                    break;

                case Polymsg.ERR_DEVICE_FILE_ERROR:
                    rStr = "ERRDV03 : Device ini file error.";
                    break;

                case Polymsg.ERR_DEVICE_NOT_READY:
                    rStr = "ERRDV04: Device not ready.";
                    break;

                case Polymsg.ERR_DEVICE:
                    rStr = "ERRDV05: Error device.";
                    break;

                case Polymsg.ERR_DEVICE_ERROR_MODEL_NO:
                    rStr = string.Format("ERRDV06 : Device error. Please check user's manual. (Model No.{0})", iniModelName);
                    break;

                case Polymsg.ERR_DEVICE_ERROR_SERIAL_NO:
                    rStr = string.Format("ERRDV07 : Device error. Please check user's manual. (Serial No.{0})", iniSerialNumber);
                    break;

                case Polymsg.ERR_DEVICE_ERROR_WAVE_RANGE:
                    rStr = string.Format("ERRDV08 : Device error. Please check user's manual. (Wave Range.{0})", iniWaveRange);
                    break;

                case Polymsg.ERR_DEVICE_NOTCONNECTED:
                    rStr = "ERRDV09 : Device not connected.";
                    break;

                case Polymsg.ERR_COMM_CONN_ERROR:
                    rStr = "ERRDV10 : Connection error.";
                    break;

                case Polymsg.ERR_COMM_CONN_LOST:
                    rStr = "ERRDV11 : Communication error. Connection lost.";
                    break;

                case Polymsg.ERR_COMM_TIMEOUT:
                    rStr = "ERRDV12 : Communication error. Time out.";
                    break;

                case Polymsg.ERR_COMM_ERROR:
                    rStr = "ERRDV13 : Communication error.";
                    break;

                case Polymsg.ERR_NOT_FOUND_WAVE:
                    if (poly2.msgRaman)
                        rStr = String.Format("ERRDV21 : Out of range. Wavelength:{0},Center:{1},Bandwidth:{2}",
                                                poly2.commandWavelength.ToString("0.0"), poly2.commandCenterRaman.ToString("0"), poly2.commandBandwidth.ToString("0"));
                    else if (curDeviceType == deviceType.TML_wave)
                        rStr = String.Format("ERRDV21 : Out of range. CWL:{0}",
                        poly2.commandWavelength.ToString("0.0"));
                    else
                        rStr = String.Format("ERRDV21 : Out of range. CWL:{0} , FWHM:{1}",
                        poly2.commandWavelength.ToString("0.0"), poly2.commandFWHM.ToString("0"));
                    break;

                case Polymsg.ERR_SET_WAVE_ERROR:
                    if (poly2.msgRaman)
                        rStr = "ERRDV22 : Failed to change wavelength.";
                    else
                        rStr = "ERRDV22 : Failed to change wavelength and FWHM.";
                    break;

                case Polymsg.ERR_SET_DIMMING_VAL_ERROR:
                    rStr = "ERRDV23 : Dimming setting error.";
                    break;

                case Polymsg.ERR_FUNC_ERROR:
                    rStr = "ERRDV24 : Function error.";
                    break;

                default:
                    rStr = "Not found meassage.";
                    break;
            }
            return rStr;
        }
    }
}
