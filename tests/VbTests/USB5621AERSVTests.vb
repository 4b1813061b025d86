Imports System.Runtime.InteropServices
Imports Xunit
Imports Sys.USB5621AE
Imports Sys.USB5621AERSV

Namespace Sys.Tests
''' <summary>
''' The Visual Basic module's calls on a card created through the C# declarations.
''' </summary>
Public Class USB5621AERSVTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each fact, so every test opens its own card
    ''' here and works against it through this handle.
    ''' </summary>
    Private ReadOnly hDevice As IntPtr = USB5621AE_DEV_CreateA("127.0.0.1", 1000, 1000)

    ''' <summary>
    ''' xUnit calls Dispose after each fact, including a failed one, so the card opened for that
    ''' test is always released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        USB5621AE_DEV_Release(hDevice)
    End Sub

    <Fact>
    Public Sub SelfCalRunsOnlyOnAnIdleCardAndCalDataIsKept()
        ' ResetParam fills the parameter structure before InitTask uses it.
        Dim param As New USB5621AE_AI_PARAM()
        Assert.True(USB5621AE_AI_ResetParam(hDevice, param))
        Assert.True(USB5621AE_AI_InitTask(hDevice, param, IntPtr.Zero))
        ' SelfCal is expected to succeed before the task starts, fail while it runs, and succeed
        ' again once it is stopped.
        Assert.True(USB5621AE_AI_SelfCal(hDevice))
        Assert.True(USB5621AE_AI_StartTask(hDevice))
        Assert.False(USB5621AE_AI_SelfCal(hDevice))
        Assert.True(USB5621AE_AI_StopTask(hDevice))
        Assert.True(USB5621AE_AI_SelfCal(hDevice))
        USB5621AE_AI_ReleaseTask(hDevice)

        Dim nOffset As Byte() = {10, 20, 30}, nGain As Byte() = {40, 50, 60}
        Dim nOffsetRead(2) As Byte, nGainRead(2) As Byte
        ' Calibration is enabled and channel 0's offset and gain are set before the calibration
        ' arrays are written.
        Assert.True(USB5621AE_AO_EnableCal(hDevice, 1))
        Assert.True(USB5621AE_AO_SetCalOffset(hDevice, 0, 7))
        Assert.True(USB5621AE_AO_SetCalGain(hDevice, 0, 8))
        ' The three offset and three gain bytes written to channel 0 must come back unchanged,
        ' which shows the card keeps them.
        Assert.True(USB5621AE_AO_WriteCalData(hDevice, 0, nOffset, nGain, 3))
        Assert.True(USB5621AE_AO_ReadCalData(hDevice, 0, nOffsetRead, nGainRead, 3))
        Assert.Equal(nOffset, nOffsetRead)
        Assert.Equal(nGain, nGainRead)
        ' The same arrays are expected to be rejected for channel 2.
        Assert.False(USB5621AE_AO_WriteCalData(hDevice, 2, nOffset, nGain, 3))
    End Sub

    <Fact>
    Public Sub AttributesAreKeptByTheCard()
        Dim nValue As UInteger, nDll As UInteger, nDriver As UInteger, nFirmware As UInteger
        Assert.True(USB5621AE_DEV_SetPhysIdx(hDevice, 3))
        ' The getters return their values through ByRef arguments, so nValue is overwritten by
        ' each call.
        Assert.True(USB5621AE_DEV_GetPhysIdx(hDevice, nValue))
        Assert.Equal(3UI, nValue)
        Assert.True(USB5621AE_DEV_SetUserPID(hDevice, &HBEEFUI))
        Assert.True(USB5621AE_DEV_GetUserPID(hDevice, nValue))
        Assert.Equal(&HBEEFUI, nValue)
        Assert.True(USB5621AE_DEV_GetVersion(hDevice, nDll, nDriver, nFirmware))
        Assert.True(USB5621AE_DEV_GetSerialNum(hDevice, nValue))
        ' A zero handle must make the call return False rather than report a serial number.
        Assert.False(USB5621AE_DEV_GetSerialNum(IntPtr.Zero, nValue))
    End Sub

    <Fact>
    Public Sub FilesWriteAndReadTheCallersBuffer()
        Dim strFileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim nData(19) As Byte, nBack(19) As Byte, nExpected(19) As Byte
        For i As Integer = 0 To 19
            nData(i) = CByte(i + 1)
            ' Reading 12 bytes from offset 5 gets file bytes 5 to 16, which hold i+1 = 6 to 17. So
            ' nBack(0) = 6, nBack(11) = 17, and bytes 12 to 19 keep the &HFF fill.
            nExpected(i) = If(i < 12, CByte(i + 6), CByte(&HFF))
        Next
        Dim pData As IntPtr = Marshal.AllocHGlobal(20), pBack As IntPtr = Marshal.AllocHGlobal(20)
        Try
            Marshal.Copy(nData, 0, pData, 20)
            Marshal.Copy(Enumerable.Repeat(CByte(&HFF), 20).ToArray(), 0, pBack, 20)
            ' The GUID name does not exist yet, so OPEN_EXISTING is expected to return a handle of
            ' -1. OPEN_ALWAYS then creates the file.
            Assert.Equal(New IntPtr(-1), USB5621AE_FILE_Create(strFileName, USB5621AE_FILE_OPTMODE_OPEN_EXISTING))
            Dim hFile As IntPtr = USB5621AE_FILE_Create(strFileName, USB5621AE_FILE_OPTMODE_OPEN_ALWAYS)
            Assert.Equal(20UI, USB5621AE_FILE_Write(hFile, pData, 20))
            Assert.Equal(20UL, USB5621AE_FILE_GetLength(hFile))
            Assert.True(USB5621AE_FILE_SetOffset(hFile, 5, USB5621AE_FILE_BASEMODE_BEGIN))
            Assert.Equal(12UI, USB5621AE_FILE_Read(hFile, pBack, 12))
            Assert.True(USB5621AE_FILE_Release(hFile))
            Marshal.Copy(pBack, nBack, 0, 20)
            Assert.Equal(nExpected, nBack)
            ' The file on disk must still hold all 20 bytes written, since the read did not change
            ' it.
            Assert.Equal(nData, IO.File.ReadAllBytes(strFileName))
        Finally
            ' The unmanaged buffers are freed and the temporary file is deleted even when an
            ' assertion above fails.
            Marshal.FreeHGlobal(pData)
            Marshal.FreeHGlobal(pBack)
            IO.File.Delete(strFileName)
        End Try
        Assert.True(USB5621AE_FILE_GetDiskFreeBytes(IO.Path.GetTempPath()) > 0UL)
    End Sub

    <Fact>
    Public Sub DelayAndCpuTimeAgree()
        Dim nRetUnit As Integer = -1
        Dim fStart As Double = USB5621AE_AUX_GetCPUTime(USB5621AE_UNIT_TYPE_US, nRetUnit, "u")
        Assert.True(USB5621AE_AUX_DelayTime(20000))
        ' The elapsed time must be at least 20000 microseconds. The upper bound of one second
        ' leaves room for scheduling delays.
        Assert.InRange(USB5621AE_AUX_GetCPUTime(USB5621AE_UNIT_TYPE_US, nRetUnit, "u") - fStart, 20000, 1000000)
        Assert.Equal(USB5621AE_UNIT_TYPE_US, nRetUnit)
        ' In AUTO mode the unit is reported back through nRetUnit and must fall between the
        ' seconds and days constants.
        Assert.True(USB5621AE_AUX_GetCPUTime(USB5621AE_UNIT_TYPE_AUTO, nRetUnit, "") >= 1)
        Assert.InRange(nRetUnit, USB5621AE_UNIT_TYPE_S, USB5621AE_UNIT_TYPE_D)
        ' Unit code 8 is expected to make the call return 0.
        Assert.Equal(0, USB5621AE_AUX_GetCPUTime(8, nRetUnit, ""))
    End Sub
End Class
End Namespace
