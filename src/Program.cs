/*
 * Opens logical USB5621A device 0, sets up a continuous four-channel analog input task, and prints
 * one value per channel each time the driver signals the event, until a key is pressed. The AI
 * calls run in a fixed chain: verify, init with the event, start, then the software trigger. The
 * first call that fails is recorded in strFailed, and the calls after it are skipped. Once the
 * device is open, stop, task release and device release run on every path.
 */
using System;
using System.Runtime.InteropServices;

namespace Sys
{
   class Program
   {
      public static USB5621A.USB5621A_AI_PARAM AIParam; //Declare a global variable for AI Task
      //System Level Function
      [DllImport("msvcrt.dll")]
      public static extern int _getch(); /*NO ASCII, echo disable*/
      [DllImport("msvcrt.dll")]
      public static extern int _kbhit();

      public const int WAIT_OBJECT_0 = 0;

      [DllImport("Kernel32.dll")]
      public static extern int WaitForSingleObject(IntPtr hHandle, int dwMilliseconds);

      [DllImport("Kernel32.dll")]
      public static extern IntPtr CreateEvent(string lpEventAttributes, bool bManualReset, bool bInitialState, string lpName);

      static void Main(string[] args)
      {
         IntPtr hDevice = USB5621A.USB5621A_DEV_Create(0, false); // Logical device 0
         // A handle of -1 means no device was opened, so the method returns before any cleanup.
         if (hDevice == (IntPtr)(-1))
         {
            Console.WriteLine("No USB5621A card was found!");
            return;
         }

         // CHParam0 keeps its zero default channel number, and CHParam1 to CHParam3 select
         // channels 1 to 3.
         AIParam.nSampChanCount = 4;                   // Channels AI0 to AI3
         AIParam.CHParam1.nChannel = 1;
         AIParam.CHParam2.nChannel = 2;
         AIParam.CHParam3.nChannel = 3;
         AIParam.nGroupLoops = 1;
         AIParam.nSampleRange = USB5621A.USB5621A_AI_SAMPRANGE_N10_P10V;
         AIParam.nSampleMode = USB5621A.USB5621A_AI_SAMPMODE_CONTINUOUS;
         AIParam.nSampsPerChan = 1024;
         AIParam.fSampleRate = 2048;                   // One block every half second

         // The event is auto-reset and starts unsignaled, so each successful wait consumes one
         // signal.
         IntPtr hEvent = CreateEvent(null, false, false, null);
         string strFailed = null;
         if (!USB5621A.USB5621A_AI_VerifyParam(hDevice, ref AIParam)) strFailed = "USB5621A_AI_VerifyParam";
         else if (!USB5621A.USB5621A_AI_InitTask(hDevice, ref AIParam, hEvent)) strFailed = "USB5621A_AI_InitTask";
         else if (!USB5621A.USB5621A_AI_StartTask(hDevice)) strFailed = "USB5621A_AI_StartTask";
         else if (!USB5621A.USB5621A_AI_SendSoftTrig(hDevice)) strFailed = "USB5621A_AI_SendSoftTrig";
         else
         {
            // The buffer holds one full read across all channels: 1024 * 4 = 4096 doubles.
            double[] fAnlgArray = new double[AIParam.nSampsPerChan * AIParam.nSampChanCount];
            uint nSampsPerChanRead = 0, nAvailSampsPerChan = 0;
            while (_kbhit() == 0)
            {
               // The 100 ms timeout keeps the loop polling _kbhit, so a keypress ends it promptly
               // even when no data arrives.
               if (WaitForSingleObject(hEvent, 100) != WAIT_OBJECT_0) continue;
               if (!USB5621A.USB5621A_AI_ReadAnalog(hDevice, fAnlgArray, AIParam.nSampsPerChan,
                  ref nSampsPerChanRead, ref nAvailSampsPerChan, 1.0))
               {
                  strFailed = "USB5621A_AI_ReadAnalog";
                  break;
               }
               // Only the first nSampChanCount values of each block are printed, with entry n
               // labelled AIn.
               for (int nChannel = 0; nChannel < AIParam.nSampChanCount; nChannel++)
                  Console.WriteLine("AI{0} = {1:+0.0000;-0.0000} V", nChannel, fAnlgArray[nChannel]);
               Console.WriteLine();
            }
            // Reads the key that _kbhit detected, so this returns at once.
            if (strFailed == null) _getch();
         }
         if (strFailed != null) Console.WriteLine("{0} failed!", strFailed);

         USB5621A.USB5621A_AI_StopTask(hDevice);
         USB5621A.USB5621A_AI_ReleaseTask(hDevice);
         USB5621A.USB5621A_DEV_Release(hDevice);
      }
   }
}
