using System;
using System.Runtime.InteropServices;

namespace RalleRia {
    [GuidAttribute("3A85CDB3-F26D-4794-B1F5-9F5A21CF4F4D")]
    public interface CPoly {

        /// <summary>
        /// Disconnect the COM and clear any pointers. 
        /// </summary>
        int Disconnect();


        /// <summary>
        /// Connects to the device. 
        /// </summary>
        int PolyConnect(String path);

        /// <summary>
        /// Gets device status.
        /// </summary>
        int GetDeviceStatus();

        /// <summary>
        /// Gets whether the device is enabled.
        /// </summary>
        bool GetDeviceEnabled();

        /// <summary>
        /// Gets the COM port number.
        /// </summary>
        string GetComPortNumber();

        /// <summary>
        /// Gets device information.
        /// </summary>
        int GetInforData(ref string model, ref string serial, ref string range);


        /// <summary>
        /// 사용 파장을 설정한다.
        /// </summary>
        int SetWavelength(String CW, String FWHM);

        /// <summary>
        /// 파장을 설정한다
        /// </summary>
        int SetWavelength(double CW, double FWHM);

        /// <summary>
        /// Read Wavelength (nm : centwave,left,right,Fwhw)
        /// </summary>
        int GetCurrentWavelength(ref string sw, ref string cw, ref string lw, ref string fwhm);

        /// <summary>
        /// Go Filters to Blank Position
        /// </summary>
        int GoBlankPosition();


        /// <summary>
        /// 자동으로 조사될 파장의 범위(start ~ end)를 지정한다. step은 1, 0.1, 0.01 을 지원하며 이 값을 이용하여 자동으로 조사되며 자동으로 스캔할 파장의 범위는 0.1 nm step으로 변화시키면서 스캔한다. delay는 스캔(1 step 변화가 이루어진 후) 후 측정한 결과값 Intensity를 Return하는 시간을 조정할 수 있다. 자동으로 스캔되는 최대 구간은 현재 Filter의 Full Band Width와 1/10 The Full Band Width이다.
        /// </summary>
        /// <param name="repeat">repeat만큼 반복</param>
        int ScanWavelength(double start, double end, int fwhm, double step, double delay, uint repeat);

        int ScanWavelength(double start, double end, int fwhm, double step, double delay);

        int ScanWavelength(double start, double end, double step, double delay, uint repeat);

        int ScanWavelength(double start, double end, double step, double delay);

        int ScanWavelengthRaman(int wavelength, int start, int end, int bandwidth, int step, double delay, uint repeat);

        int ScanWavelengthRaman(int wavelength, int start, int end, int bandwidth, int step, double delay);

        int DeviceReset();

        int GetDeviceList(ref string deviceList);

        int GetCurrentRaman(ref int CenterRaman, ref int BandwidthRaman, ref int StartPoint, ref int EndPoint, ref int BandwidthLeft, ref int BandwidtRight);


        int SetRamanStokes(double iExcWavelength, int iCenterRaman, int iBandwidthRaman);

        int SetAntiRamanStokes(double iExcWavelength, int iCenterRaman, int iBandwidthRaman);


        int DimmingControl(UInt32 dimVal);

        String GetDllVer();

        int GetDimmingVal();

    }

}
