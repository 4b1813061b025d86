using System;
using System.Runtime.InteropServices;

namespace Sys
{
    /// <summary>
    /// Managed mirror of the native card interface; every struct below is passed by ref to the
    /// native library, so field order and field types must match the native layout exactly or the
    /// native side reads shifted data.
    /// </summary>
    public class USB5621A
    {
        // ------------------------------------------------------------
        // Const defined for USB5621A specification
        // ------------------------------------------------------------
        public const int USB5621A_AI_MAX_CHANNELS = 16;            //Analog input channel count
        public const int USB5621A_AO_MAX_CHANNELS = 2;             //Analog output channel count
        public const int USB5621A_DIO_MAX_PORTS = 2;               //Digital port count
        public const int USB5621A_DIO_PORT0_MAX_LINES = 8;         //Digital line count of DIO port 0
        public const int USB5621A_DIO_PORT1_MAX_LINES = 8;         //Digital line count of DIO port 1

        // ------------------------------------------------------------
        // DIO port code definition
        // ------------------------------------------------------------
        public const int USB5621A_DIO_PORT0 = 0;                    //Port 0
        public const int USB5621A_DIO_PORT1 = 1;                    //Port 1

        // ------------------------------------------------------------
        // AI sample gain code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_SAMPGAIN_1MULT = 0;            //1 multiplier
        public const int USB5621A_AI_SAMPGAIN_2MULT = 1;            //2 multiplier
        public const int USB5621A_AI_SAMPGAIN_4MULT = 2;            //4 multiplier
        public const int USB5621A_AI_SAMPGAIN_8MULT = 3;            //8 multiplier

        // ------------------------------------------------------------
        // AI ref ground mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_REFGND_RSE = 0;                //Single-ended
        public const int USB5621A_AI_REFGND_NRSE = 1;               //Non-referenced single-ended
        public const int USB5621A_AI_REFGND_DIFF = 2;               //Differential
        
        // ------------------------------------------------------------
        // AI channel scan mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_CHAN_SCANMODE_CONTINUOUS = 0;  //Continuous scan
        public const int USB5621A_AI_CHAN_SCANMODE_GROUP = 1;       //Group scan

        // ------------------------------------------------------------
        // AI sample signal code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_SAMPSIGNAL_AI = 0;             //Use channel AI signal
        public const int USB5621A_AI_SAMPSIGNAL_0V = 1;             //Use 0V reference
        public const int USB5621A_AI_SAMPSIGNAL_2D5V = 2;           //Use 2.5V reference (Fixed ranges only)
        public const int USB5621A_AI_SAMPSIGNAL_5V = 3;             //Use 5V reference (Fixed ranges only)

        // ------------------------------------------------------------
        // AI sample range code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_SAMPRANGE_N10_P10V = 0;        //Range: -10V to 10V
        public const int USB5621A_AI_SAMPRANGE_N5_P5V = 1;          //Range: -5V to 5V
        public const int USB5621A_AI_SAMPRANGE_N2D5_P2D5V = 2;      //Range: -2.5V to 2.5V
        public const int USB5621A_AI_SAMPRANGE_0_P10V = 3;          //Range: 0V to 10V
        public const int USB5621A_AI_SAMPRANGE_0_P5V = 4;           //Range: 0V to 5V

        // ------------------------------------------------------------
        // AI sample mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_SAMPMODE_ONE_DEMAND = 0;       //One sample on demand
        public const int USB5621A_AI_SAMPMODE_FINITE = 2;           //Finite acquisition
        public const int USB5621A_AI_SAMPMODE_CONTINUOUS = 3;       //Continuous acquisition

        // ------------------------------------------------------------
        // AI clock source mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_CLKSRC_LOCAL = 0;              //ON board clock
        public const int USB5621A_AI_CLKSRC_CLKIN = 1;              //External CLK IN clock
        
        // ------------------------------------------------------------
        // AI digital trigger mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_TRIGDIR_FALLING = 0;           //Trigged on the falling edge
        public const int USB5621A_AI_TRIGDIR_RISING = 1;            //Trigged on the rising edge
        public const int USB5621A_AI_TRIGDIR_CHANGE = 2;            //Triggered on the state change

        // ------------------------------------------------------------
        // AI/AO polar mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AI_POLAR_BIPOLAR = 0;             //Bipolar
        public const int USB5621A_AI_POLAR_UNIPOLAR = 1;            //Unipolar

