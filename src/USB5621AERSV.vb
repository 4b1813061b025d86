' Declares constants and native entry points from USB5621AE.dll for calibrating the device's
' analog input and output, reading and setting device identity values, native file access, and
' console and timing helpers. The file calls start with USB5621AE_FILE_Create, whose returned
' IntPtr is the hFile passed to the read, write, length, offset and release calls. The
' FILE_OPTMODE, FILE_BASEMODE and UNIT_TYPE constant groups give the integer codes passed as
' nOptMode, nBaseMode and nUnitType.
Option Explicit On
Namespace Sys
Friend Module USB5621AERSV

    '/////////////////////////////////////////////////////////////////////////////////////////
    '//USB5621AE_FILE_Create()
    '//USB5621AE_FILE_Read(-)
    '//USB5621AE_FILE_Write(-)
    '//USB5621AE_FILE_GetLength(-)
    '//USB5621AE_FILE_SetOffset(-)
    '//USB5621AE_FILE_Release(-)
    '//USB5621AE_FILE_GetDiskFreeBytes(-)
    '//nOptMode
    Public Const USB5621AE_FILE_OPTMODE_CREATE_NEW As Integer = &H1
    ''' <summary>
    ''' Only one of these opening modes is passed as nOptMode, so they are separate codes rather
    ''' than bit flags that can be combined.
    ''' </summary>
    Public Const USB5621AE_FILE_OPTMODE_CREATE_ALWAYS As Integer = &H2
    Public Const USB5621AE_FILE_OPTMODE_OPEN_EXISTING As Integer = &H3
    Public Const USB5621AE_FILE_OPTMODE_OPEN_ALWAYS As Integer = &H4
    '///////////////////////////////////////////////////////////////////////////////////////////
    '//USB5621AE_FILE_SetOffset(-)
    '//nBaseMode
    Public Const USB5621AE_FILE_BASEMODE_BEGIN As Integer = &H0
    ''' <summary>
    ''' The origin that USB5621AE_FILE_SetOffset measures nOffsetBytes from.
    ''' </summary>
    Public Const USB5621AE_FILE_BASEMODE_CURRENT As Integer = &H1
    Public Const USB5621AE_FILE_BASEMODE_END As Integer = &H2
    '/////////////////////////////////////////////////////////////////////////////////////////////
    '//USB5621AE_AUX_GetCPUTime(-)
    '//USB5621AE_AUX_DelayTime(-)
    '//nUnitType
    Public Const USB5621AE_UNIT_TYPE_NS As Integer = &H0
    ''' <summary>
    ''' Values count up from nanoseconds to days, and AUX is the highest value.
    ''' </summary>
    Public Const USB5621AE_UNIT_TYPE_US As Integer = &H1
    Public Const USB5621AE_UNIT_TYPE_MS As Integer = &H2
    Public Const USB5621AE_UNIT_TYPE_S As Integer = &H3
    Public Const USB5621AE_UNIT_TYPE_M As Integer = &H4
    Public Const USB5621AE_UNIT_TYPE_H As Integer = &H5
    Public Const USB5621AE_UNIT_TYPE_D As Integer = &H6
    Public Const USB5621AE_UNIT_TYPE_AUTO As Integer = &H7

    ''' <summary>
    ''' Each Boolean result reports whether the native call succeeded, so check it before relying on
    ''' any output argument.
    ''' </summary>
    Public Declare Function USB5621AE_AI_SelfCal Lib "USB5621AE.dll" (ByVal hDevice As IntPtr) As Boolean
    Public Declare Function USB5621AE_AO_EnableCal Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal bEnable As UInteger) As Boolean
    Public Declare Function USB5621AE_AO_SetCalOffset Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal nChannel As UInteger, ByVal nOffset As UInteger) As Boolean
    Public Declare Function USB5621AE_AO_SetCalGain Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal nChannel As UInteger, ByVal nGain As UInteger) As Boolean
    ''' <summary>
    ''' The offset and gain byte arrays are passed to native code as pointers to their first
    ''' elements, so allocate them before the call.
    ''' </summary>
    Public Declare Function USB5621AE_AO_ReadCalData Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal nChannel As UInteger, ByVal nOffset() As Byte, ByVal nGain() As Byte, ByVal nSampRangeCount As UInteger) As Boolean
    Public Declare Function USB5621AE_AO_WriteCalData Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal nChannel As UInteger, ByVal nOffset() As Byte, ByVal nGain() As Byte, ByVal nSampRangeCount As UInteger) As Boolean
    ''' <summary>
    ''' ByRef UInteger arguments are native output pointers, and their values are valid only after
    ''' the call returns True.
    ''' </summary>
    Public Declare Function USB5621AE_DEV_GetPhysIdx Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByRef pPhysIdx As UInteger) As Boolean
    Public Declare Function USB5621AE_DEV_SetPhysIdx Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal nPhysIdx As UInteger) As Boolean
    ''' <summary>
    ''' This single call returns the library, driver and firmware versions through three separate
    ''' output arguments.
    ''' </summary>
    Public Declare Function USB5621AE_DEV_GetVersion Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByRef pDllVer As UInteger, ByRef pDriverVer As UInteger, ByRef pFirmwareVer As UInteger) As Boolean
    Public Declare Function USB5621AE_DEV_GetSerialNum Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByRef pSerialNum As UInteger) As Boolean
    Public Declare Function USB5621AE_DEV_GetUserPID Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByRef pUserPID As UInteger) As Boolean
    Public Declare Function USB5621AE_DEV_SetUserPID Lib "USB5621AE.dll" (ByVal hDevice As IntPtr, ByVal nUserPID As UInteger) As Boolean
    ''' <summary>
    ''' The Declare statement and LPStr marshal the file name as an ANSI string, so characters
    ''' outside the ANSI code page may not survive the call.
    ''' </summary>
    Public Declare Function USB5621AE_FILE_Create Lib "USB5621AE.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal strFileName As String, ByVal nOptMode As Integer) As IntPtr
    ''' <summary>
    ''' The data buffer is an IntPtr, so the caller supplies unmanaged or pinned memory of at least
    ''' nSizeBytes.
    ''' </summary>
    Public Declare Function USB5621AE_FILE_Read Lib "USB5621AE.dll" (ByVal hFile As IntPtr, ByVal pDataBuffer As IntPtr, ByVal nSizeBytes As UInteger) As UInteger
    Public Declare Function USB5621AE_FILE_Write Lib "USB5621AE.dll" (ByVal hFile As IntPtr, ByVal pDataBuffer As IntPtr, ByVal nSizeBytes As UInteger) As UInteger
    Public Declare Function USB5621AE_FILE_GetLength Lib "USB5621AE.dll" (ByVal hFile As IntPtr) As ULong
    ''' <summary>
    ''' The offset is a signed 64-bit value, so it can hold negative offsets.
    ''' </summary>
    Public Declare Function USB5621AE_FILE_SetOffset Lib "USB5621AE.dll" (ByVal hFile As IntPtr, ByVal nOffsetBytes As Long, ByVal nBaseMode As Integer) As Boolean
    Public Declare Function USB5621AE_FILE_GetDiskFreeBytes Lib "USB5621AE.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal strDiskName As String) As ULong
    Public Declare Function USB5621AE_FILE_Release Lib "USB5621AE.dll" (ByVal hFile As IntPtr) As Boolean
    Public Declare Function USB5621AE_AUX_kbhit Lib "USB5621AE.dll" () As Boolean
    ''' <summary>
    ''' The key code comes back as a signed byte.
    ''' </summary>
    Public Declare Function USB5621AE_AUX_getch Lib "USB5621AE.dll" () As SByte
    Public Declare Function USB5621AE_AUX_DelayTime Lib "USB5621AE.dll" (ByVal nMicrosecond As UInteger) As Boolean
    ''' <summary>
    ''' The nUnitType argument takes one of the UNIT_TYPE constants, and pRetUnitType receives a
    ''' unit type back through its ByRef pointer.
    ''' </summary>
    Public Declare Function USB5621AE_AUX_GetCPUTime Lib "USB5621AE.dll" (ByVal nUnitType As Integer, ByRef pRetUnitType As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal strUnitType As String) As Double

End Module
End Namespace
