// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: braille-display mode (the device serving a PC or phone as its braille display) and the key / HID
// simulations sent to that host. With no host here, a started mode takes the typed chords as the host's (it prints
// them) except the custom shortcuts, which it raises; connections come from lines typed on standard input
// ("connect BT1 name", "disconnect BT1"); a simulation prints what it would send and runs for as long as sending would take.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace VarioLib
{
    public static class BrailleDisplayMode
    {
        [Flags]
        public enum Channels { USB = 1, BT1 = 2, BT2 = 4, BT3 = 8, BT4 = 16 }

        public enum DeviceEmulationMode { PowerBrailleXL, BrailleDis_340, BrailleDis_240_FM }

        [Flags]
        public enum BrailleKeys
        {
            Dot1 = 0x1, Dot2 = 0x2, Dot3 = 0x4, Dot4 = 0x8, Dot5 = 0x10, Dot6 = 0x20, Dot7 = 0x40, Dot8 = 0x80,
            PanLeft = 0x100, PanRight = 0x200,
            Joy1 = 0x400, Joy2 = 0x800, Joy3 = 0x1000, Joy4 = 0x2000, Joy5 = 0x4000, Joy6 = 0x8000,
            DOTS_02_07_08 = Dot2 | Dot7 | Dot8,
            DOTS_01_06_07_08 = Dot1 | Dot6 | Dot7 | Dot8,
            DOTS_03 = Dot3,
            DOTS_08_07_08 = Dot7 | Dot8,
            DOTS_01_02_08 = Dot1 | Dot2 | Dot8,
            DOTS_08_06_08 = Dot6 | Dot8,
            DOTS_01_03_08 = Dot1 | Dot3 | Dot8,
            DOTS_02_03_08 = Dot2 | Dot3 | Dot8,
        }

        public delegate void StartedEventHandler(Channels channel, string deviceName);
        public delegate void StoppedEventHandler();
        public delegate void ConnectionChangedEventHandler(Channels channel, bool connected, string deviceName);
        public delegate void CurrentChannelChangedEventHandler(Channels channel, string deviceName);
        public delegate void CustomShortcutEventHandler(BrailleKeys Keys);

        public static event StartedEventHandler Started;
        public static event StoppedEventHandler Stopped;
        public static event ConnectionChangedEventHandler ConnectionChanged;
        public static event CurrentChannelChangedEventHandler CurrentChannelChanged;
        public static event CustomShortcutEventHandler CustomShortcut;

        static readonly BrailleKeys[] shortcuts = { BrailleKeys.DOTS_02_07_08, BrailleKeys.DOTS_01_06_07_08, BrailleKeys.DOTS_03,
            BrailleKeys.DOTS_08_07_08, BrailleKeys.DOTS_01_02_08, BrailleKeys.DOTS_08_06_08, BrailleKeys.DOTS_01_03_08, BrailleKeys.DOTS_02_03_08 };
        static readonly Dictionary<Channels, string> names = new Dictionary<Channels, string>();
        static Channels current = Channels.USB;

        public static bool Running { get; private set; }

        public static Channels ConnectedChannels { get; private set; }

        public static DeviceEmulationMode EmulationMode { get; set; }

        /// <summary>Name of the device that is (or was last) connected on the channel, "" if none.</summary>
        public static string GetDeviceName(Channels channel)
        {
            string n;
            return names.TryGetValue(channel, out n) ? n : "";
        }

        public static void Start(Channels channel, int flags)
        {
            Running = true;
            current = channel;
            Host.Line("braille display mode: started on " + channel + " as " + EmulationMode);
            Started?.Invoke(channel, GetDeviceName(channel));
        }

        public static void Stop()
        {
            Running = false;
            Host.Line("braille display mode: stopped");
            Stopped?.Invoke();
        }

        /// <summary>The state is always current here, so there is nothing to fetch after a suspend.</summary>
        public static void UpdateStatus()
        {
        }

        /// <summary>A host connects or disconnects on the channel; while running, a new connection elsewhere
        /// becomes the current channel.</summary>
        public static void SetConnection(Channels channel, bool connected, string deviceName)
        {
            if (connected) { ConnectedChannels |= channel; names[channel] = deviceName; }
            else ConnectedChannels &= ~channel;
            ConnectionChanged?.Invoke(channel, connected, GetDeviceName(channel));
            if (connected && Running && channel != current)
            {
                current = channel;
                CurrentChannelChanged?.Invoke(channel, deviceName);
            }
        }

        internal static bool HostKeys(string chord, int dots, bool left, bool right, int disp)
        {
            BrailleKeys k = (BrailleKeys)dots | (left ? BrailleKeys.PanLeft : 0) | (right ? BrailleKeys.PanRight : 0) | (BrailleKeys)(disp << 10);
            if (Array.IndexOf(shortcuts, k) >= 0) CustomShortcut?.Invoke(k);
            else Host.Line("braille display mode: " + chord + " goes to the host on " + current);
            return true;
        }
    }

    /// <summary>Shared by both simulations: prints what would be sent and counts as running until it would be sent.</summary>
    internal sealed class Sending
    {
        Timer done;

        internal bool Running;

        internal void Begin(string what, int count, int delay)
        {
            Stop();
            Running = true;
            Host.Line(what);
            done = new Timer(delegate { Running = false; }, null, Math.Max(0, count * delay), Timeout.Infinite);
        }

        internal void Stop()
        {
            if (done != null) done.Dispose();
            Running = false;
        }
    }

    public sealed class KeySim
    {
        readonly Sending sending = new Sending();

        public static KeySim Instance { get; } = new KeySim();

        public bool IsSimulationRunning { get { return sending.Running; } }

        public void SimulationBegin(uint[] keystrokes, int delay)
        {
            sending.Begin("keysim: would send " + keystrokes.Length + " braille key chords, " + delay + " ms apart: " +
                          string.Join(" ", keystrokes.Select(k => k.ToString("X"))), keystrokes.Length, delay);
        }

        public void SimulationStop()
        {
            sending.Stop();
        }
    }

    /// <summary>Sends to a host connected over Bluetooth, so without one it reports ERR_CONNECTION.</summary>
    public sealed class HidSimulation
    {
        public delegate void SimulationStatusEventHandler(int msgID, string msg);

        public event SimulationStatusEventHandler SimulationStatus;

        readonly Sending sending = new Sending();

        public static HidSimulation Instance { get; } = new HidSimulation();

        public bool IsSimulationRunning { get { return sending.Running; } }

        public void SimulationBegin(List<byte[]> reports, int delay)
        {
            if ((BrailleDisplayMode.ConnectedChannels & ~BrailleDisplayMode.Channels.USB) == 0)
            {
                SimulationStatus?.Invoke((int)NativeStructures.HID_MSG_ID.ERR_CONNECTION, "no host connected over Bluetooth");
                return;
            }
            sending.Begin("hid: would send " + reports.Count + " keyboard reports, " + delay + " ms apart: " +
                          string.Join(" ", reports.Select(r => BitConverter.ToString(r))), reports.Count, delay);
        }

        public void SimulationStop()
        {
            sending.Stop();
        }
    }

    public static class NativeStructures
    {
        public enum HID_MSG_ID { ERR_CONNECTION }
    }
}
