using System.Runtime.InteropServices;
using System;

namespace Sys
{
    /// <summary>
    /// Static P/Invoke declarations for the card's native driver; every entry point loads from the
    /// 64-bit DLL, so the host process must run as 64-bit.
    /// </summary>
    public class USB5621ARSV
    {
        //=== Static defined ===============================================

        // For File Create
        /// <summary>
        /// Pass one of these four values as nOptMode to USB5621A_FILE_Create; they run 1 to 4, so
        /// zero is not a valid mode.
        /// </summary>
        public const int USB5621A_FILE_OPTMODE_CREATE_NEW = 1;	//  Creates a new file. The function fails if a specified file exists.
        public const int USB5621A_FILE_OPTMODE_CREATE_ALWAYS = 2;	//  Creates a new file, always.							// If a file exists, the function overwrites the file, clears the existing attributes.
        public const int USB5621A_FILE_OPTMODE_OPEN_EXISTING = 3;	//	Opens the file. The function fails if the file does not exist.	
        public const int USB5621A_FILE_OPTMODE_OPEN_ALWAYS = 4;	//	Opens the file, always.	// If a file does not exist, the system creates a file with a file length of zero.

        // For File
        /// <summary>
        /// Base positions for USB5621A_FILE_SetOffset; the signed Int64 offset is counted from the
        /// chosen base, so a negative value with END steps back from the file end.
        /// </summary>
        public const int USB5621A_FILE_BASEMODE_BEGIN = 0;
        public const int USB5621A_FILE_BASEMODE_CURRENT = 1;
        public const int USB5621A_FILE_BASEMODE_END = 2;


        // For Time Unit Define
        /// <summary>
        /// Time units for USB5621A_USB5621A_AUX_GetCPUTime, ordered from smallest to largest.
        /// </summary>
        public const int USB5621A_UNIT_TYPE_NS = 0;
        public const int USB5621A_UNIT_TYPE_US = 1;
        public const int USB5621A_UNIT_TYPE_MS = 2;
        public const int USB5621A_UNIT_TYPE_S = 3;
        public const int USB5621A_UNIT_TYPE_M = 4;
        public const int USB5621A_UNIT_TYPE_H = 5;
        public const int USB5621A_UNIT_TYPE_D = 6;

        /// <summary>
        /// AUTO sits after the fixed units, so range checks written as "&lt;= D" leave it out.
        /// </summary>
        public const int USB5621A_UNIT_TYPE_AUTO = 7;


        //=== Import function area =========================================
        ////////////////object function/////////////

        // Analog Output
        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AO_EnableCal(IntPtr hDevice, bool bEnable);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AO_SetCalOffset(IntPtr hDevice, UInt32 nChannel, UInt32 nOffset);

        /// <summary>
        /// Gain is set per channel, separately from the offset above.
        /// </summary>
        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AO_SetCalGain(IntPtr hDevice, UInt32 nChannel, UInt32 nGain);

        /// <summary>
        /// The offset and gain arrays are filled by the driver; size them for nSampRangeCount
        /// ranges before the call.
        /// </summary>
        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AO_ReadCalData(IntPtr hDevice, UInt32 nChannel, byte[] nOffset, byte[] nGain, UInt32 nSampRangeCount);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AO_WriteCalData(IntPtr hDevice, UInt32 nChannel, byte[] nOffset, byte[] nGain, UInt32 nSampRangeCount);


        // Device Attribute
        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_DEV_GetPhysIdx(IntPtr hDevice, ref UInt32 pPhysIdx);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_DEV_SetPhysIdx(IntPtr hDevice, UInt32 nPhysIdx);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_DEV_GetVersion(IntPtr hDevice, ref UInt32 pDllVer, ref UInt32 pDriverVer, ref UInt32 pFirmwareVer);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_DEV_GetSerialNum(IntPtr hDevice, ref UInt32 pSerialNum);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_DEV_GetUserPID(IntPtr hDevice, ref UInt32 pUserPID);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_DEV_SetUserPID(IntPtr hDevice, UInt32 nUserPID);


        // File Operation
        [DllImport("USB5621A_64.DLL")]
        public static extern IntPtr USB5621A_FILE_Create(string strFileName, int nOptMode);

        /// <summary>
        /// The buffer is an unmanaged pointer, so managed memory must be pinned or allocated with
        /// Marshal for the whole call; the return value is the byte count.
        /// </summary>
        [DllImport("USB5621A_64.DLL")]
        public static extern UInt32 USB5621A_FILE_Read(IntPtr hFile, IntPtr pDataBuffer,
                        UInt32 nSizeBytes);

        [DllImport("USB5621A_64.DLL")]
        public static extern UInt32 USB5621A_FILE_Write(IntPtr hFile, IntPtr pDataBuffer,
                        UInt32 nSizeBytes);

        [DllImport("USB5621A_64.DLL")]
        public static extern UInt64 USB5621A_FILE_GetLength(IntPtr hFile);

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_FILE_SetOffset(IntPtr hFile, Int64 nOffsetBytes, int nBaseMode);

        [DllImport("USB5621A_64.DLL")]
        public static extern UInt64 USB5621A_FILE_GetDiskFreeBytes(string strDiskName);

        /// <summary>
        /// Every handle from USB5621A_FILE_Create should be released here once.
        /// </summary>
        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_FILE_Release(IntPtr hFile);



        // Miscellaneous Functions
        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AUX_kbhit();

        [DllImport("USB5621A_64.DLL")]
        public static extern SByte USB5621A_AUX_getch();

        [DllImport("USB5621A_64.DLL")]
        public static extern bool USB5621A_AUX_DelayTime(UInt32 nMicrosecond);

        /// <summary>
        /// The driver writes the unit name into the strUnitType buffer, sized by the caller.
        /// </summary>
        [DllImport("USB5621A_64.DLL")]
        public static extern double USB5621A_USB5621A_AUX_GetCPUTime(int nUnitType, ref int pRetUnitType, SByte[] strUnitType);
    }

}
