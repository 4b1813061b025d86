/*
 * Calls the USB card's P/Invoke declarations as calling code does, with one handle per test opened
 * by logical index 0 and released in Dispose. The tests cover device handles, analog input in
 * finite, continuous and on-demand modes, and scaling through gain and range. They also cover
 * verifying and storing parameters, analog output, the counter, digital ports, calibration data,
 * driver files and timing. The constructor first sets three input volts through libc setenv.
 * AIParam and AOParam start from the ResetParam defaults and change only the fields the tests rely
 * on. Completion events come from Program's CreateEvent and WaitForSingleObject.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using Xunit;
using static Sys.USB5621A;
using static Sys.USB5621ARSV;

namespace Sys.Tests
{
    /// <summary>The USB card's declarations, called as a caller's code calls them.</summary>
    public class USB5621ATests : IDisposable
    {
        /// <summary>
        /// Writes the C runtime environment, which Environment.SetEnvironmentVariable does not
        /// change on Unix. Overwrite 1 replaces the previous value.
        /// </summary>
        [DllImport("libc")] static extern int setenv(string name, string value, int overwrite);

        readonly IntPtr hDevice;
        /// <summary>
        /// Receivers passed by ref. nAvail is checked where a read finishes or times out, to see
        /// how many samples were there.
        /// </summary>
        uint nRead, nAvail, nScaled;

        public USB5621ATests()
        {
            // With the two-channel parameters below, channel 0 reads 1.25 V and channel 1 reads
            // -3.5 V.
            setenv("USB5621A_AI_INPUT", "1.25,-3.5,0.75", 1);
            // The second argument false selects by logical index; the physical-index test shows
            // that true selects by physical index.
            hDevice = USB5621A_DEV_Create(0, false);
        }

        /// <summary>
        /// Several tests release the handle themselves; the result of this release is not checked.
        /// </summary>
        public void Dispose() => USB5621A_DEV_Release(hDevice);

        /// <summary>
        /// Channels 0 and 1, with mode, samples per channel and rate given by the caller. All other
        /// fields stay as ResetParam set them, so the verify theory can break one field at a time
        /// from this base.
        /// </summary>
        USB5621A_AI_PARAM AIParam(uint nSampleMode, uint nSampsPerChan, double fSampleRate)
        {
            var param = new USB5621A_AI_PARAM();
            Assert.True(USB5621A_AI_ResetParam(hDevice, ref param));
            param.nSampChanCount = 2;
            param.CHParam1.nChannel = 1;
            param.nSampleMode = nSampleMode;
            param.nSampsPerChan = nSampsPerChan;
            param.fSampleRate = fSampleRate;
            return param;
        }

        /// <summary>
        /// Both output channels are enabled: channel 0 on N10_P10V and channel 1 on 0_P5V, with 4
        /// samples per channel at 100 per second. Only the mode varies.
        /// </summary>
        USB5621A_AO_PARAM AOParam(uint nSampleMode)
        {
            var param = new USB5621A_AO_PARAM();
            Assert.True(USB5621A_AO_ResetParam(hDevice, ref param));
            param.CHParam0.bChannelEn = param.CHParam1.bChannelEn = 1;
            param.CHParam0.nSampleRange = USB5621A_AO_SAMPRANGE_N10_P10V;
            param.CHParam1.nSampleRange = USB5621A_AO_SAMPRANGE_0_P5V;
            param.nSampleMode = nSampleMode;
            param.nSampsPerChan = 4;
            param.fSampleRate = 100;
            return param;
        }

        [Fact]
        public void DeviceIsOpenedByIndexAndReleased()
        {
            // Starting at 9 shows that GetCurrentIdx really wrote both indexes.
            uint nLgcIdx = 9, nPhysIdx = 9, nSpeed = 0;
            // One card is present, so index 0 opens and index 1 is refused.
            Assert.Equal(1u, USB5621A_DEV_GetCount());
            Assert.True(USB5621A_DEV_GetCurrentIdx(hDevice, ref nLgcIdx, ref nPhysIdx));
            Assert.Equal((0u, 0u), (nLgcIdx, nPhysIdx));
            Assert.True(USB5621A_DEV_GetSpeed(hDevice, ref nSpeed));
            Assert.Equal((IntPtr)(-1), USB5621A_DEV_Create(1, false)); // only card 0 is present
            Assert.True(USB5621A_DEV_Release(hDevice));
            Assert.False(USB5621A_DEV_GetSpeed(hDevice, ref nSpeed));   // a released handle is refused
        }

        [Fact]
        public void FiniteTaskAcquiresItsSamplesAndSetsTheEvent()
        {
            // 50 samples per channel at 1000 per second is about 50 ms of acquisition.
            var param = AIParam(USB5621A_AI_SAMPMODE_FINITE, 50, 1000);
            // InitTask is given this event, and it must be signalled within 2 s of the start.
            IntPtr hEvent = Program.CreateEvent(null, false, false, null);
            Assert.True(USB5621A_AI_InitTask(hDevice, ref param, hEvent));
            Assert.True(USB5621A_AI_StartTask(hDevice));
            Assert.Equal(Program.WAIT_OBJECT_0, Program.WaitForSingleObject(hEvent, 2000));
            Assert.True(USB5621A_AI_WaitUntilTaskDone(hDevice, 1.0));
            // 50 interleaved samples for two channels fill 100 entries; 98 and 99 are the last
            // pair.
            var fAnlgArray = new double[100];
            Assert.True(USB5621A_AI_ReadAnalog(hDevice, fAnlgArray, 50, ref nRead, ref nAvail, 1.0));
            // All 50 per channel are read and none remain available.
            Assert.Equal((50u, 0u), (nRead, nAvail));
            Assert.Equal(1.25, fAnlgArray[98], 3);
            Assert.Equal(-3.5, fAnlgArray[99], 3);
            var status = new USB5621A_AI_STATUS();
            Assert.True(USB5621A_AI_GetStatus(hDevice, ref status));
            Assert.Equal((1u, 50L), (status.bTaskDone, status.nSampsPerChanAcquired));
            uint nStarts = status.nStartTaskCnt, nReleases = status.nReleaseTaskCnt; // kept by the card
            Assert.True(USB5621A_AI_StopTask(hDevice));
            Assert.True(USB5621A_AI_ReleaseTask(hDevice));
            Assert.True(USB5621A_AI_GetStatus(hDevice, ref status));
            // Stop leaves both counters unchanged, and release adds one to the release count only.
            Assert.Equal((nStarts, nReleases + 1), (status.nStartTaskCnt, status.nReleaseTaskCnt));
        }

        [Fact]
        public void ContinuousTaskWaitsForTheSoftTriggerAndReadsOnWithoutEnd()
        {
            var param = AIParam(USB5621A_AI_SAMPMODE_CONTINUOUS, 20, 1000);
            // With the trigger enabled the task waits, so a read before the soft trigger times
            // out.
            param.bDTriggerEn = 1;
            var nBinArray = new ushort[40];
            Assert.True(USB5621A_AI_InitTask(hDevice, ref param, IntPtr.Zero));
            Assert.True(USB5621A_AI_StartTask(hDevice));
            Assert.False(USB5621A_AI_ReadBinary(hDevice, nBinArray, 20, ref nRead, ref nAvail, 0.1)); // untriggered
            Assert.True(USB5621A_AI_SendSoftTrig(hDevice));
            // Three blocks of 20 per channel are read in a row, showing that a continuous task
            // keeps supplying data.
            for (int nBlock = 0; nBlock < 3; nBlock++)
                Assert.True(USB5621A_AI_ReadBinary(hDevice, nBinArray, 20, ref nRead, ref nAvail, 1.0));
            // On a 20 V span centred at code 0x8000, 1.25 V gives 32768 + 1.25 / 20 × 65536 =
            // 32768 + 4096 = 36864.
            Assert.Equal(0x8000 + 1.25 / 20 * 0x10000, nBinArray[38]);
            // A continuous task does not report done, so the short wait returns false.
            Assert.False(USB5621A_AI_WaitUntilTaskDone(hDevice, 0.05));
            Assert.True(USB5621A_AI_StopTask(hDevice));
        }

        [Fact]
        public void OneDemandReadGivesOneSampleAndFiniteReadBeyondItsEndTimesOut()
        {
            var param = AIParam(USB5621A_AI_SAMPMODE_ONE_DEMAND, 1, 1000);
            var fAnlgArray = new double[40];
            Assert.False(USB5621A_AI_ReadAnalog(hDevice, fAnlgArray, 1, ref nRead, ref nAvail, 0.1)); // no task
            Assert.True(USB5621A_AI_InitTask(hDevice, ref param, IntPtr.Zero));
            // On demand returns one sample per channel at once, with index 1 holding channel 1's
            // -3.5 V.
            Assert.True(USB5621A_AI_ReadAnalog(hDevice, fAnlgArray, 1, ref nRead, ref nAvail, 0.1));
            Assert.Equal((1u, -3.5), (nRead, Math.Round(fAnlgArray[1], 3)));
            Assert.True(USB5621A_AI_ReleaseTask(hDevice));

            param = AIParam(USB5621A_AI_SAMPMODE_FINITE, 10, 1000);
            Assert.True(USB5621A_AI_InitTask(hDevice, ref param, IntPtr.Zero));
            Assert.True(USB5621A_AI_StartTask(hDevice));
            // Asking for 20 per channel from a task that takes 10 times out, yet nAvail still
            // reports the 10 that were acquired.
            Assert.False(USB5621A_AI_ReadAnalog(hDevice, fAnlgArray, 20, ref nRead, ref nAvail, 0.2));
            Assert.Equal(10u, nAvail);
            USB5621A_AI_StopTask(hDevice);
        }

        [Fact]
        public void ScalingAgreesWithTheReadsThroughGainAndRange()
        {
            var param = AIParam(USB5621A_AI_SAMPMODE_ONE_DEMAND, 1, 1000);
            // Range ±5 V with gain 2 on both channels, so each input is doubled before the range
            // applies.
            param.nSampleRange = USB5621A_AI_SAMPRANGE_N5_P5V;
            param.CHParam0.nSampleGain = USB5621A_AI_SAMPGAIN_2MULT;
            param.CHParam1.nSampleGain = USB5621A_AI_SAMPGAIN_2MULT;
            var info = new USB5621A_AI_MAIN_INFO();
            var range = new USB5621A_AI_VOLT_RANGE_INFO();
            var gain = new USB5621A_AI_VOLT_GAIN_INFO();
            var rate = new USB5621A_AI_SAMP_RATE_INFO();
            Assert.True(USB5621A_AI_GetMainInfo(hDevice, ref info));
            // 16 channels, 5 ranges, 4 gains and 0x10000 codes.
            Assert.Equal((16u, 5u, 4u, 0x10000u), (info.nChannelCount, info.nSampRangeCount, info.nSampGainCount, info.nSampCodeCount));
            Assert.True(USB5621A_AI_GetVoltRangeInfo(hDevice, 0, USB5621A_AI_SAMPRANGE_N5_P5V, ref range));
            Assert.Equal((5.0, -5.0), (range.fMaxVolt, range.fMinVolt));
            // Channel 16 is one past the 16 channels.
            Assert.False(USB5621A_AI_GetVoltRangeInfo(hDevice, 16, 0, ref range)); // bad channel
            Assert.True(USB5621A_AI_GetVoltGainInfo(hDevice, 0, USB5621A_AI_SAMPGAIN_2MULT, ref gain));
            Assert.Equal(2.0, gain.fAmpFactor);
            Assert.True(USB5621A_AI_GetRateInfo(hDevice, ref rate));
            Assert.True(rate.fMaxRate > rate.fMinRate);

            Assert.True(USB5621A_AI_InitTask(hDevice, ref param, IntPtr.Zero));
            var nBinArray = new ushort[2];
            var fAnlgArray = new double[2];
            Assert.True(USB5621A_AI_ReadBinary(hDevice, nBinArray, 1, ref nRead, ref nAvail, 0.1));
            Assert.True(USB5621A_AI_ReadAnalog(hDevice, fAnlgArray, 1, ref nRead, ref nAvail, 0.1));
            Assert.Equal(0, nBinArray[1]);                 // -3.5 V x 2 clips to the bottom of +-5 V
            // The clipped -5 V divided by the gain of 2 gives -2.5 V.
            Assert.Equal(-2.5, fAnlgArray[1]);
            // Channel 0 becomes 1.25 × 2 = 2.5 V after gain, inside ±5 V, so its code converts
            // exactly in both directions.
            short nBin = (short)nBinArray[0];
            var fVolt = new double[1];
            // Applying range and gain to channel 0's code must equal the analog read of the same
            // sample, with one value scaled.
            Assert.True(USB5621A_AI_ScaleBinToVolt(ref range, ref gain, fVolt, ref nBin, 1, ref nScaled));
            Assert.Equal((fAnlgArray[0], 1u), (fVolt[0], nScaled));
            var nBins = new short[1];
            // Scaling 1.25 V through gain 2 must give back the code that was read.
            Assert.True(USB5621A_AI_ScaleVoltToBin(ref range, ref gain, nBins, new[] { 1.25 }, 1, ref nScaled));
            Assert.Equal(nBin, nBins[0]);
            USB5621A_AI_ReleaseTask(hDevice);
        }

        [Fact]
        public void SavedParametersOutliveTheHandle()
        {
            // Parameters are saved through one handle and loaded through a new one after release,
            // so equality shows they are kept apart from the handle.
            var param = AIParam(USB5621A_AI_SAMPMODE_FINITE, 10, 500);
            Assert.True(USB5621A_AI_VerifyParam(hDevice, ref param));
            Assert.True(USB5621A_AI_SaveParam(hDevice, ref param));
            USB5621A_DEV_Release(hDevice);
            IntPtr hAgain = USB5621A_DEV_Create(0, false);
            var loaded = new USB5621A_AI_PARAM();
            Assert.True(USB5621A_AI_LoadParam(hAgain, ref loaded));
            Assert.Equal(param, loaded);
            USB5621A_DEV_Release(hAgain);
        }

        /// <summary>
        /// Each row breaks one field of a continuous parameter set: a channel count of 0 or 17
        /// against 16 channels, mode 1, range 5 with five ranges, a rate of 1e9, or a nonzero
        /// reserved field.
        /// </summary>
        [Theory]
        [InlineData("nSampChanCount", 0u)]
        [InlineData("nSampChanCount", 17u)]
        [InlineData("nSampleMode", 1u)]
        [InlineData("nSampleRange", 5u)]
        [InlineData("fSampleRate", 1e9)]
        [InlineData("nReserved0", 1u)]
        [InlineData("nReserved6", 1u)]
        public void VerifyRefusesOutOfRangeAndReservedFields(string field, object value)
        {
            // Boxing lets FieldInfo.SetValue change the boxed struct itself. Called on an unboxed
            // struct, it would change only a temporary copy.
            object param = AIParam(USB5621A_AI_SAMPMODE_CONTINUOUS, 10, 1000);
            typeof(USB5621A_AI_PARAM).GetField(field).SetValue(param, value);
            var refused = (USB5621A_AI_PARAM)param;
            Assert.False(USB5621A_AI_VerifyParam(hDevice, ref refused));
            // InitTask refuses the same parameters as well.
            Assert.False(USB5621A_AI_InitTask(hDevice, ref refused, IntPtr.Zero));
        }

        [Fact]
        public void OneDemandWritesAtOnceAndFiniteTaskPlaysItsSamples()
        {
            var param = AOParam(USB5621A_AO_SAMPMODE_ONE_DEMAND);
            var fAnlgArray = new double[2];
            var nBinArray = new ushort[2];
            Assert.True(USB5621A_AO_InitTask(hDevice, ref param, IntPtr.Zero));
            // One sample per channel: 5.0 V to channel 0 on ±10 V and 2.5 V to channel 1 on 0 to 5
            // V.
            Assert.True(USB5621A_AO_WriteAnalog(hDevice, new[] { 5.0, 2.5 }, 1, ref nRead, ref nAvail, 1.0));
            Assert.True(USB5621A_AO_ReadbackAnalog(hDevice, fAnlgArray));
            Assert.Equal((5.0, 2.5), (fAnlgArray[0], fAnlgArray[1]));
            Assert.True(USB5621A_AO_ReleaseTask(hDevice));

            param = AOParam(USB5621A_AO_SAMPMODE_FINITE);
            IntPtr hEvent = Program.CreateEvent(null, false, false, null);
            Assert.True(USB5621A_AO_InitTask(hDevice, ref param, hEvent));
            // Eight codes make four interleaved samples for each of two channels; the last pair is
            // 7 and 8.
            Assert.True(USB5621A_AO_WriteBinary(hDevice, new ushort[] { 1, 2, 3, 4, 5, 6, 7, 8 }, 4, ref nRead, ref nAvail, 1.0));
            Assert.True(USB5621A_AO_StartTask(hDevice));
            Assert.True(USB5621A_AO_SendSoftTrig(hDevice));
            Assert.True(USB5621A_AO_WaitUntilTaskDone(hDevice, 1.0));
            // The event set at completion is still signalled when checked after WaitUntilTaskDone
            // has returned.
            Assert.Equal(Program.WAIT_OBJECT_0, Program.WaitForSingleObject(hEvent, 1000));
            var status = new USB5621A_AO_STATUS();
            Assert.True(USB5621A_AO_GetStatus(hDevice, ref status));
            Assert.Equal((1u, 4ul), (status.bTaskDone, status.nSampsPerChanAcquired));
            Assert.True(USB5621A_AO_StopTask(hDevice));
            Assert.True(USB5621A_AO_ReleaseTask(hDevice));
            // Readback still works after release and gives the last pair written.
            Assert.True(USB5621A_AO_ReadbackBinary(hDevice, nBinArray));
            Assert.Equal(new ushort[] { 7, 8 }, nBinArray);
        }

        [Fact]
        public void OutputRangesScaleBothWays()
        {
            var info = new USB5621A_AO_MAIN_INFO();
            var range = new USB5621A_AO_VOLT_RANGE_INFO();
            var rate = new USB5621A_AO_SAMP_RATE_INFO();
            Assert.True(USB5621A_AO_GetMainInfo(hDevice, ref info));
            // Two channels and six ranges, so channel 2 is refused below.
            Assert.Equal((2u, 6u), (info.nChannelCount, info.nSampRangeCount));
            Assert.True(USB5621A_AO_GetRateInfo(hDevice, ref rate));
            Assert.True(rate.fMaxRate > rate.fMinRate);
            Assert.False(USB5621A_AO_GetVoltRangeInfo(hDevice, 2, 0, ref range)); // bad channel
            Assert.True(USB5621A_AO_GetVoltRangeInfo(hDevice, 0, USB5621A_AO_SAMPRANGE_N10D8_P10D8V, ref range));
            Assert.Equal((10.8, -10.8), (range.fMaxVolt, range.fMinVolt));
            var nBins = new short[2];
            var fVolts = new double[2];
            // On ±10.8 V, 0 V is mid-scale 0x8000 and 20 V clips to the top code 0xFFFF. As short
            // these are -32768 and -1.
            Assert.True(USB5621A_AO_ScaleVoltToBin(ref range, nBins, new[] { 0.0, 20.0 }, 2, ref nScaled));
            Assert.Equal(new short[] { -32768, -1 }, nBins);                  // codes 0x8000 and 0xFFFF
            Assert.True(USB5621A_AO_ScaleBinToVolt(ref range, fVolts, nBins, 2, ref nScaled));
            Assert.Equal(0.0, fVolts[0]);
            // 0xFFFF is one code below full scale, so it comes back as 10.8 V only to three
            // places.
            Assert.Equal(10.8, fVolts[1], 3);
        }

        [Fact]
        public void OutputParametersResetSaveLoadAndVerify()
        {
            var param = AOParam(USB5621A_AO_SAMPMODE_CONTINUOUS);
            var loaded = new USB5621A_AO_PARAM();
            Assert.True(USB5621A_AO_VerifyParam(hDevice, ref param));
            Assert.True(USB5621A_AO_SaveParam(hDevice, ref param));
            Assert.True(USB5621A_AO_LoadParam(hDevice, ref loaded));
            Assert.Equal(param, loaded);
            // Range 6 is past the six ranges, so Verify refuses it.
            param.CHParam1.nSampleRange = 6;
            Assert.False(USB5621A_AO_VerifyParam(hDevice, ref param));
            param.CHParam1.nSampleRange = 0;
            param.CHParam0.bChannelEn = param.CHParam1.bChannelEn = 0;  // no channel enabled
            Assert.False(USB5621A_AO_VerifyParam(hDevice, ref param));
        }

        [Fact]
        public void CounterCountsDownWhileStartedAndHoldsAfterStop()
        {
            var param = new USB5621A_CTR_PARAM { nInitValue = 1000000 };
            uint nCount = 0, nHeld = 0;
            Assert.False(USB5621A_CTR_InitTask(hDevice, 1, ref param));      // bad channel
            Assert.True(USB5621A_CTR_InitTask(hDevice, 0, ref param));
            Assert.True(USB5621A_CTR_ReadCounter(hDevice, 0, ref nCount));
            // InitTask loads the initial value, which can be read before the start.
            Assert.Equal(1000000u, nCount);
            Assert.True(USB5621A_CTR_StartTask(hDevice, 0));
            Thread.Sleep(20);
            Assert.True(USB5621A_CTR_StopTask(hDevice, 0));
            Assert.True(USB5621A_CTR_ReadCounter(hDevice, 0, ref nCount));
            Thread.Sleep(20);
            // A second read 20 ms after the stop must equal the first, so the count holds while
            // stopped.
            Assert.True(USB5621A_CTR_ReadCounter(hDevice, 0, ref nHeld));
            Assert.InRange(nCount, 0u, 1000000u - 1);
            Assert.Equal(nCount, nHeld);
            Assert.True(USB5621A_CTR_ReleaseTask(hDevice, 0));
        }

        [Fact]
        public void PortsReadBackWhatIsWrittenLineByLine()
        {
            uint nPortData = 0, nLineData = 0;
            var bLines = new uint[8];
            // 0xA5 is binary 10100101, and ReadLines lists bit 0 first, giving 1,0,1,0,0,1,0,1.
            Assert.True(USB5621A_DIO_WritePort(hDevice, USB5621A_DIO_PORT0, 0xA5));
            Assert.True(USB5621A_DIO_ReadLines(hDevice, USB5621A_DIO_PORT0, bLines));
            Assert.Equal(new uint[] { 1, 0, 1, 0, 0, 1, 0, 1 }, bLines);
            Assert.True(USB5621A_DIO_WriteLines(hDevice, USB5621A_DIO_PORT1, bLines));
            Assert.True(USB5621A_DIO_WriteLine(hDevice, USB5621A_DIO_PORT1, 1, 1));
            Assert.True(USB5621A_DIO_ReadPort(hDevice, USB5621A_DIO_PORT1, ref nPortData));
            Assert.Equal(0xA7u, nPortData);
            Assert.True(USB5621A_DIO_ReadLine(hDevice, USB5621A_DIO_PORT1, 7, ref nLineData));
            Assert.Equal(1u, nLineData);
            Assert.False(USB5621A_DIO_WritePort(hDevice, 2, 0));             // bad port
            Assert.False(USB5621A_DIO_ReadLine(hDevice, USB5621A_DIO_PORT0, 8, ref nLineData)); // bad line
        }

        [Fact]
        public void CalibrationDataIsKeptPerChannel()
        {
            // Six bytes each of offset and gain data, written and read back on channel 1.
            byte[] nOffset = { 1, 2, 3, 4, 5, 6 }, nGain = { 9, 8, 7, 6, 5, 4 };
            byte[] nOffsetRead = new byte[6], nGainRead = new byte[6];
            Assert.True(USB5621A_AO_EnableCal(hDevice, true));
            Assert.True(USB5621A_AO_SetCalOffset(hDevice, 1, 100));
            Assert.True(USB5621A_AO_SetCalGain(hDevice, 1, 200));
            Assert.True(USB5621A_AO_WriteCalData(hDevice, 1, nOffset, nGain, 6));
            Assert.True(USB5621A_AO_ReadCalData(hDevice, 1, nOffsetRead, nGainRead, 6));
            Assert.Equal(nOffset, nOffsetRead);
            Assert.Equal(nGain, nGainRead);
            Assert.False(USB5621A_AO_SetCalGain(hDevice, 2, 200));            // bad channel
        }

        [Fact]
        public void PhysicalIndexOpensTheCardAndAttributesAreKept()
        {
            uint nPhysIdx = 0, nPID = 0, nDll = 0, nDriver = 0, nFirmware = 0, nSerial = 0;
            // After the physical index is set to 7, opening by physical index 7 returns this same
            // handle and physical index 0 is refused. The index is set back to 0 before the test
            // ends.
            Assert.True(USB5621A_DEV_SetPhysIdx(hDevice, 7));
            Assert.True(USB5621A_DEV_GetPhysIdx(hDevice, ref nPhysIdx));
            Assert.Equal(7u, nPhysIdx);
            Assert.Equal(hDevice, USB5621A_DEV_Create(7, true));
            Assert.Equal((IntPtr)(-1), USB5621A_DEV_Create(0, true));
            Assert.True(USB5621A_DEV_SetPhysIdx(hDevice, 0));
            Assert.True(USB5621A_DEV_SetUserPID(hDevice, 0x1234));
            Assert.True(USB5621A_DEV_GetUserPID(hDevice, ref nPID));
            Assert.Equal(0x1234u, nPID);
            // The version and serial calls are only checked for success.
            Assert.True(USB5621A_DEV_GetVersion(hDevice, ref nDll, ref nDriver, ref nFirmware));
            Assert.True(USB5621A_DEV_GetSerialNum(hDevice, ref nSerial));
        }

        [Fact]
        public void DriverFilesAreRealFiles()
        {
            // GetTempFileName creates an empty file, so CREATE_NEW on it fails and CREATE_ALWAYS
            // reopens it.
            string strFileName = System.IO.Path.GetTempFileName();
            IntPtr pBuffer = Marshal.AllocHGlobal(4);
            try
            {
                Assert.Equal((IntPtr)(-1), USB5621A_FILE_Create(strFileName, USB5621A_FILE_OPTMODE_CREATE_NEW)); // exists
                IntPtr hFile = USB5621A_FILE_Create(strFileName, USB5621A_FILE_OPTMODE_CREATE_ALWAYS);
                Marshal.Copy(new byte[] { 1, 2, 3, 4 }, 0, pBuffer, 4);
                Assert.Equal(4u, USB5621A_FILE_Write(hFile, pBuffer, 4));
                Assert.Equal(4ul, USB5621A_FILE_GetLength(hFile));
                // Offset -3 from the end of 4 bytes lands on the second byte, so a 4-byte read
                // returns 3 bytes, starting with 2.
                Assert.True(USB5621A_FILE_SetOffset(hFile, -3, USB5621A_FILE_BASEMODE_END));
                Assert.Equal(3u, USB5621A_FILE_Read(hFile, pBuffer, 4));
                Assert.Equal(2, Marshal.ReadByte(pBuffer));
                Assert.True(USB5621A_FILE_Release(hFile));
                // A second release of the same file handle is refused.
                Assert.False(USB5621A_FILE_Release(hFile));
                System.IO.File.Delete(strFileName);
                // Once the file is deleted, OPEN_EXISTING fails.
                Assert.Equal((IntPtr)(-1), USB5621A_FILE_Create(strFileName, USB5621A_FILE_OPTMODE_OPEN_EXISTING));
                Assert.True(USB5621A_FILE_GetDiskFreeBytes(System.IO.Path.GetTempPath()) > 0);
            }
            finally
            {
                Marshal.FreeHGlobal(pBuffer);
            }
        }

        [Fact]
        public void DelayAndCpuTimeAgree()
        {
            int nRetUnit = -1;
            var strUnit = new sbyte[8];
            double fStart = USB5621A_USB5621A_AUX_GetCPUTime(USB5621A_UNIT_TYPE_MS, ref nRetUnit, strUnit);
            // A delay of 30000 must read as 30 to 1000 on the millisecond clock.
            Assert.True(USB5621A_AUX_DelayTime(30000));
            double fEnd = USB5621A_USB5621A_AUX_GetCPUTime(USB5621A_UNIT_TYPE_MS, ref nRetUnit, strUnit);
            Assert.InRange(fEnd - fStart, 30, 1000);
            // The child exits during the 300000 delay and its SIGCHLD reaches this process, yet
            // the elapsed time must still reach 300 ms.
            using (var child = System.Diagnostics.Process.Start("sleep", "0.05"))
            {
                fStart = USB5621A_USB5621A_AUX_GetCPUTime(USB5621A_UNIT_TYPE_MS, ref nRetUnit, strUnit);
                Assert.True(USB5621A_AUX_DelayTime(300000));
                Assert.True(child.HasExited);
            }
            fEnd = USB5621A_USB5621A_AUX_GetCPUTime(USB5621A_UNIT_TYPE_MS, ref nRetUnit, strUnit);
            Assert.True(fEnd - fStart >= 300, "the delay goes on through a signal");
            // Asking for milliseconds returns that unit, with a unit string starting with 'm'.
            Assert.Equal((USB5621A_UNIT_TYPE_MS, (sbyte)'m'), (nRetUnit, strUnit[0]));
            // AUTO returns a unit from S to D, and the reading in that unit is at least 1.
            double fAuto = USB5621A_USB5621A_AUX_GetCPUTime(USB5621A_UNIT_TYPE_AUTO, ref nRetUnit, strUnit);
            Assert.InRange(nRetUnit, USB5621A_UNIT_TYPE_S, USB5621A_UNIT_TYPE_D);
            Assert.True(fAuto >= 1);
        }
    }
}
