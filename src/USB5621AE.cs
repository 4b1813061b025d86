/*
 * Exposes a native data-acquisition library to managed code through P/Invoke declarations, along
 * with the integer codes and sequential-layout structs that its entry points read and fill. One of
 * the two Create calls returns a device handle as an IntPtr. That handle is the first argument to
 * every device, analog-input, analog-output, counter and digital I/O call, and DEV_Release takes
 * it at the end. Configuration and results travel in structs passed by ref, so their field order,
 * widths and alignment must match what the native side expects. The constants are the values
 * callers put into those struct fields or pass as port, line, gain and range arguments.
 */
using System;
using System.Runtime.InteropServices;

namespace Sys
{
    /// <summary>
    /// The class has no instance fields, only constants, static externs and nested structs, so
    /// every call is made through the class name, for example
    /// USB5621AE.USB5621AE_AI_StartTask(hDevice).
    /// </summary>
    public class USB5621AE
    {
        #region constant definition
        // Resource count
        public const int USB5621AE_AI_MAX_CHANNELS = 16;
        /// <summary>
        /// There are two analog-output channels, one for each inline entry CHParam0 and CHParam1 in
        /// USB5621AE_AO_PARAM. Likewise, the analog-input count of sixteen matches CHParam0 through
        /// CHParam15 in USB5621AE_AI_PARAM.
        /// </summary>
        public const int USB5621AE_AO_MAX_CHANNELS = 2;
        /// <summary>
        /// The two ports are numbered 0 and 1 by the USB5621A_DIO_PORT constants. That number is
        /// the nPort argument of every DIO call.
        /// </summary>
        public const int USB5621AE_DIO_MAX_PORTS = 2;
        /// <summary>
        /// Each port has eight lines, so the nLine index given to DIO_ReadLine and DIO_WriteLine
        /// runs from 0 to 7.
        /// </summary>
        public const int USB5621AE_DIO_PORT0_MAX_LINES = 8;
        public const int USB5621AE_DIO_PORT1_MAX_LINES = 8;
        // Selection of port
        public const int USB5621A_DIO_PORT0 = 0;  //Ports to port 7
        public const int USB5621A_DIO_PORT1 = 1;  //Ports to port 15
        // Gain setting
        public const int USB5621AE_AI_SAMPGAIN_1MULT = 0;
        /// <summary>
        /// A gain code is an index from 0 to 3, not the factor itself; for example, 8MULT is code
        /// 3. It goes into USB5621AE_AI_CH_PARAM.nSampleGain or the nSampleGain argument of
        /// AI_GetVoltGainInfo.
        /// </summary>
        public const int USB5621AE_AI_SAMPGAIN_2MULT = 1;
        public const int USB5621AE_AI_SAMPGAIN_4MULT = 2;
        public const int USB5621AE_AI_SAMPGAIN_8MULT = 3;
        // Measurement type
        public const int USB5621AE_AI_REFGND_RSE = 0;
        /// <summary>
        /// Reference-ground codes go into USB5621AE_AI_CH_PARAM.nRefGround, so each channel entry
        /// carries its own code instead of the task holding one.
        /// </summary>
        public const int USB5621AE_AI_REFGND_NRSE = 1;
        public const int USB5621AE_AI_REFGND_DIFF = 2;
        // Channel scan mode
        public const int USB5621AE_AI_CHAN_SCANMODE_CONTINUOUS = 0;
        /// <summary>
        /// Scan-mode codes go into nChanScanMode of USB5621AE_AI_PARAM. The struct holds
        /// nGroupLoops and nGroupInterval right after it.
        /// </summary>
        public const int USB5621AE_AI_CHAN_SCANMODE_GROUP = 1;
        // Connection method
        public const int USB5621AE_AI_SAMPSIGNAL_AI = 0;
        /// <summary>
        /// Sample-signal codes go into nSampleSignal. That field is held once in
        /// USB5621AE_AI_PARAM, not in each channel entry.
        /// </summary>
        public const int USB5621AE_AI_SAMPSIGNAL_0V = 1;
        public const int USB5621AE_AI_SAMPSIGNAL_2D5V = 2;
        public const int USB5621AE_AI_SAMPSIGNAL_5V = 3;
        // Voltage range definition
        public const int USB5621AE_AI_SAMPRANGE_N10_P10V = 0;  //-10.0V ~ +10.0V
        /// <summary>
        /// These input range codes, 0 to 4, go into nSampleRange of USB5621AE_AI_PARAM, which holds
        /// a single range for the whole task. They are also the nSampleRange argument of
        /// AI_GetVoltRangeInfo.
        /// </summary>
        public const int USB5621AE_AI_SAMPRANGE_N5_P5V = 1;  //-5.0V ~ +5.0V
        public const int USB5621AE_AI_SAMPRANGE_N2D5_P2D5V = 2;  //-2.5V ~ +2.5V
        public const int USB5621AE_AI_SAMPRANGE_0_P10V = 3;  //0V ~ +10.0V
        public const int USB5621AE_AI_SAMPRANGE_0_P5V = 4;  //0V ~ +5V
        // Acquisition mode definition
        public const int USB5621AE_AI_SAMPMODE_ONE_DEMAND = 0;
        /// <summary>
        /// Acquisition-mode codes go into nSampleMode of USB5621AE_AI_PARAM. The values are 0, 2
        /// and 3 with no 1, so code that indexes a table by mode cannot assume they are contiguous.
        /// </summary>
        public const int USB5621AE_AI_SAMPMODE_FINITE = 2;
        public const int USB5621AE_AI_SAMPMODE_CONTINUOUS = 3;
        // Clock source
        public const int USB5621AE_AI_CLKSRC_LOCAL = 0;
        /// <summary>
        /// Clock-source codes go into nClockSource of USB5621AE_AI_PARAM.
        /// </summary>
        public const int USB5621AE_AI_CLKSRC_CLKIN = 1;
        // Trigger direction definition
        public const int USB5621AE_AI_TRIGDIR_FALLING = 0;
        /// <summary>
        /// Direction codes go into nDTriggerDir and nATriggerDir of USB5621AE_AI_PARAM. The
        /// matching enable fields bDTriggerEn and bATriggerEn are uints, so they are set to 0 or 1
        /// rather than a C# bool.
        /// </summary>
        public const int USB5621AE_AI_TRIGDIR_RISING = 1;
        public const int USB5621AE_AI_TRIGDIR_CHANGE = 2;
        // Trigger polarity definition
        public const int USB5621AE_AI_POLAR_BIPOLAR = 0;
        /// <summary>
        /// Polarity codes are compared with nPolarity in the USB5621AE_AI_VOLT_RANGE_INFO that
        /// AI_GetVoltRangeInfo fills.
        /// </summary>
        public const int USB5621AE_AI_POLAR_UNIPOLAR = 1;
        // Sample voltage range definition
        public const int USB5621AE_AO_SAMPRANGE_0_P5V = 0;  //0V ~ +5V
        /// <summary>
        /// Output range codes are numbered separately from the input ones. Code 0 means 0 to +5 V
        /// here but -10 to +10 V for input, so an AI code cannot be reused as an AO code. These
        /// codes go into nSampleRange of each USB5621AE_AO_CH_PARAM.
        /// </summary>
        public const int USB5621AE_AO_SAMPRANGE_0_P10V = 1;  //0V ~ +10V
        public const int USB5621AE_AO_SAMPRANGE_0_P10D8V = 2;  //0V ~ +10.8V
        public const int USB5621AE_AO_SAMPRANGE_N5_P5V = 3;  //-5V ~ +5V
        public const int USB5621AE_AO_SAMPRANGE_N10_P10V = 4;  //-10V ~ +10V
        public const int USB5621AE_AO_SAMPRANGE_N10D8_P10D8V = 5;  //-10.8V ~ +10.8V
        // Sample type
        public const int USB5621AE_AO_SAMPMODE_ONE_DEMAND = 0;
        /// <summary>
        /// Output mode codes go into nSampleMode of USB5621AE_AO_PARAM. Codes 0, 2 and 3 have the
        /// same values as the input ONE_DEMAND, FINITE and CONTINUOUS codes.
        /// </summary>
        public const int USB5621AE_AO_SAMPMODE_ONE_HWTIMED = 1;
        public const int USB5621AE_AO_SAMPMODE_FINITE = 2;
        public const int USB5621AE_AO_SAMPMODE_CONTINUOUS = 3;
        // Clock source
        public const int USB5621AE_AO_CLKSRC_LOCAL = 0;
        /// <summary>
        /// Clock-source codes go into nClockSource of USB5621AE_AO_PARAM.
        /// </summary>
        public const int USB5621AE_AO_CLKSRC_CLKIN = 1;
        // Trigger direction definition
        public const int USB5621AE_AO_TRIGDIR_FALLING = 0;
        /// <summary>
        /// Direction codes go into nDTriggerDir and nATriggerDir of USB5621AE_AO_PARAM.
        /// </summary>
        public const int USB5621AE_AO_TRIGDIR_RISING = 1;
        public const int USB5621AE_AO_TRIGDIR_CHANGE = 2;
        // Trigger polarity definition
        public const int USB5621AE_AO_POLAR_BIPOLAR = 0;
        /// <summary>
        /// Output polarity codes are compared with nPolarity of USB5621AE_AO_VOLT_RANGE_INFO.
        /// </summary>
        public const int USB5621AE_AO_POLAR_UNIPOLAR = 1;
        // The gate mode
        public const uint USB5621AE_CTR_GATEMODE_POSITIVE_0 = 0;
        /// <summary>
        /// Gate-mode codes are declared uint, unlike the int codes above, and are assigned to
        /// USB5621AE_CTR_PARAM.nGateMode. The int codes also assign to the uint struct fields
        /// without a cast, because an int constant that is within range converts implicitly.
        /// </summary>
        public const uint USB5621AE_CTR_GATEMODE_RISING_1 = 1;
        public const uint USB5621AE_CTR_GATEMODE_POSITIVE_2 = 2;
        public const uint USB5621AE_CTR_GATEMODE_POSITIVE_3 = 3;
        public const uint USB5621AE_CTR_GATEMODE_POSITIVE_4 = 4;
        public const uint USB5621AE_CTR_GATEMODE_RISING_5 = 5;
        // Error defination
        public const uint ERROR_NO_AVAILABLE_SAMPS = 0xE0000001;
        /// <summary>
        /// The error codes are uint because literals such as 0xE0000001 exceed int.MaxValue.
        /// Comparing one with an int value therefore needs an unchecked cast to uint first.
        /// </summary>
        public const uint ERROR_TASK_FAIL = 0xE0000002;
        public const uint ERROR_RATE_OVER_RANGE = 0xE0000003;
        // device
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern IntPtr USB5621AE_DEV_CreateA(String strIPAddr, int nSendTimeout, int nRecvTimeout);
        /// <summary>
        /// CreateW marshals the address as a UTF-16 LPWStr. CreateA above sets neither CharSet nor
        /// MarshalAs, so DllImport's default Ansi CharSet passes its string as an 8-bit LPStr. Both
        /// return the device handle as an IntPtr.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern IntPtr USB5621AE_DEV_CreateW([MarshalAs(UnmanagedType.LPWStr)] String strIPAddr, int nSendTimeout, int nRecvTimeout);

