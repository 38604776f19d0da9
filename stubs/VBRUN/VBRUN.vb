' Stand-in for VBRUN, the Visual Basic 6 runtime type library (its interop assembly can't be had):
' the two enumerations that 031_cyvilor ctrl_lv calls, with the VB6 bit values.
Namespace VBRUN
    Public Enum MouseButtonConstants
        vbLeftButton = 1
        vbRightButton = 2
        vbMiddleButton = 4
    End Enum

    Public Enum ShiftConstants
        vbShiftMask = 1
        vbCtrlMask = 2
        vbAltMask = 4
    End Enum
End Namespace