        // ------------------------------------------------------------
        // AO sample range code definition
        // ------------------------------------------------------------
        public const int USB5621A_AO_SAMPRANGE_0_P5V = 0;           //Range: 0V to 5V
        public const int USB5621A_AO_SAMPRANGE_0_P10V = 1;          //Range: 0V to 10V
        public const int USB5621A_AO_SAMPRANGE_0_P10D8V = 2;        //Range: 0V to 10.8V
        public const int USB5621A_AO_SAMPRANGE_N5_P5V = 3;          //Range: -5V to 5V
        public const int USB5621A_AO_SAMPRANGE_N10_P10V = 4;        //Range: -10V to 10V
        public const int USB5621A_AO_SAMPRANGE_N10D8_P10D8V = 5;    //Range: -10.8V to 10.8V
        /// <summary>
        /// Unlike the other AO range codes this is an unsigned all-ones value, so it does not fit
        /// an int and has to be cast when stored in a uint field.
        /// </summary>
        public const uint USB5621A_AO_SAMPRANGE_FROM_DEVICE = 0xFFFFFFFF;

        // ------------------------------------------------------------
        // AO sample mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AO_SAMPMODE_ONE_DEMAND = 0;       //One sample on demand
        public const int USB5621A_AO_SAMPMODE_ONE_HWTIMED = 1;      //One sample when a hardware signal occurs
        public const int USB5621A_AO_SAMPMODE_FINITE = 2;           //Finite acquisition
        public const int USB5621A_AO_SAMPMODE_CONTINUOUS = 3;       //Continuous acquisition

        // ------------------------------------------------------------
        // AO clock source mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AO_CLKSRC_LOCAL = 0;              //ON board clock
        public const int USB5621A_AO_CLKSRC_CLKIN = 1;              //External CLK IN clock
        
        // ------------------------------------------------------------
        // AO digital trigger mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AO_TRIGDIR_FALLING = 0;           //Trigged on the falling edge
        public const int USB5621A_AO_TRIGDIR_RISING = 1;            //Trigged on the rising edge
        public const int USB5621A_AO_TRIGDIR_CHANGE = 2;            //Triggered on the state change

        // ------------------------------------------------------------
        // AO polar mode code definition
        // ------------------------------------------------------------
        public const int USB5621A_AO_POLAR_BIPOLAR = 0;             //Bipolar
        public const int USB5621A_AO_POLAR_UNIPOLAR = 1;            //Unipolar

        // ------------------------------------------------------------
        // Counter gate mode code definition
        // ------------------------------------------------------------
        public const uint USB5621A_CTR_GATEMODE_POSITIVE_0 = 0;     //Positive gating 0
        public const uint USB5621A_CTR_GATEMODE_RISING_1 = 1;       //Rising edge gating 1
        public const uint USB5621A_CTR_GATEMODE_POSITIVE_2 = 2;     //Positive gating 2
        public const uint USB5621A_CTR_GATEMODE_POSITIVE_3 = 3;     //Positive gating 3
        public const uint USB5621A_CTR_GATEMODE_POSITIVE_4 = 4;     //Positive gating 4
        public const uint USB5621A_CTR_GATEMODE_RISING_5 = 5;       //Rising edge gating 5

        // ------------------------------------------------------------
        // Specific status code definition
        // ------------------------------------------------------------
        public const uint ERROR_NO_AVAILABLE_SAMPS = 0xE0000001;    //No available samples
        public const uint ERROR_TASK_FAIL = 0xE0000002;             //Task failed
        public const uint ERROR_RATE_OVER_RANGE = 0xE0000003;       //Over range

        // ------------------------------------------------------------
        // Specific Structure defined for USB5621A AI
        // ------------------------------------------------------------

        /*!
        Structure to store analog input channel parameter
        !*/
        public struct USB5621A_AI_CH_PARAM
        {
            public uint nChannel;                           //In: Channel number                    {0 ~ (Channel-1)}
            /*
                USB5621A:Channel = 16;
            */
            public uint nSampleGain;                        //In: Sample gain                       {ref. USB5621A_AI_SAMPGAIN_x}
            public uint nRefGround;                         //In: Reference ground mode             {ref. USB5621A_AI_REFGND_x}
            public uint nReserved0;                         //Reserved
            public uint nReserved1;                         //Reserved
            public uint nReserved2;                         //Reserved
        }

        /*!
        Structure to store analog input main information
        !*/
        public struct USB5621A_AI_MAIN_INFO
        {
            public uint nChannelCount;                      //Out: Channel count for operation              {1 ~ 16}
            public uint nSampRangeCount;                    //Out: Support voltage range count              {1 ~ 10}
            public uint nSampGainCount;                     //Out: Support sample gain count                {1 ~ 4}
            public uint nCouplingCount;                     //Out: Support coupling count, reserved for HS  {0}
            public uint nImpedanceCount;                    //Out: Support impedance count, reserved for HS {0}
            /// <summary>
            /// Worked example: a value of 2048 in units of 128 bytes is 2048 * 128 = 262144 bytes
            /// of sample memory.
            /// </summary>
            public uint nDepthOfMemory;                     //Out: Specific the memory size in unit of 128-B, {*2048}

