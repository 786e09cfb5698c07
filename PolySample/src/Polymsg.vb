''' <summary>
''' Status codes that are compared with ClassPoly's integer results. Zero and positive values report
''' success or device progress, and negative values report file, device, communication or wavelength
''' failures, which GetStringMsg turns into display text.
''' </summary>
Friend Enum Polymsg

    MSG_NO_ERROR = 0
    MSG_DEVICE_SEARCHING = 1
    MSG_CONNCTION_OK = 2
    MSG_SET_WAVE_OK = 3
    MSG_DEVICE_INIT = 4
    MSG_DEVICE_BUSY = 5
    MSG_DEVICE_READY = 6
    MSG_DEVICE_CLOSE_PORT = 10

    ERR_DEVICE_NOT_FOUND = -1
    ERR_DEVICE_FILE_NOT_FOUND = -2
    ERR_DEVICE_FILE_ERROR = -3
    ERR_DEVICE_NOT_READY = -4
    ERR_DEVICE = -5
    ERR_DEVICE_ERROR_MODEL_NO = -6
    ERR_DEVICE_ERROR_SERIAL_NO = -7
    ERR_DEVICE_ERROR_WAVE_RANGE = -8
    ERR_DEVICE_NOTCONNECTED = -9
    ERR_COMM_CONN_ERROR = -11
    ERR_COMM_CONN_LOST = -12
    ERR_COMM_TIMEOUT = -13
    ERR_COMM_ERROR = -14
    ERR_NOT_FOUND_WAVE = -21
    ERR_SET_WAVE_ERROR = -22
    ERR_SET_DIMMING_VAL_ERROR = -23
    ERR_FUNC_ERROR = -10
End Enum
