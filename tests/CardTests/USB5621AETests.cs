using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Xunit;
using static Sys.USB5621AE;

namespace Sys.Tests
{
    /// <summary>The Ethernet card's C# declarations, called as a caller's code calls them.</summary>
    public class USB5621AETests : IDisposable
    {
        /// <summary>
        /// Overwrite 1 replaces any value left by an earlier test; the int result is not checked.
        /// </summary>
        [DllImport("libc")] static extern int setenv(string name, string value, int overwrite);

        /// <summary>
        /// Handle from CreateA; -1 means the open was refused, which the network test checks.
        /// </summary>
        readonly IntPtr hDevice;
        /// <summary>
        /// Receivers for the done, available and scaled counts the calls write back. They are
        /// fields only so each call can pass them by ref.
        /// </summary>
        uint nDone, nAvail, nScaled;

        public USB5621AETests()
        {
            // Channel 0 is expected to read -1.5 V and channel 1 4 V, as the scale checks in the
            // acquisition test show.
            setenv("USB5621AE_AI_INPUT", "-1.5,4", 1);
            hDevice = USB5621AE_DEV_CreateA("127.0.0.1", 1000, 1000);
        }

        /// <summary>
        /// The network test releases and moves the card itself; the result of this second release
        /// is not checked.
        /// </summary>
        public void Dispose() => USB5621AE_DEV_Release(hDevice);

        /// <summary>
        /// Decodes a fixed-size ASCII field up to its first NUL. A field with no NUL makes IndexOf
        /// return -1, and Slice then throws.
        /// </summary>
        static string Text(Span<byte> bytes) => Encoding.ASCII.GetString(bytes.Slice(0, bytes.IndexOf((byte)0)));

        [Fact]
        public void CardOpensAtItsNetAddressOnly()
        {
            var info = new DEVICE_NET_INFO_A();
            // Views the struct as raw bytes, so the address at offset 0 and the MAC text at offset
            // 48 can be read and written by position.
            var bytes = MemoryMarshal.AsBytes(MemoryMarshal.CreateSpan(ref info, 1));
            Assert.NotEqual((IntPtr)(-1), hDevice);
            // A second address is refused while the card still answers at 127.0.0.1.
            Assert.Equal((IntPtr)(-1), USB5621AE_DEV_CreateW("127.0.0.2", 1000, 1000));
            Assert.True(USB5621AE_GetNetCfgA(hDevice, ref info));
            Assert.Equal("127.0.0.1", Text(bytes.Slice(0, 16)));
            // The 21 bytes from offset 48 hold six upper-case hex pairs joined by dashes.
            Assert.Matches("^[0-9A-F]{2}(-[0-9A-F]{2}){5}$", Text(bytes.Slice(48, 21)));
            // Writes the new address and its NUL over the start of the struct, leaving the MAC
            // bytes as read.
            Encoding.ASCII.GetBytes("127.0.0.2\0").CopyTo(bytes);
            Assert.True(USB5621AE_SetNetCfgA(hDevice, ref info));
            // After the move is saved and the handle released, the old address no longer opens and
            // the new one does.
            Assert.True(USB5621AE_DEV_Release(hDevice));
            Assert.Equal((IntPtr)(-1), USB5621AE_DEV_CreateA("127.0.0.1", 1000, 1000));
            IntPtr hMoved = USB5621AE_DEV_CreateW("127.0.0.2", 1000, 1000);
            var infoW = new DEVICE_NET_INFO_W();
            // Views the wide struct as 69 chars from strIP0, at the same offsets as the ANSI view:
            // 16 for the address and 21 from 48 for the MAC.
            var chars = MemoryMarshal.CreateSpan(ref infoW.strIP0, 69);
            Assert.True(USB5621AE_GetNetCfgW(hMoved, ref infoW));
            Assert.Equal("127.0.0.2", new string(chars.Slice(0, 16)).TrimEnd('\0'));
            // The MAC read through the wide struct must equal the one read through the ANSI struct
            // before the move.
            Assert.Equal(Text(bytes.Slice(48, 21)), new string(chars.Slice(48, 21)).TrimEnd('\0'));
            "127.0.0.1\0".CopyTo(chars);
            // Moves the card back through the wide call and reads it through the ANSI call, so
            // both encodings reach the same setting.
            Assert.True(USB5621AE_SetNetCfgW(hMoved, ref infoW) && USB5621AE_GetNetCfgA(hMoved, ref info));
            Assert.Equal("127.0.0.1", Text(bytes.Slice(0, 16)));
        }

