namespace RalleRia
{
    /// <summary>
    /// This enumerated type is used to define status and error messages.
    /// error code : Dll, devices와 관련된 Error message
    /// </summary>
    internal enum Polymsg
    {
        MSG_NO_ERROR = 0,               // number : 0
        MSG_DEVICE_SEARCHING,           // number : 1
        MSG_CONNCTION_OK,               // number : 2
        MSG_SET_WAVE_OK,           // number : 3
        MSG_DEVICE_INIT,                // number : 4
        MSG_DEVICE_BUSY,                // number : 5
        MSG_DEVICE_READY,               // number : 6
        MSG_DEVICE_CLOSE_PORT = 10,

        ERR_DEVICE_NOT_FOUND = -1,      // PD-FL1이 연결되어 있지 않을 때
        ERR_DEVICE_FILE_NOT_FOUND = -2, // PD-FL1의 범위를 지정하는 파일.bin이 없을 때
        ERR_DEVICE_FILE_ERROR = -3,       // PD-FL1의 범위를 지정하는 파일.bin이 내용이 없을 때
        ERR_DEVICE_NOT_READY = -4,       // PD-FL1가 이미 사용 중일 때
        ERR_DEVICE = -5,                   // PD-FL1 Error(Undefined!)
        ERR_DEVICE_ERROR_MODEL_NO = -6,      // 지정된 모델명이 ini파일이 없을 때
        ERR_DEVICE_ERROR_SERIAL_NO = -7,       // Fitler Exec 설정할 때 Serial번호가 다를  때
        ERR_DEVICE_ERROR_WAVE_RANGE = -8,
        ERR_DEVICE_NOTCONNECTED = -9,
        ERR_FUNC_ERROR = -10,

        ERR_COMM_CONN_ERROR = -11,           // COM포트에 연결되어 있지 않을 때
        ERR_COMM_CONN_LOST = -12,        // 동작 도중 케이블이 빠져 연결이 끊겼을 때
        ERR_COMM_TIMEOUT = -13,              // 통신에 장애가 있을 때 
        ERR_COMM_ERROR = -14,

        ERR_NOT_FOUND_WAVE = -21,       // 사용할 수 없는 파장으로 설정 시
        ERR_SET_WAVE_ERROR = -22,       // 파장을 설정하는 도중에 에러 발생시.
        ERR_SET_DIMMING_VAL_ERROR = -23,       // DimmingControl을 하는 도중에 에러 발생시.
        ERR_MODULE_NOT_ENABLED = -24,  // FindWave: a table row that cannot be read
    }
}
