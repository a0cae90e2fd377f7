// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: power, battery, clock and audio levels. Suspend sleeps no machine: it wakes the program at once, as a
// press of the power button would, from a thread of its own. Battery, volume and mute are plain values that the
// program (or a test, or the lines "mains" and "battery" of VarioUltraInputEx.cs) reads and sets; the clock is this machine's clock, set by keeping an offset to it.
using System;
using System.Threading;

namespace VarioLib
{
    public static class Power
    {
        public enum SystemAction { None }
        public enum WakeUpSource { None, ButtonPress, Timer, Usb }

        public delegate void OnPowerDownEventHandler(SystemAction action, long TimeStamp);
        public delegate void OnWakeUpEventHandler(WakeUpSource source, long TimeStamp);

        public static event OnPowerDownEventHandler OnPowerDown;
        public static event OnWakeUpEventHandler OnWakeUp;

        public static int SystemPowerTimeout { get; set; }

        public static bool OnGoingMtpTransfer { get; set; }

        public static void Suspend(object reason)
        {
            Host.Line("power: suspended, woken by the power button");
            new Thread(delegate () { OnWakeUp?.Invoke(WakeUpSource.ButtonPress, Host.Now()); }) { IsBackground = true }.Start();
        }
    }

    public static class Battery
    {
        public enum CalibtrationStates { Calibrated }

        public class State
        {
            public int Voltage = 4100;
            public int TotalCapacity = 2600;
            public int EnergyAvailable = 2600;
            public int EnergyAvailablePercent = 100;
            public int Current;
            public int AverageCurrent;
            public bool ACConnected = true;
            public bool Charging;
            public bool BatteryEmpty;
            public CalibtrationStates CalibrationStatus = CalibtrationStates.Calibrated;
        }

        public static State CurrentState { get; } = new State();
    }

    public static class Clock
    {
        static TimeSpan offset;

        public static DateTime LocalTime
        {
            get { return DateTime.Now + offset; }
            set { offset = value - DateTime.Now; }
        }
    }

    public static class Audio
    {
        public static int MasterVolume { get; set; } = 50;

        public static bool Mute { get; set; }
    }
}
