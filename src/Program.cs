using System;
using System.Runtime.InteropServices;

namespace Sys
{
   class Program
   {
      /// <summary>
      /// A single static parameter block shared by the demo's AI task; it begins zeroed, so its
      /// reserved fields already meet the must-be-zero rule.
      /// </summary>
      public static USB5621A.USB5621A_AI_PARAM AIParam; //Declare a global variable for AI Task
      //System Level Function
      [DllImport("msvcrt.dll")]
      public static extern int _getch(); /*NO ASCII, echo disable*/
      [DllImport("msvcrt.dll")]
      public static extern int _kbhit();

      /// <summary>
      /// WaitForSingleObject returns this value when the event was signalled before the timeout ran
      /// out.
      /// </summary>
      public const int WAIT_OBJECT_0 = 0;

      [DllImport("Kernel32.dll")]
      public static extern int WaitForSingleObject(IntPtr hHandle, int dwMillisenconds);

      /// <summary>
      /// Passing null for lpEventAttributes and lpName creates an unnamed event with default
      /// security; the returned handle is what InitTask takes as pSampEvent.
      /// </summary>
      [DllImport("Kernel32.dll")]
      public static extern IntPtr CreateEvent(string lpEventAttributes, bool bManualReset, bool bInitialState, string lpName);
   }
}