            public uint nSampResolution;                    //Out: Analog input resolution          {16}
            /// <summary>
            /// The code count is 2 to the power of the resolution: 16 bits gives 0x10000 = 65536
            /// codes.
            /// </summary>
            public uint nSampCodeCount;                     //Out: ADC code count                   {0x10000}

            public uint nTrigLvlResolution;                 //Out: Analog trig level resolution     {16}
            public uint nTrigLvlCodeCount;                  //Out: Analog trig level code count     {0x10000}

            public uint nReserved0;                         //Reserved, Out: VXD Version
            public uint nReserved1;                         //Reserved, Out: API  Version
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
            public uint nReserved4;                         //Reserved
        }

        /*!
        Structure to store application defined parameters for analog input task
        !*/
        public struct USB5621A_AI_PARAM
        {
            public uint nSampChanCount;                     //{1 ~ 16}
            /// <summary>
            /// The sixteen channel slots are separate fields rather than an array so that the
            /// struct stays blittable and inline; only the first nSampChanCount slots are meant to
            /// be filled, and removing or reordering a slot shifts every field after it.
            /// </summary>
            public USB5621A_AI_CH_PARAM CHParam0;
            public USB5621A_AI_CH_PARAM CHParam1;
            public USB5621A_AI_CH_PARAM CHParam2;
            public USB5621A_AI_CH_PARAM CHParam3;
            public USB5621A_AI_CH_PARAM CHParam4;
            public USB5621A_AI_CH_PARAM CHParam5;
            public USB5621A_AI_CH_PARAM CHParam6;
            public USB5621A_AI_CH_PARAM CHParam7;
            public USB5621A_AI_CH_PARAM CHParam8;
            public USB5621A_AI_CH_PARAM CHParam9;
            public USB5621A_AI_CH_PARAM CHParam10;
            public USB5621A_AI_CH_PARAM CHParam11;
            public USB5621A_AI_CH_PARAM CHParam12;
            public USB5621A_AI_CH_PARAM CHParam13;
            public USB5621A_AI_CH_PARAM CHParam14;
            public USB5621A_AI_CH_PARAM CHParam15;    

            /* Clock and Scan Operation */
            public uint nChanScanMode;                      //{ref. USB5621A_AI_CHAN_SCANMODE_x}
            public uint nGroupLoops;                        //{1 ~ 0x7FFFFFFF}
            /// <summary>
            /// Worked example from the stated formula: a divider of 8 gives 8 * 24 / 192 MHz = 1
            /// microsecond between group scans; 0 selects the maximum rate.
            /// </summary>
            public uint nGroupInterval;                     //{0: Max Rate, nSampRateDivider * 24 / 192 MHz}
            /*
                Group interval is use to specific the interval time between two group scanning.
            */

            /* Sample Configuration */
            public uint nSampleSignal;                      //{ref. USB5621A_AI_SAMPSIGNAL_x}
            public uint nSampleRange;                       //{ref. USB5621A_AI_SAMPRANGE_x}
            public uint nSampleMode;                        //{ref. USB5621A_AI_SAMPMODE_x}
            public uint nSampsPerChan;                      //{1 ~ 0x7FFFFFFF}
            /// <summary>
            /// This is a double here but a float in the AO parameter struct; each type must stay as
            /// declared, because changing it alters the struct size seen by the native side.
            /// </summary>
            public double fSampleRate;                      //{fMinRate ~ fMaxRate}

            /* Clock Source and Clock Output */
            public uint nClockSource;                       //{ref. USB5621A_AI_CLKSRC_x}
            public uint bClockOutput;                       //{TRUE, FALSE}
            /// <summary>
            /// The reserved fields keep the native layout aligned; set them to 0 as stated, and a
            /// default-constructed struct already does so.
            /// </summary>
            public uint nReserved0;                         //Reserved, Must be set to 0
            public uint nReserved1;                         //Reserved, Must be set to 0

            /* Trigger Configuration */
            /* Digital Trigger */
            public uint bDTriggerEn;                        //{TRUE, FALSE}
            public uint nDTriggerDir;                       //{ref. USB5621A_AI_TRIGDIR_x}

            /* Analog Trigger */
            public uint bATriggerEn;                        //{TRUE, FALSE}
            public uint nATriggerDir;                       //{ref. USB5621A_AI_TRIGDIR_x}
            public double fTriggerLevel;                    //{min volt ~ max volt}
            public uint nTriggerSens;                       //HW fixed sensitive range {0: voltage/1000}

            /* Delay trigger configuration */
            public uint nDelaySamps;                        //{0 ~ 0xFFFFFFFF}
            public uint nReserved2;                         //Reserved, Must be set to 0;
            public uint nReserved3;                         //Reserved, Must be set to 0;
            public uint nReserved4;                         //Reserved, Must be set to 0;
            public uint nReserved5;                         //Reserved, Must be set to 0;
            public uint nReserved6;                         //Reserved, Must be set to 0;
        }