        /// <summary>
        /// The network-config calls take their struct by ref, so the native side gets a pointer to
        /// the caller's struct. The A calls pair with DEVICE_NET_INFO_A and the W calls with
        /// DEVICE_NET_INFO_W, and the two cannot be swapped.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_GetNetCfgA(IntPtr hDevice, ref DEVICE_NET_INFO_A pNetInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_GetNetCfgW(IntPtr hDevice, ref DEVICE_NET_INFO_W pNetInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_SetNetCfgA(IntPtr hDevice, ref DEVICE_NET_INFO_A pNetInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_SetNetCfgW(IntPtr hDevice, ref DEVICE_NET_INFO_W pNetInfo);
        /// <summary>
        /// Every bool result in this class uses the default bool marshalling, a 4-byte Win32 BOOL,
        /// so any nonzero native value reads as true.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DEV_Release(IntPtr hDevice);
        // The analog input operation
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_InitTask(IntPtr hDevice, ref USB5621AE_AI_PARAM pAIParam, IntPtr pSampEvent);
        /// <summary>
        /// No task handle is passed anywhere: an analog-input task is identified only by the device
        /// handle. InitTask above takes the USB5621AE_AI_PARAM by ref along with an IntPtr event
        /// argument, and StartTask takes nothing else.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_StartTask(IntPtr hDevice);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_SendSoftTrig(IntPtr hDevice);
        /// <summary>
        /// GetStatus fills USB5621AE_AI_STATUS in place. Its nAvailSampsPerChan can be checked
        /// before a read to choose nReadSampsPerChan.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_GetStatus(IntPtr hDevice, ref USB5621AE_AI_STATUS pAIStatus);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_WaitUntilTaskDone(IntPtr hDevice, double fTimeout);
        /// <summary>
        /// ReadAnalog fills a double[] that the caller allocates. A blittable array is pinned and
        /// passed as a pointer to its first element, so its length is not sent. The array must be
        /// large enough for the request made through nReadSampsPerChan. The two ref uints return
        /// results, so the caller passes uint variables.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_ReadAnalog(IntPtr hDevice, double[] fAnlgArray, uint nReadSampsPerChan, ref uint pSampsPerChanRead, ref uint pAvailSampsPerChan, double fTimeout);
        /// <summary>
        /// ReadBinary takes the same arguments as ReadAnalog, but its buffer is a ushort[] instead
        /// of a double[].
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_ReadBinary(IntPtr hDevice, ushort[] nBinArray, uint nReadSampsPerChan, ref uint pSampsPerChanRead, ref uint pAvailSampsPerChan, double fTimeout);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_StopTask(IntPtr hDevice);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_ReleaseTask(IntPtr hDevice);
        /// <summary>
        /// Each info call fills a struct passed by ref. GetVoltRangeInfo and GetVoltGainInfo also
        /// take a channel number and a range or gain code from the constants above.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_GetMainInfo(IntPtr hDevice, ref USB5621AE_AI_MAIN_INFO pMainInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_GetVoltRangeInfo(IntPtr hDevice, uint nChannel, uint nSampleRange, ref USB5621AE_AI_VOLT_RANGE_INFO pRangeInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_GetVoltGainInfo(IntPtr hDevice, uint nChannel, uint nSampleGain, ref USB5621AE_AI_VOLT_GAIN_INFO pGainInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_GetRateInfo(IntPtr hDevice, ref USB5621AE_AI_SAMP_RATE_INFO pRateInfo);
        /// <summary>
        /// ScaleBinToVolt takes no device handle; its inputs are the range info already filled by
        /// AI_GetVoltRangeInfo and a raw gain pointer. pGainInfo is an IntPtr rather than a ref, so
        /// the caller marshals a USB5621AE_AI_VOLT_GAIN_INFO itself, for example with
        /// Marshal.AllocHGlobal and Marshal.StructureToPtr. nBinArray is a ref Int16, so passing
        /// ref codes[0] hands over the address of the first element of an Int16 array.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_ScaleBinToVolt(ref USB5621AE_AI_VOLT_RANGE_INFO pRangeInfo, IntPtr pGainInfo, double[] fVoltArray, ref Int16 nBinArray, uint nScaleSamps, ref uint pSampsScaled);
        /// <summary>
        /// ScaleVoltToBin converts in the other direction and takes its Int16 output as an array.
        /// The number of samples converted comes back through pSampsScaled.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_ScaleVoltToBin(ref USB5621AE_AI_VOLT_RANGE_INFO pRangeInfo, IntPtr pGainInfo, Int16[] nBinArray, double[] fVoltArray, uint nScaleSamps, ref uint pSampsScaled);
        /// <summary>
        /// VerifyParam, LoadParam, SaveParam and ResetParam all take USB5621AE_AI_PARAM by ref, so
        /// the native side can write into the caller's struct.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_VerifyParam(IntPtr hDevice, ref USB5621AE_AI_PARAM pAIParam);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_LoadParam(IntPtr hDevice, ref USB5621AE_AI_PARAM pAIParam);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_SaveParam(IntPtr hDevice, ref USB5621AE_AI_PARAM pAIParam);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AI_ResetParam(IntPtr hDevice, ref USB5621AE_AI_PARAM pAIParam);
        // The analog output operation
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_InitTask(IntPtr hDevice, ref USB5621AE_AO_PARAM pAOParam, IntPtr pSampEvent);
        /// <summary>
        /// The analog-output calls follow the analog-input ones, again identified only by the
        /// device handle, with writes in place of reads and an InitTask that takes
        /// USB5621AE_AO_PARAM.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_StartTask(IntPtr hDevice);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_SendSoftTrig(IntPtr hDevice);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_GetStatus(IntPtr hDevice, ref USB5621AE_AO_STATUS pAOStatus);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_WaitUntilTaskDone(IntPtr hDevice, double fTimeout);
        /// <summary>
        /// WriteAnalog sends volts from a double[] that the caller fills. As with the reads, no
        /// array length is passed, so the array must hold at least the samples requested through
        /// nWriteSampsPerChan.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_WriteAnalog(IntPtr hDevice, double[] fAnlgArray, uint nWriteSampsPerChan, ref uint pSampsPerChanWritten, ref uint pAvailSampsPerChan, double fTimeout);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_WriteBinary(IntPtr hDevice, ushort[] nBinArray, uint nWriteSampsPerChan, ref uint pSampsPerChanWritten, ref uint pAvailSampsPerChan, double fTimeout);
        /// <summary>
        /// The readback calls pass only the array pointer and no count, so the caller decides how
        /// large the array is.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_ReadbackAnalog(IntPtr hDevice, double[] fAnlgArray);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_ReadbackBinary(IntPtr hDevice, ushort[] nBinArray);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_StopTask(IntPtr hDevice);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_ReleaseTask(IntPtr hDevice);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_GetMainInfo(IntPtr hDevice, ref USB5621AE_AO_MAIN_INFO pMainInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_GetVoltRangeInfo(IntPtr hDevice, uint nChannel, uint nSampleRange, ref USB5621AE_AO_VOLT_RANGE_INFO pRangeInfo);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_GetRateInfo(IntPtr hDevice, ref USB5621AE_AO_SAMP_RATE_INFO pRateInfo);
        /// <summary>
        /// The output scale calls take Int16[] codes, while AO_WriteBinary takes ushort[]. Both
        /// element types are 16 bits wide, so codes produced here are copied, for example with
        /// Buffer.BlockCopy, before they are written. Unlike the input calls, these take no gain
        /// information.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_ScaleBinToVolt(ref USB5621AE_AO_VOLT_RANGE_INFO pRangeInfo, double[] fVoltArray, Int16[] nBinArray, uint nScaleSamps, ref uint pSampsScaled);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_ScaleVoltToBin(ref USB5621AE_AO_VOLT_RANGE_INFO pRangeInfo, Int16[] nBinArray, double[] fVoltArray, uint nScaleSamps, ref uint pSampsScaled);
        /// <summary>
        /// The output Verify, Load, Save and Reset calls take USB5621AE_AO_PARAM by ref, just as
        /// the input ones take their own struct.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_VerifyParam(IntPtr hDevice, ref USB5621AE_AO_PARAM pAOParam);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_LoadParam(IntPtr hDevice, ref USB5621AE_AO_PARAM pAOParam);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_SaveParam(IntPtr hDevice, ref USB5621AE_AO_PARAM pAOParam);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_AO_ResetParam(IntPtr hDevice, ref USB5621AE_AO_PARAM pAOParam);
        // The operation of counter
        [DllImport("USB5621AE_64.dll", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_CTR_InitTask(IntPtr hDevice, uint nChannel, ref USB5621AE_CTR_PARAM pCTRParam);
        /// <summary>
        /// The counter calls add an nChannel argument, so each counter channel runs its own init,
        /// start, read, stop and release sequence on the same device handle. ReadCounter returns
        /// the count through a ref uint.
        /// </summary>
        [DllImport("USB5621AE_64.dll", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_CTR_StartTask(IntPtr hDevice, uint nChannel);
        [DllImport("USB5621AE_64.dll", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_CTR_ReadCounter(IntPtr hDevice, uint nChannel, ref uint pCountVal);
        [DllImport("USB5621AE_64.dll", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_CTR_StopTask(IntPtr hDevice, uint nChannel);
        [DllImport("USB5621AE_64.dll", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_CTR_ReleaseTask(IntPtr hDevice, uint nChannel);
        // DIO operation
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DIO_ReadPort(IntPtr hDevice, uint nPort, ref uint pPortData);
        /// <summary>
        /// WritePort sends a whole port value as one uint, while ReadPort returns one through a ref
        /// uint.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DIO_WritePort(IntPtr hDevice, uint nPort, uint nPortData);
        /// <summary>
        /// ReadLines and WriteLines use one UInt32 per line in an array the caller provides. With
        /// the eight lines per port given by the MAX_LINES constants, an array of eight covers one
        /// port.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DIO_ReadLines(IntPtr hDevice, uint nPort, UInt32[] bLineDataArray);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DIO_WriteLines(IntPtr hDevice, uint nPort, UInt32[] bLineDataArray);
        /// <summary>
        /// ReadLine and WriteLine address a single line by port number and line index.
        /// </summary>
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DIO_ReadLine(IntPtr hDevice, uint nPort, uint nLine, ref uint pLineData);
        [DllImport("USB5621AE_64.DLL", CallingConvention = CallingConvention.StdCall)]
        public static extern bool USB5621AE_DIO_WriteLine(IntPtr hDevice, uint nPort, uint nLine, uint bLineData);
        #endregion
        #region structure definition
        // Network configuration information
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct DEVICE_NET_INFO_A
        {
        public sbyte strIP0, strIP1, strIP2, strIP3, strIP4, strIP5, strIP6,
            strIP7, strIP8, strIP9, strIP10, strIP11, strIP12, strIP13, strIP14, strIP15;
        /// <summary>
        /// The subnet mask takes the next 16 bytes, at offsets 16 to 31.
        /// </summary>
        public sbyte strSubnetMask0, strSubnetMask1, strSubnetMask2, strSubnetMask3, strSubnetMask4,
             strSubnetMask5, strSubnetMask6, strSubnetMask7, strSubnetMask8, strSubnetMask9,
            strSubnetMask10, strSubnetMask11, strSubnetMask12, strSubnetMask13, strSubnetMask14,
            strSubnetMask15;
        /// <summary>
        /// The gateway takes 16 bytes, at offsets 32 to 47.
        /// </summary>
        public sbyte strGateway0, strGateway1, strGateway2, strGateway3, strGateway4, strGateway5, strGateway6,
                 strGateway7, strGateway8, strGateway9, strGateway10, strGateway11, strGateway12,
            strGateway13, strGateway14, strGateway15;
        /// <summary>
        /// The MAC field is 21 bytes, at offsets 48 to 68, so the struct totals 16 + 16 + 16 + 21 =
        /// 69 bytes. There is no padding, because every field has 1-byte alignment.
        /// </summary>
        public sbyte strMAC0, strMAC1, strMAC2, strMAC3, strMAC4, strMAC5, strMAC6, strMAC7, strMAC8, strMAC9, strMAC10, strMAC11,
            strMAC12, strMAC13, strMAC14, strMAC15, strMAC16, strMAC17, strMAC18, strMAC19, strMAC20;
        }

        /// <summary>
        /// The A form's fields, each character a 2-byte UTF-16 unit as the W calls take it.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct DEVICE_NET_INFO_W
        {
            /// <summary>
            /// Under CharSet.Unicode each char field is 2 bytes, so this struct is 69 × 2 = 138
            /// bytes against 69 for the A form.
            /// </summary>
            public char strIP0, strIP1, strIP2, strIP3, strIP4, strIP5, strIP6,
                strIP7, strIP8, strIP9, strIP10, strIP11, strIP12, strIP13, strIP14, strIP15;
            public char strSubnetMask0, strSubnetMask1, strSubnetMask2, strSubnetMask3, strSubnetMask4,
                 strSubnetMask5, strSubnetMask6, strSubnetMask7, strSubnetMask8, strSubnetMask9,
                strSubnetMask10, strSubnetMask11, strSubnetMask12, strSubnetMask13, strSubnetMask14,
                strSubnetMask15;
            public char strGateway0, strGateway1, strGateway2, strGateway3, strGateway4, strGateway5, strGateway6,
                     strGateway7, strGateway8, strGateway9, strGateway10, strGateway11, strGateway12,
                strGateway13, strGateway14, strGateway15;
            public char strMAC0, strMAC1, strMAC2, strMAC3, strMAC4, strMAC5, strMAC6, strMAC7, strMAC8, strMAC9, strMAC10, strMAC11,
                strMAC12, strMAC13, strMAC14, strMAC15, strMAC16, strMAC17, strMAC18, strMAC19, strMAC20;
        }
        // Analog input Structure
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct USB5621AE_AI_CH_PARAM
        {
            /// <summary>
            /// Channel number for this entry, stored inside the entry itself rather than implied by
            /// its position in USB5621AE_AI_PARAM.
            /// </summary>
            public uint nChannel;
            /// <summary>
            /// A USB5621AE_AI_SAMPGAIN code, 0 to 3.
            /// </summary>
            public uint nSampleGain;
            /// <summary>
            /// A USB5621AE_AI_REFGND code, 0 to 2.
            /// </summary>
            public uint nRefGround;
            /// <summary>
            /// The three reserved uints bring the entry to 6 × 4 = 24 bytes. Removing them would
            /// shift every later field of USB5621AE_AI_PARAM.
            /// </summary>
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
        }

    
        /// <summary>
        /// AI_GetMainInfo fills these fifteen uints, 60 bytes. The AO form below has one reserved
        /// field fewer, fourteen uints, so the two structs are not interchangeable.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct USB5621AE_AI_MAIN_INFO
        {
            public uint nChannelCount;
            public uint nSampRangeCount;
            public uint nSampGainCount;
            public uint nCouplingCount;
            public uint nImpedanceCount;
            public uint nDepthOfMemory;
            public uint nSampResolution;
            public uint nSampCodeCount;
            public uint nTrigLvlResolution;
            public uint nTrigLvlCodeCount;
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
        }
        /// <summary>
        /// This struct is passed by ref to AI_InitTask and to the Verify, Load, Save and Reset
        /// calls. A 4-byte count plus sixteen 24-byte channel entries ends at 388. The seven uints
        /// that follow reach offset 416, a multiple of 8, so fSampleRate needs no padding under
        /// default alignment.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AI_PARAM
        {
            /// <summary>
            /// The sample-channel count is stored before the sixteen channel entries.
            /// </summary>
            public uint nSampChanCount;
            /// <summary>
            /// The channels are sixteen named fields rather than an array, so code that fills them
            /// by index has to map each index to a field, for instance with a switch.
            /// </summary>
            public USB5621AE_AI_CH_PARAM CHParam0;
            public USB5621AE_AI_CH_PARAM CHParam1;
            public USB5621AE_AI_CH_PARAM CHParam2;
            public USB5621AE_AI_CH_PARAM CHParam3;
            public USB5621AE_AI_CH_PARAM CHParam4;
            public USB5621AE_AI_CH_PARAM CHParam5;
            public USB5621AE_AI_CH_PARAM CHParam6;
            public USB5621AE_AI_CH_PARAM CHParam7;
            public USB5621AE_AI_CH_PARAM CHParam8;
            public USB5621AE_AI_CH_PARAM CHParam9;
            public USB5621AE_AI_CH_PARAM CHParam10;
            public USB5621AE_AI_CH_PARAM CHParam11;
            public USB5621AE_AI_CH_PARAM CHParam12;
            public USB5621AE_AI_CH_PARAM CHParam13;
            public USB5621AE_AI_CH_PARAM CHParam14;
            public USB5621AE_AI_CH_PARAM CHParam15;
            /// <summary>
            /// A USB5621AE_AI_CHAN_SCANMODE code.
            /// </summary>
            public uint nChanScanMode;
            public uint nGroupLoops;
            public uint nGroupInterval;
            /// <summary>
            /// A USB5621AE_AI_SAMPSIGNAL code.
            /// </summary>
            public uint nSampleSignal;
            /// <summary>
            /// A USB5621AE_AI_SAMPRANGE code, 0 to 4, shared by every channel in the task.
            /// </summary>
            public uint nSampleRange;
            /// <summary>
            /// A USB5621AE_AI_SAMPMODE code: 0, 2 or 3.
            /// </summary>
            public uint nSampleMode;
            public uint nSampsPerChan;
            /// <summary>
            /// The rate can be checked against fMinRate and fMaxRate from
            /// USB5621AE_AI_SAMP_RATE_INFO, which AI_GetRateInfo fills.
            /// </summary>
            public double fSampleRate;
            public uint nClockSource;
            /// <summary>
            /// bClockOutput and the b-prefixed trigger fields are uint flags, so C# code sets them
            /// to 1 or 0 rather than true or false.
            /// </summary>
            public uint bClockOutput;
            public uint nReserved0;
            public uint nReserved1;
            public uint bDTriggerEn;
            public uint nDTriggerDir;
            public uint bATriggerEn;
            public uint nATriggerDir;
            /// <summary>
            /// fTriggerLevel sits at offset 456, again a multiple of 8: fSampleRate ends at 424,
            /// and eight uints take the offset to 456.
            /// </summary>
            public double fTriggerLevel;
            public uint nTriggerSens;
            public uint nDelaySamps;
            /// <summary>
            /// The seven trailing uints end at byte 492. Default alignment pads the struct to 496,
            /// a multiple of the 8-byte alignment of its doubles.
            /// </summary>
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
            public uint nReserved5;
            public uint nReserved6;
        }

        /// <summary>
        /// AI_GetRateInfo fills this struct: three doubles at offsets 0, 8 and 16 followed by four
        /// uints, 40 bytes with no padding.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct USB5621AE_AI_SAMP_RATE_INFO
        {
            public double fMaxRate;
            public double fMinRate;
            public double fTimerBase;
            public uint nDivideMode;
            public uint nRateType;
            public uint nReserved0;
            public uint nReserved1;
        }

        /// <summary>
        /// AI_GetStatus fills this struct. The six leading uints take 24 bytes, so the 64-bit
        /// sample total starts on an 8-byte boundary without padding. The struct totals 72 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct USB5621AE_AI_STATUS
        {
            public uint bTaskDone;
            public uint bTriggered;
            public uint nTaskState;
            public uint nAvailSampsPerChan;
            public uint nMaxAvailSampsPerChan;
            public uint nBufSampsPerChan;
            /// <summary>
            /// The total is 64-bit, so it can count past the 4,294,967,295 that a uint holds. At
            /// 1,000,000 samples a second, a uint would wrap after about 71.6 minutes.
            /// </summary>
            public Int64 nSampsPerChanAcquired;
            public uint nHardOverflowCnt;
            public uint nSoftOverflowCnt;
            public uint nInitTaskCnt;
            public uint nReleaseTaskCnt;
            public uint nStartTaskCnt;
            public uint nStopTaskCnt;
            public uint nTransRate;
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
        }

        /// <summary>
        /// AI_GetVoltGainInfo fills this struct. nReserved0 brings fAmpFactor to offset 8, the
        /// sixteen description bytes sit inline at 16 to 31, and four uints finish the struct at 48
        /// bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct USB5621AE_AI_VOLT_GAIN_INFO
        {
            public uint nSampleGain;
            public uint nReserved0;
            public double fAmpFactor;
            public sbyte strDesc0;
            public sbyte strDesc1;
            public sbyte strDesc2;
            public sbyte strDesc3;
            public sbyte strDesc4;
            public sbyte strDesc5;
            public sbyte strDesc6;
            public sbyte strDesc7;
            public sbyte strDesc8;
            public sbyte strDesc9;
            public sbyte strDesc10;
            public sbyte strDesc11;
            public sbyte strDesc12;
            public sbyte strDesc13;
            public sbyte strDesc14;
            public sbyte strDesc15;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
        }

        /// <summary>
        /// AI_GetVoltRangeInfo fills this struct, and AI_ScaleBinToVolt and AI_ScaleVoltToBin read
        /// it by ref. Seven doubles run from offset 8 to 64, the description from 64 to 80, and
        /// eight 4-byte fields bring it to 112.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	    public struct USB5621AE_AI_VOLT_RANGE_INFO
        {
            public uint nSampleRange;
            public uint nReserved0;
            public double fMaxVolt;
            public double fMinVolt;
            public double fAmplitude;
            public double fHalfOfAmp;
            public double fCodeWidth;
            public double fOffsetVolt;
            public double fOffsetCode;
            public sbyte strDesc0;
            public sbyte strDesc1;
            public sbyte strDesc2;
            public sbyte strDesc3;
            public sbyte strDesc4;
            public sbyte strDesc5;
            public sbyte strDesc6;
            public sbyte strDesc7;
            public sbyte strDesc8;
            public sbyte strDesc9;
            public sbyte strDesc10;
            public sbyte strDesc11;
            public sbyte strDesc12;
            public sbyte strDesc13;
            public sbyte strDesc14;
            public sbyte strDesc15;
            public uint nPolarity;
            public uint nCodeCount;
            /// <summary>
            /// nMaxCode and nMinCode are signed Int32, unlike the uint nCodeCount, so they can hold
            /// negative codes.
            /// </summary>
            public Int32 nMaxCode;
            public Int32 nMinCode;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
        }
        // Analog output structure
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AO_CH_PARAM
        {
            /// <summary>
            /// bChannelEn is a uint flag and nSampleRange is a USB5621AE_AO_SAMPRANGE code. Each
            /// output channel carries its own range, while analog input keeps one range for the
            /// whole task.
            /// </summary>
            public uint bChannelEn;
            public uint nSampleRange;
            /// <summary>
            /// The four reserved uints bring each entry to 24 bytes, the same size as an input
            /// channel entry.
            /// </summary>
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
        }

    
        /// <summary>
        /// AO_GetMainInfo fills these fourteen uints, 56 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AO_MAIN_INFO
        {
            public uint nChannelCount;
            public uint nSampRangeCount;
            public uint nSampGainCount;
            public uint nCouplingCount;
            public uint nImpedanceCount;
            public uint nDepthOfMemory;
            public uint nSampResolution;
            public uint nSampCodeCount;
            public uint nTrigLvlResolution;
            public uint nTrigLvlCodeCount;
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
        }
        /// <summary>
        /// This struct is passed by ref to AO_InitTask and to the output Verify, Load, Save and
        /// Reset calls. Two 24-byte channel entries and two uints reach offset 56, so fSampleRate
        /// is 8-aligned. Four more uints after it end at 80, and the four trigger uints place
        /// fTriggerLevel at 96.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AO_PARAM
        {
            public USB5621AE_AO_CH_PARAM CHParam0;
            public USB5621AE_AO_CH_PARAM CHParam1;
            /// <summary>
            /// A USB5621AE_AO_SAMPMODE code, 0 to 3.
            /// </summary>
            public uint nSampleMode;
            public uint nSampsPerChan;
            public double fSampleRate;
            public uint nClockSource;
            public uint bClockOutput;
            public uint bRegenModeEn;
            public uint nReserved0;
            public uint bDTriggerEn;
            public uint nDTriggerDir;
            public uint bATriggerEn;
            public uint nATriggerDir;
            public double fTriggerLevel;
            public uint nTriggerSens;
            public uint nDelaySamps;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
            /// <summary>
            /// The trailing uints end at byte 132, and default alignment pads the struct to 136.
            /// </summary>
            public uint nReserved5;
        }

        /// <summary>
        /// AO_GetRateInfo fills this struct, which has the same 40-byte layout as the input rate
        /// info.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AO_SAMP_RATE_INFO
        {
            public double fMaxRate;
            public double fMinRate;
            public double fTimerBase;
            public uint nDivideMode;
            public uint nRateType;
            public uint nReserved1;
            public uint nReserved2;
        }

        /// <summary>
        /// AO_GetStatus fills this struct. It has underflow counters where the input status has
        /// overflow counters, plus two more reserved uints, so it is 80 bytes against 72.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AO_STATUS
        {
            public uint bTaskDone;
            public uint bTriggered;
            public uint nTaskState;
            public uint nAvailSampsPerChan;
            public uint nMaxAvailSampsPerChan;
            public uint nBufSampsPerChan;
            /// <summary>
            /// This total is unsigned, where USB5621AE_AI_STATUS declares it Int64. Both are 8
            /// bytes, so the layout is the same and only the managed reading differs.
            /// </summary>
            public UInt64 nSampsPerChanAcquired;
            public uint nHardUnderflowCnt;
            public uint nSoftUnderflowCnt;
            public uint nInitTaskCnt;
            public uint nReleaseTaskCnt;
            public uint nStartTaskCnt;
            public uint nStopTaskCnt;
            public uint nTransRate;
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
        }

        /// <summary>
        /// This struct has the same 112-byte layout as USB5621AE_AI_VOLT_RANGE_INFO but is a
        /// separate type, and the output calls take only this one by ref. AO_GetVoltRangeInfo fills
        /// it for a channel and an output range code.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]  //by default.
	public struct USB5621AE_AO_VOLT_RANGE_INFO
        {
            public uint nSampleRange;
            public uint nReserved0;
            public double fMaxVolt;
            public double fMinVolt;
            public double fAmplitude;
            public double fHalfOfAmp;
            public double fCodeWidth;
            public double fOffsetVolt;
            public double fOffsetCode;
            public sbyte strDesc0;
            public sbyte strDesc1;
            public sbyte strDesc2;
            public sbyte strDesc3;
            public sbyte strDesc4;
            public sbyte strDesc5;
            public sbyte strDesc6;
            public sbyte strDesc7;
            public sbyte strDesc8;
            public sbyte strDesc9;
            public sbyte strDesc10;
            public sbyte strDesc11;
            public sbyte strDesc12;
            public sbyte strDesc13;
            public sbyte strDesc14;
            public sbyte strDesc15;
            public uint nPolarity;
            public uint nCodeCount;
            public int nMaxCode;
            public int nMinCode;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
            public uint nReserved4;
        }
        // count structure
	public struct USB5621AE_CTR_PARAM
        {
            /// <summary>
            /// USB5621AE_CTR_PARAM has no StructLayout attribute, but C# structs default to
            /// sequential layout, so its six uints still marshal in declared order as 24 bytes.
            /// nGateMode takes a USB5621AE_CTR_GATEMODE code.
            /// </summary>
            public uint nGateMode;
            /// <summary>
            /// CTR_InitTask receives this value inside the struct, together with the gate mode, for
            /// the channel it is given.
            /// </summary>
            public uint nInitValue;
            public uint nReserved0;
            public uint nReserved1;
            public uint nReserved2;
            public uint nReserved3;
        }
        #endregion

    }
}