        [Fact]
        public void FiniteAcquisitionScalesWithAndWithoutGain()
        {
            var param = new USB5621AE_AI_PARAM();
            Assert.True(USB5621AE_AI_ResetParam(hDevice, ref param));
            // Two channels, with channel 1 at a gain of 2, taking 20 samples per channel at 1000
            // per second.
            param.nSampChanCount = 2;
            param.CHParam1.nChannel = 1;
            param.CHParam1.nSampleGain = USB5621AE_AI_SAMPGAIN_2MULT;
            param.nSampleMode = USB5621AE_AI_SAMPMODE_FINITE;
            param.nSampsPerChan = 20;
            param.fSampleRate = 1000;
            var loaded = new USB5621AE_AI_PARAM();
            // Save then Load into a new struct must give field-for-field equality, which
            // Assert.Equal checks on a struct through its Equals.
            Assert.True(USB5621AE_AI_VerifyParam(hDevice, ref param) && USB5621AE_AI_SaveParam(hDevice, ref param));
            Assert.True(USB5621AE_AI_LoadParam(hDevice, ref loaded));
            Assert.Equal(param, loaded);
            // No event handle is passed, so completion is found through WaitUntilTaskDone.
            Assert.True(USB5621AE_AI_InitTask(hDevice, ref loaded, IntPtr.Zero));
            Assert.True(USB5621AE_AI_StartTask(hDevice) && USB5621AE_AI_SendSoftTrig(hDevice));
            Assert.True(USB5621AE_AI_WaitUntilTaskDone(hDevice, 1.0));
            // 20 samples per channel for two channels fill 40 entries, interleaved. So entries 38
            // and 39 are the last channel 0 and channel 1 codes.
            var nBinArray = new ushort[40];
            Assert.True(USB5621AE_AI_ReadBinary(hDevice, nBinArray, 20, ref nDone, ref nAvail, 1.0));
            var status = new USB5621AE_AI_STATUS();
            Assert.True(USB5621AE_AI_GetStatus(hDevice, ref status));
            // The task reports done with all 20 samples per channel counted.
            Assert.Equal((1u, 20L), (status.bTaskDone, status.nSampsPerChanAcquired));
            Assert.True(USB5621AE_AI_StopTask(hDevice) && USB5621AE_AI_ReleaseTask(hDevice));

            var range = new USB5621AE_AI_VOLT_RANGE_INFO();
            var gain = new USB5621AE_AI_VOLT_GAIN_INFO();
            Assert.True(USB5621AE_AI_GetVoltRangeInfo(hDevice, 0, USB5621AE_AI_SAMPRANGE_N10_P10V, ref range));
            // Channel 16 is refused.
            Assert.False(USB5621AE_AI_GetVoltGainInfo(hDevice, 16, 0, ref gain));   // bad channel
            Assert.True(USB5621AE_AI_GetVoltGainInfo(hDevice, 1, USB5621AE_AI_SAMPGAIN_2MULT, ref gain));
            // This ScaleBinToVolt takes the gain as an IntPtr, so the record is copied into
            // unmanaged memory. Passing IntPtr.Zero scales channel 0's code, which was taken
            // without gain.
            IntPtr pGain = Marshal.AllocHGlobal(Marshal.SizeOf(gain));
            Marshal.StructureToPtr(gain, pGain, false);
            var fVolts = new double[1];
            // The scale calls take short, so the ushort codes are reinterpreted with their bits
            // unchanged.
            short nBin0 = (short)nBinArray[38], nBin1 = (short)nBinArray[39];
            Assert.True(USB5621AE_AI_ScaleBinToVolt(ref range, IntPtr.Zero, fVolts, ref nBin0, 1, ref nScaled));
            Assert.Equal(-1.5, fVolts[0], 3);
            Assert.True(USB5621AE_AI_ScaleBinToVolt(ref range, pGain, fVolts, ref nBin1, 1, ref nScaled));
            // Channel 1 was sampled at gain 2, so its code comes back as 4 V once the gain record
            // is applied.
            Assert.Equal(4.0, fVolts[0], 3);
            var nBins = new short[1];
            // Scaling 4 V with the same gain must give back exactly the code that was read.
            Assert.True(USB5621AE_AI_ScaleVoltToBin(ref range, pGain, nBins, new[] { 4.0 }, 1, ref nScaled));
            Assert.Equal(nBin1, nBins[0]);
            Marshal.FreeHGlobal(pGain);
        }