        /*!
        Structure to store analog input sample rate information
        !*/
        public struct USB5621A_AI_SAMP_RATE_INFO
        {
            /*
                HS : sample_rate = timer_base / sample_divider
                     sample_rate_divider = n * 4 + 36     { n {0,1,...,0x00FFFFFF} }
            */

            public double fMaxRate;                         //Max rate
            public double fMinRate;                         //Min rate
            public double fTimerBase;                       //Timer base rate
            public uint nDivideMode;                        //Divide mode
            public uint nRateType;                          //Rate type
            public uint nReserved0;                         //Reserved
            public uint nReserved1;                         //Reserved
        }

        /*!
        Structure to store the analog input status information
        !*/
        public struct USB5621A_AI_STATUS
        {
            public uint bTaskDone;                          //TRUE means the user specific samples has been acquired
            public uint bTriggered;                         //TRUE means the device has been triggered
            public uint nTaskState;                         //Task State
            public uint nAvailSampsPerChan;                 //Available samples per channel
            public uint nMaxAvailSampsPerChan;              //Max available samples per channel
            public uint nBufSampsPerChan;                   //Buffered samples per channel
            /// <summary>
            /// This is a 64-bit count, while the matching AO status field is unsigned 64-bit; keep
            /// both widths so the layout after them lines up.
            /// </summary>
            public long nSampsPerChanAcquired;              //Actualy sample count
            public uint nHardOverflowCnt;                   //HW overflow size
            public uint nSoftOverflowCnt;                   //SW overflow size
            public uint nInitTaskCnt;                       //InitTask function size
            public uint nReleaseTaskCnt;                    //ReleaseTask function size
            public uint nStartTaskCnt;                      //StartTask function size
            public uint nStopTaskCnt;                       //StopTask function size
            public uint nTransRate;                         //The Transfer rate per second
            public uint nReserved0;                         //Redeserved
            public uint nReserved1;                         //Redeserved
            public uint nReserved2;                         //Redeserved
        }

        /*!
        Structure to store analog input gain information
        !*/
        public struct USB5621A_AI_VOLT_GAIN_INFO
        {
            public uint nSampleGain;                        //Sample gain
            public uint nReserved0;                         //Reserved
            public double fAmpFactor;                       //Amplitude factor
            /// <summary>
            /// The description is sixteen single-byte fields laid out in place of an inline
            /// character array; together they occupy 16 bytes, and the text must be read from them
            /// byte by byte.
            /// </summary>
            public sbyte strDesc0;                          //Description
            public sbyte strDesc1;                          //Description
            public sbyte strDesc2;                          //Description
            public sbyte strDesc3;                          //Description
            public sbyte strDesc4;                          //Description
            public sbyte strDesc5;                          //Description
            public sbyte strDesc6;                          //Description
            public sbyte strDesc7;                          //Description
            public sbyte strDesc8;                          //Description
            public sbyte strDesc9;                          //Description
            public sbyte strDesc10;                         //Description
            public sbyte strDesc11;                         //Description
            public sbyte strDesc12;                         //Description
            public sbyte strDesc13;                         //Description
            public sbyte strDesc14;                         //Description
            public sbyte strDesc15;                         //Description

            public uint nReserved1;                         //Reserved
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
            public uint nReserved4;                         //Reserved
        }

        /*!
        Structure to store analog input voltage range information
        !*/
        public struct USB5621A_AI_VOLT_RANGE_INFO
        {
            public uint nSampleRange;                       //Sample range
            public uint nReserved0;                         //Reserved
            public double fMaxVolt;                         //Maximum voltage
            public double fMinVolt;                         //Minimum voltage
            public double fAmplitude;                       //Amplitude
            public double fHalfOfAmp;                       //Half of amplitude
            public double fCodeWidth;                       //Code width
            public double fOffsetVolt;                      //Offset voltage
            public double fOffsetCode;                      //Offset code
            /// <summary>
            /// Sixteen inline bytes of description text; their order and count fix the offsets of
            /// nPolarity and the fields after it.
            /// </summary>
            public sbyte strDesc0;                          //Description
            public sbyte strDesc1;                          //Description
            public sbyte strDesc2;                          //Description
            public sbyte strDesc3;                          //Description
            public sbyte strDesc4;                          //Description
            public sbyte strDesc5;                          //Description
            public sbyte strDesc6;                          //Description
            public sbyte strDesc7;                          //Description
            public sbyte strDesc8;                          //Description
            public sbyte strDesc9;                          //Description
            public sbyte strDesc10;                         //Description
            public sbyte strDesc11;                         //Description
            public sbyte strDesc12;                         //Description
            public sbyte strDesc13;                         //Description
            public sbyte strDesc14;                         //Description
            public sbyte strDesc15;                         //Description
            public uint nPolarity;                          //Polarity
            public uint nCodeCount;                         //Code count
            public int nMaxCode;                            //Max code
            public int nMinCode;                            //Min code
            public uint nReserved1;                         //Reserved
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
            public uint nReserved4;                         //Reserved
        }

        // ------------------------------------------------------------
        // Specific Structure defined for USB5621A AO
        // ------------------------------------------------------------

        /*!
        Structure to store the analog output channel parameter
        !*/
        public struct USB5621A_AO_CH_PARAM
        {
            public uint bChannelEn;                         //{TRUE, FALSE}
            public uint nSampleRange;                       //{ref. USB5621A_AO_SAMPRANGE_x}
            public uint nReserved0;                         //Reserved
            public uint nReserved1;                         //Reserved
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
        }

        /*!
        Structure to store analog output main information
        !*/
        public struct USB5621A_AO_MAIN_INFO
        {
            public uint nChannelCount;                      //Output channel count                          {1 ~ 2}
            public uint nSampRangeCount;                    //Voltage range count                           {1 ~ 6}
            public uint nSampGainCount;                     //Sample gain count                             {0}
            public uint nCouplingCount;                     //Coupling count,reserved for HS                {0}
            public uint nImpedanceCount;                    //Impedance count, reserved for HS              {0}
            /// <summary>
            /// Worked example: 1024 units of 128 bytes is 1024 * 128 = 131072 bytes.
            /// </summary>
            public uint nDepthOfMemory;                     //Memory size (Unit: 128 B), {1024}             {64 Kb}
            public uint nSampResolution;                    //DAC resolution                                {16}
            public uint nSampCodeCount;                     //DAC range                                     {0x10000}"
            public uint nTrigLvlResolution;                 //Trigger resolution                            {16}
            public uint nTrigLvlCodeCount;                  //Trigger range                                 {0x10000}

            public uint nReserved0;                         //Reserved, Out: driver Version
            public uint nReserved1;                         //Reserved, Out: api Version
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
        }

        /*!
        Structure to store application defined parameters for analog output task
        !*/
        public struct USB5621A_AO_PARAM
        {
            public USB5621A_AO_CH_PARAM CHParam0;           //{ref. USB5621A_AO_SAMPRANGE_x}
            public USB5621A_AO_CH_PARAM CHParam1;           //{ref. USB5621A_AO_SAMPRANGE_x}

            /* Clock and Scan Operation */
            public uint nSampleMode;                      //{ref. USB5621A_AO_SAMPMODE_x}
            public uint nSampsPerChan;                      //is ignored if sample mode is continuous

            /* Sample Configuration */
            public float fSampleRate;                     //internal clock source only

            /* Clock Source and Clock Output */
            public uint nClockSource;                     //{ref. USB5621A_AO_CLKSRC_x}
            public uint bClockOutput;                     //route the internal clock to CLKOUT, FALSE {default}

            /* Waveform Regeneration Mode */
            public uint bRegenModeEn;                     //Regeneration {TRUE} / Non-regeneraion {FALSE}
            public uint nReserved0;                         //Reserved

            /* Trigger Configuration */
            /* Digital Trigger */
            public uint bDTriggerEn;                      //{TRUE, FALSE}
            public uint nDTriggerDir;                     //{ref. USB5621A_AO_TRIGDIR_x}

            /* Analog Trigger */
            public uint bATriggerEn;                      //{TRUE, FALSE}
            public uint nATriggerDir;                     //{ref. USB5621A_AO_TRIGDIR_x}
            public double fTriggerLevel;                  //{minimum_volt’maximum_volt}
            public uint nTriggerSens;                     //HW fixed sensitive range is voltage/1000 {TrigLvlResolution_Code/ 1000}

            /* Delay trigger configuration */
            public uint nDelaySamps;                      //{0 ~ 0x0FFFFFFFF}
            public uint nReserved1;                         //Reserved
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
            public uint nReserved4;                         //Reserved
            public uint nReserved5;                         //Reserved
        }


        /*!
        Structure to store analog output sample rate information
        !*/
        public struct USB5621A_AO_SAMP_RATE_INFO
        {
            public double fMaxRate;                         //Max rate
            public double fMinRate;                         //Min rate
            public double fTimerBase;                       //Timer base rate
            public uint nDivideMode;                        //Divide mode
            public uint nRateType;                          //Rate type
            public uint nReserved0;                         //Reserved
            public uint nReserved1;                         //Reserved
        }