        [Fact]
        public void TimedOutputPlaysAtItsDoubleRate()
        {
            var param = new USB5621AE_AO_PARAM();
            Assert.True(USB5621AE_AO_ResetParam(hDevice, ref param));
            // Channel 0 on the 0 to 10 V range, three samples per channel at 100 per second.
            param.CHParam0.nSampleRange = USB5621AE_AO_SAMPRANGE_0_P10V;
            param.nSampleMode = USB5621AE_AO_SAMPMODE_FINITE;
            param.nSampsPerChan = 3;
            param.fSampleRate = 100.0;
            Assert.True(USB5621AE_AO_VerifyParam(hDevice, ref param) && USB5621AE_AO_SaveParam(hDevice, ref param));
            var loaded = new USB5621AE_AO_PARAM();
            Assert.True(USB5621AE_AO_LoadParam(hDevice, ref loaded));
            // Only the rate is compared after loading.
            Assert.Equal(100.0, loaded.fSampleRate);
            Assert.True(USB5621AE_AO_InitTask(hDevice, ref loaded, IntPtr.Zero));
            // One binary code and then two analog values make up the three samples the task plays.
            Assert.True(USB5621AE_AO_WriteBinary(hDevice, new ushort[] { 0x1000 }, 1, ref nDone, ref nAvail, 1.0));
            Assert.True(USB5621AE_AO_WriteAnalog(hDevice, new[] { 1.25, 2.5 }, 2, ref nDone, ref nAvail, 1.0));
            Assert.True(USB5621AE_AO_StartTask(hDevice) && USB5621AE_AO_SendSoftTrig(hDevice));
            Assert.True(USB5621AE_AO_WaitUntilTaskDone(hDevice, 1.0));
            var status = new USB5621AE_AO_STATUS();
            Assert.True(USB5621AE_AO_GetStatus(hDevice, ref status));
            // The task reports done with all three samples counted.
            Assert.Equal((1u, 3ul), (status.bTaskDone, status.nSampsPerChanAcquired));
            var fAnlgArray = new double[2];
            var nBinArray = new ushort[2];
            Assert.True(USB5621AE_AO_ReadbackAnalog(hDevice, fAnlgArray) && USB5621AE_AO_ReadbackBinary(hDevice, nBinArray));
            // Readback holds the last value played, 2.5 V. On 0 to 10 V its code is 2.5 / 10 ×
            // 0x10000 = 0x4000.
            Assert.Equal((2.5, (ushort)0x4000), (fAnlgArray[0], nBinArray[0]));
            Assert.True(USB5621AE_AO_StopTask(hDevice) && USB5621AE_AO_ReleaseTask(hDevice));

            var info = new USB5621AE_AO_MAIN_INFO();
            var range = new USB5621AE_AO_VOLT_RANGE_INFO();
            var rate = new USB5621AE_AO_SAMP_RATE_INFO();
            Assert.True(USB5621AE_AO_GetMainInfo(hDevice, ref info) && USB5621AE_AO_GetRateInfo(hDevice, ref rate));
            // Two output channels and six ranges.
            Assert.Equal((2u, 6u), (info.nChannelCount, info.nSampRangeCount));
            Assert.True(USB5621AE_AO_GetVoltRangeInfo(hDevice, 1, USB5621AE_AO_SAMPRANGE_0_P10V, ref range));
            var nBins = new short[1];
            var fVolts = new double[1];
            // A round trip of 2.5 V gives code 0x4000 and exactly 2.5 V again.
            Assert.True(USB5621AE_AO_ScaleVoltToBin(ref range, nBins, new[] { 2.5 }, 1, ref nScaled));
            Assert.True(USB5621AE_AO_ScaleBinToVolt(ref range, fVolts, nBins, 1, ref nScaled));
            Assert.Equal((0x4000, 2.5), (nBins[0], fVolts[0]));
        }

        [Fact]
        public void CounterCountsDownWhileStarted()
        {
            // Counter 0 starts at 500000. After about 10 ms of running it must be below that but
            // not under zero.
            var param = new USB5621AE_CTR_PARAM { nInitValue = 500000 };
            uint nCount = 0;
            Assert.True(USB5621AE_CTR_InitTask(hDevice, 0, ref param) && USB5621AE_CTR_StartTask(hDevice, 0));
            Thread.Sleep(10);
            Assert.True(USB5621AE_CTR_StopTask(hDevice, 0) && USB5621AE_CTR_ReadCounter(hDevice, 0, ref nCount));
            Assert.InRange(nCount, 0u, 500000u - 1);
            Assert.True(USB5621AE_CTR_ReleaseTask(hDevice, 0));
            Assert.False(USB5621AE_CTR_ReadCounter(hDevice, 0, ref nCount));      // released
        }

        [Fact]
        public void LinesFollowTheirPort()
        {
            uint nPortData = 0, nLineData = 0;
            var bLines = new uint[] { 0, 1, 0, 0, 0, 0, 0, 1 };
            Assert.True(USB5621AE_DIO_WriteLines(hDevice, USB5621A_DIO_PORT0, bLines));
            Assert.True(USB5621AE_DIO_WriteLine(hDevice, USB5621A_DIO_PORT0, 0, 1));
            Assert.True(USB5621AE_DIO_ReadPort(hDevice, USB5621A_DIO_PORT0, ref nPortData));
            Assert.Equal(0x83u, nPortData);
            Assert.True(USB5621AE_DIO_WritePort(hDevice, USB5621A_DIO_PORT1, 0x10));
            Assert.True(USB5621AE_DIO_ReadLines(hDevice, USB5621A_DIO_PORT1, bLines));
            Assert.Equal(new uint[] { 0, 0, 0, 0, 1, 0, 0, 0 }, bLines);
            Assert.True(USB5621AE_DIO_ReadLine(hDevice, USB5621A_DIO_PORT1, 4, ref nLineData));
            Assert.Equal(1u, nLineData);
        }
    }
}