        /*!
        Structure to store the analog output status information
        !*/
        public struct USB5621A_AO_STATUS
        {
            public uint bTaskDone;                          //TRUE means the user specific samples has been acquired
            public uint bTriggered;                         //TRUE measna the device has been triggered
            public uint nTaskState;                         //Task State
            public uint nAvailSampsPerChan;                 //Available samples per channel
            public uint nMaxAvailSampsPerChan;              //Max available samples per channel
            public uint nBufSampsPerChan;                   //Buffered samples per channel
            public ulong nSampsPerChanAcquired;             //Actualy sample count
            public uint nHardUnderflowCnt;                  //HW underflow size
            public uint nSoftUnderflowCnt;                  //SW underflow size
            public uint nInitTaskCnt;                       //InitTask function size
            public uint nReleaseTaskCnt;                    //ReleaseTask function size
            public uint nStartTaskCnt;                      //StartTask function size
            public uint nStopTaskCnt;                       //StopTask function size
            public uint nTransRate;                         //The Transfer rate per second
            public uint nReserved0;                         //Redeserved
            public uint nReserved1;                         //Redeserved
            public uint nReserved2;                         //Redeserved
            public uint nReserved3;                         //Redeserved
            public uint nReserved4;                         //Redeserved
        }

        /*!
        Structure to store analog output voltage range information
        !*/
        public struct USB5621A_AO_VOLT_RANGE_INFO
        {
            public uint nSampleRange;
            public uint nReserved0;                         //Reserved
            public double fMaxVolt;                         //Maximum voltage
            public double fMinVolt;                         //Minimum voltage
            public double fAmplitude;                       //Amplitude
            public double fHalfOfAmp;                       //Half of amplitude
            public double fCodeWidth;                       //Code width
            public double fOffsetVolt;                      //Offset voltage
            public double fOffsetCode;                      //Offset code
            public sbyte strDesc0;                          //Description
            public sbyte strDesc1;                          //Description
            public sbyte strDesc2;                          //Description
            public sbyte strDesc3;                          //Description
            public sbyte strDesc4;                          //Description
            public sbyte strDesc5;                          //Description
            public sbyte strDesc6;                          //Description
            public sbyte strDesc7;                          //Description
            public sbyte strDesc8;                          //Description
            public sbyte strDesc9;                          //Description
            public sbyte strDesc10;                         //Description
            public sbyte strDesc11;                         //Description
            public sbyte strDesc12;                         //Description
            public sbyte strDesc13;                         //Description
            public sbyte strDesc14;                         //Description
            public sbyte strDesc15;                         //Description
            public uint nPolarity;                          //Polarity
            public uint nCodeCount;                         //Code count
            public int nMaxCode;                            //Max code
            public int nMinCode;                            //Min code
            public uint nReserved1;                         //Reserved
            public uint nReserved2;                         //Reserved
            public uint nReserved3;                         //Reserved
            public uint nReserved4;                         //Reserved
        }

        /// <summary>
        /// Parameters for one counter channel; the channel number is passed separately to each
        /// counter call.
        /// </summary>
        public struct USB5621A_CTR_PARAM
        {
           public uint nGateMode;                          //Gate mode {ref. USB5621A_CTR_GATEMODE_x}
           public uint nInitValue;                         //Initial count
           public uint nReserved0;                         //Reserved
           public uint nReserved1;                         //Reserved
           public uint nReserved2;                         //Reserved
           public uint nReserved3;                         //Reserved
        }

        /*!
        Prototype for the device creation
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DEV_Create")]
        public static extern IntPtr USB5621A_DEV_Create(uint nDeviceIdx, bool bUsePhysIdx);

        /*!
        Prototype for the get the device count
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DEV_GetCount")]
        public static extern uint USB5621A_DEV_GetCount();
        /*!
        Prototype for the get device index
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DEV_GetCurrentIdx")]
        public static extern bool USB5621A_DEV_GetCurrentIdx(IntPtr hDevice, ref uint pLgcIdx, ref uint pPhysIdx);

        /*!
        Protype for the get device speed
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DEV_GetSpeed")]
        public static extern bool USB5621A_DEV_GetSpeed(IntPtr hDevice, ref uint pSpeed);

        /*!
         Protype for the device release
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DEV_Release")]
        public static extern bool USB5621A_DEV_Release(IntPtr hDevice);

        /*!
         Prototype for the analog input device
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_InitTask")]
        public static extern bool USB5621A_AI_InitTask(IntPtr hDevice, ref USB5621A_AI_PARAM pAIParam, IntPtr pSampEvent);

        /// <summary>
        /// The AI calls below take the handle returned by USB5621A_DEV_Create; the task has to be
        /// initialised with InitTask before it is started, and stopped before it is released.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_StartTask")]
        public static extern bool USB5621A_AI_StartTask(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_SendSoftTrig")]
        public static extern bool USB5621A_AI_SendSoftTrig(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_GetStatus")]
        public static extern bool USB5621A_AI_GetStatus(IntPtr hDevice, ref USB5621A_AI_STATUS pAIStatus);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_WaitUntilTaskDone")]
        public static extern bool USB5621A_AI_WaitUntilTaskDone(IntPtr hDevice, double fTimeout);

        /// <summary>
        /// fAnlgArray is marshalled as a plain array, so the caller has to allocate it with at
        /// least nReadSampsPerChan times the channel count elements.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_ReadAnalog")]
        public static extern bool USB5621A_AI_ReadAnalog(IntPtr hDevice, double[] fAnlgArray, uint nReadSampsPerChan,
            ref uint pSampsPerChanRead, ref uint pAvailSampsPerChan, double fTimeout);

        /// <summary>
        /// nBinArray is sized the same way as the analog read buffer: samples per channel times
        /// channel count.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_ReadBinary")]
        public static extern bool USB5621A_AI_ReadBinary(IntPtr hDevice, ushort[] nBinArray, uint nReadSampsPerChan,
            ref uint pSampsPerChanRead, ref uint pAvailSampsPerChan, double fTimeout);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_StopTask")]
        public static extern bool USB5621A_AI_StopTask(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_ReleaseTask")]
        public static extern bool USB5621A_AI_ReleaseTask(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_GetMainInfo")]
        public static extern bool USB5621A_AI_GetMainInfo(IntPtr hDevice, ref USB5621A_AI_MAIN_INFO pMainInfo);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_GetVoltRangeInfo")]
        public static extern bool USB5621A_AI_GetVoltRangeInfo(IntPtr hDevice, uint nChannel,
            uint nSampleRange, ref USB5621A_AI_VOLT_RANGE_INFO pRangeInfo);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_GetVoltGainInfo")]
        public static extern bool USB5621A_AI_GetVoltGainInfo(IntPtr hDevice, uint nChannel,
            uint nSampleGain, ref USB5621A_AI_VOLT_GAIN_INFO pGainInfo);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_GetRateInfo")]
        public static extern bool USB5621A_AI_GetRateInfo(IntPtr hDevice, ref USB5621A_AI_SAMP_RATE_INFO pRateInfo);

        /// <summary>
        /// Only one Int16 is passed by ref here, so the native side receives the address of that
        /// single value; nScaleSamps must match the storage actually behind it.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_ScaleBinToVolt")]
        public static extern bool USB5621A_AI_ScaleBinToVolt(ref USB5621A_AI_VOLT_RANGE_INFO pRangeInfo, ref USB5621A_AI_VOLT_GAIN_INFO pGainInfo,
            double[] fVoltArray, ref Int16 nBinArray, uint nScaleSamps, ref uint pSampsScaled);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_ScaleVoltToBin")]
        public static extern bool USB5621A_AI_ScaleVoltToBin(ref USB5621A_AI_VOLT_RANGE_INFO pRangeInfo, ref USB5621A_AI_VOLT_GAIN_INFO pGainInfo,
            Int16[] nBinArray, double[] fVoltArray, uint nScaleSamps, ref uint pSampsScaled);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_VerifyParam")]
        public static extern bool USB5621A_AI_VerifyParam(IntPtr hDevice, ref USB5621A_AI_PARAM pAIParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_LoadParam")]
        public static extern bool USB5621A_AI_LoadParam(IntPtr hDevice, ref USB5621A_AI_PARAM pAIParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_SaveParam")]
        public static extern bool USB5621A_AI_SaveParam(IntPtr hDevice, ref USB5621A_AI_PARAM pAIParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AI_ResetParam")]
        public static extern bool USB5621A_AI_ResetParam(IntPtr hDevice, ref USB5621A_AI_PARAM pAIParam);

        /*!
         Prototype for the analog output device
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_InitTask")]
        public static extern bool USB5621A_AO_InitTask(IntPtr hDevice, ref USB5621A_AO_PARAM pAOParam, IntPtr pSampEvent);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_StartTask")]
        public static extern bool USB5621A_AO_StartTask(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_SendSoftTrig")]
        public static extern bool USB5621A_AO_SendSoftTrig(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_GetStatus")]
        public static extern bool USB5621A_AO_GetStatus(IntPtr hDevice, ref USB5621A_AO_STATUS pAOStatus);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_WaitUntilTaskDone")]
        public static extern bool USB5621A_AO_WaitUntilTaskDone(IntPtr hDevice, double fTimeout);

        /// <summary>
        /// The buffer holds volts as doubles, interleaved by enabled channel.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_WriteAnalog")]
        public static extern bool USB5621A_AO_WriteAnalog(IntPtr hDevice, double[] fAnlgArray, uint nWriteSampsPerChan,
            ref uint pSampsPerChanWritten, ref uint pAvailSampsPerChan, double fTimeout);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_WriteBinary")]
        public static extern bool USB5621A_AO_WriteBinary(IntPtr hDevice, ushort[] nBinArray, uint nWriteSampsPerChan, 
            ref uint pSampsPerChanWritten, ref uint pAvailSampsPerChan, double fTimeout);

        /// <summary>
        /// The caller supplies one element per output channel, up to USB5621A_AO_MAX_CHANNELS.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_ReadbackAnalog")]
        public static extern bool USB5621A_AO_ReadbackAnalog(IntPtr hDevice, double[] fAnlgArray);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_ReadbackBinary")]
        public static extern bool USB5621A_AO_ReadbackBinary(IntPtr hDevice, ushort[] nBinArray);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_StopTask")]
        public static extern bool USB5621A_AO_StopTask(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_ReleaseTask")]
        public static extern bool USB5621A_AO_ReleaseTask(IntPtr hDevice);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_GetMainInfo")]
        public static extern bool USB5621A_AO_GetMainInfo(IntPtr hDevice, ref USB5621A_AO_MAIN_INFO pMainInfo);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_GetVoltRangeInfo")]
        public static extern bool USB5621A_AO_GetVoltRangeInfo(IntPtr hDevice, uint nChannel,
            uint nSampleRange, ref USB5621A_AO_VOLT_RANGE_INFO pRangeInfo);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_GetRateInfo")]
        public static extern bool USB5621A_AO_GetRateInfo(IntPtr hDevice, ref USB5621A_AO_SAMP_RATE_INFO pRateInfo);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_ScaleBinToVolt")]
        public static extern bool USB5621A_AO_ScaleBinToVolt(ref USB5621A_AO_VOLT_RANGE_INFO pRangeInfo,
            double[] fVoltArray, Int16[] nBinArray, uint nScaleSamps, ref uint pSampsScaled);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_ScaleVoltToBin")]
        public static extern bool USB5621A_AO_ScaleVoltToBin(ref USB5621A_AO_VOLT_RANGE_INFO pRangeInfo,
            Int16[] nBinArray, double[] fVoltArray, uint nScaleSamps, ref uint pSampsScaled);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_VerifyParam")]
        public static extern bool USB5621A_AO_VerifyParam(IntPtr hDevice, ref USB5621A_AO_PARAM pAOParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_LoadParam")]
        public static extern bool USB5621A_AO_LoadParam(IntPtr hDevice, ref USB5621A_AO_PARAM pAOParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_SaveParam")]
        public static extern bool USB5621A_AO_SaveParam(IntPtr hDevice, ref USB5621A_AO_PARAM pAOParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_AO_ResetParam")]
        public static extern bool USB5621A_AO_ResetParam(IntPtr hDevice, ref USB5621A_AO_PARAM pAOParam);

        /*!
         Prototype for the counter device
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_CTR_InitTask")]
        public static extern bool USB5621A_CTR_InitTask(IntPtr hDevice, uint nChannel,
            ref USB5621A_CTR_PARAM pCTRParam);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_CTR_StartTask")]
        public static extern bool USB5621A_CTR_StartTask(IntPtr hDevice, uint nChannel);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_CTR_ReadCounter")]
        public static extern bool USB5621A_CTR_ReadCounter(IntPtr hDevice, uint nChannel,
            ref uint pCountVal);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_CTR_StopTask")]
        public static extern bool USB5621A_CTR_StopTask(IntPtr hDevice, uint nChannel);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_CTR_ReleaseTask")]
        public static extern bool USB5621A_CTR_ReleaseTask(IntPtr hDevice, uint nChannel);

        /*!
         Prototype for the digital operation
        !*/
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DIO_ReadPort")]
        public static extern bool USB5621A_DIO_ReadPort(IntPtr hDevice, uint nPort, ref uint pPortData);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DIO_WritePort")]
        public static extern bool USB5621A_DIO_WritePort(IntPtr hDevice, uint nPort, uint nPortData);

        /// <summary>
        /// bLineDataArray holds one uint per line of the port, so it needs the port's line count,
        /// which is 8 for both ports.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DIO_ReadLines")]
        public static extern bool USB5621A_DIO_ReadLines(IntPtr hDevice, uint nPort, uint[] bLineDataArray);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DIO_WriteLines")]
        public static extern bool USB5621A_DIO_WriteLines(IntPtr hDevice, uint nPort, uint[] bLineDataArray);

        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DIO_ReadLine")]
        public static extern bool USB5621A_DIO_ReadLine(IntPtr hDevice, uint nPort, uint nLine, ref uint pLineData);

        /// <summary>
        /// nLine ranges over 0 to the port line count minus 1.
        /// </summary>
        [DllImport("USB5621A_64.DLL", EntryPoint = "USB5621A_DIO_WriteLine")]
        public static extern bool USB5621A_DIO_WriteLine(IntPtr hDevice, uint nPort, uint nLine, uint bLineData);
    }
}
