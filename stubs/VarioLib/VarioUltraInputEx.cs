// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: the device's keys and switches. A background thread reads standard input, one chord a line in the
// notation the program prints for chords (Keyboard.clsDeviceKeys.DeviceKeyString), e.g. "B9123" (left thumb with
// dots 1 2 3), "S3 600" (system key 3 held 600 ms), "W5", "D12", "R", "P7" (routing key over cell 7); and "mode on",
// "lock off", "connect BT1 name", "disconnect USB", "pairing 00:11:22:33:44:55", "mains off" (the charger unplugged) and
// "battery 4" (the battery's charge in percent, 0 = empty; below 100 on mains it charges). Lines are handled on the program's UI
// thread once its message loop runs, and a chord's keys stay down for their hold time. Input(line) does the same at once
// for tests (the keys come up by their time stamps).
using System;
using System.Threading;
using System.Windows.Forms;

namespace VarioLib
{
    public static class DeviceButtons
    {
        public static bool ModeSwitch { get; internal set; }
    }

    public static class KeyMapping
    {
        public enum ThumbKeyMap { LeftRight, RightLeft, LeftLeft, RightRight }
        public enum KeyCategory { Braille }

        static int[] codes;

        public static ThumbKeyMap ThumbKeyMapping { get; set; }

        /// <summary>codes[k] is sent for the six display keys pressed as k (bit 0 = D1).</summary>
        public static void SetKeyMap(KeyCategory category, int[] codes, int flags)
        {
            KeyMapping.codes = (int[])codes.Clone();
        }

        internal static int Display(int keys)
        {
            int[] c = codes;
            return c != null && keys < c.Length && keys > 0 ? c[keys] : keys;
        }

        internal static void Thumbs(ref bool left, ref bool right)
        {
            bool l = left, r = right;
            switch (ThumbKeyMapping)
            {
                case ThumbKeyMap.RightLeft: left = r; right = l; break;
                case ThumbKeyMap.LeftLeft: left = l || r; right = false; break;
                case ThumbKeyMap.RightRight: right = l || r; left = false; break;
            }
        }
    }

    public static class VarioUltraInputEx
    {
        public delegate void OnBrailleKeysEventHandler(int Keys, long TimeStamp);
        public delegate void OnDisplayKeysEventHandler(int Keys, long TimeStamp);
        public delegate void OnJoystickEventHandler(int Dir, long TimeStamp);
        public delegate void OnKeyEventHandler(int SystemKeys, long TimeStamp);
        public delegate void OnSensorEventHandler(short Sensor, long TimeStamp);
        public delegate void OnPotentiometerEventHandler(int value);
        public delegate void OnModeSwitchEventHandler(bool Key, long TimeStamp);
        public delegate void OnLockSwitchEventHandler(bool Key, long TimeStamp);
        public delegate void OnInputChangedEventHandler(int KeyCnt, long TimeStamp);

        public static event OnBrailleKeysEventHandler OnBrailleKeys;
        public static event OnDisplayKeysEventHandler OnDisplayKeys;
        public static event OnJoystickEventHandler OnJoystick;
        public static event OnKeyEventHandler OnKey;
        public static event OnSensorEventHandler OnSensor;
        public static event OnPotentiometerEventHandler OnPotentiometer;
        public static event OnModeSwitchEventHandler OnModeSwitch;
        public static event OnLockSwitchEventHandler OnLockSwitch;
        public static event OnInputChangedEventHandler OnInputChanged;

        public static uint KeysDebounceTime { get; set; } = 30;

        static readonly SynchronizationContext ui;

        /// <summary>First used on the program's UI thread (Keyboard.init): lines read later are handled there.</summary>
        static VarioUltraInputEx()
        {
            try { ui = SynchronizationContext.Current as WindowsFormsSynchronizationContext ?? new WindowsFormsSynchronizationContext(); }
            catch (Exception) { ui = null; }
            Thread reader = new Thread(Read) { IsBackground = true, Name = "VarioLib stdin" };
            reader.Start();
        }

        static void Read()
        {
            string line;
            while ((line = Console.In.ReadLine()) != null)
            {
                string l = line;
                Run(delegate { Handle(l); });
                // The chord's keys stay down for its hold time, as on the device; the next line waits.
                Action up = pendingUp;
                pendingUp = null;
                if (up == null) continue;
                Thread.Sleep(pendingHold);
                Run(delegate { up(); });
            }
        }

        /// <summary>On the program's UI thread: waits until the program's message loop runs.</summary>
        static void Run(SendOrPostCallback d)
        {
            if (ui != null) ui.Send(d, null); else d(null);
        }

        static Action pendingUp;
        static int pendingHold;

        static void Handle(string line)
        {
            if (!Input(line, false) && line.Trim().Length > 0) Host.Line("keys: not understood: " + line.Trim());
        }

        /// <summary>Raises the events of one typed line (see the top of this file) on the calling thread: the keys
        /// go down at once and come up after the hold time (default 100 ms) by their time stamps. False if the line
        /// means nothing.</summary>
        public static bool Input(string line) { return Input(line, true); }

        static bool Input(string line, bool now)
        {
            string[] w = line.Trim().Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 0) return false;
            long ts = Host.Now();
            string cmd = w[0].ToLowerInvariant();
            if ((cmd == "mode" || cmd == "lock") && w.Length == 2 && (w[1] == "on" || w[1] == "off"))
            {
                bool on = w[1] == "on";
                if (cmd == "mode") { DeviceButtons.ModeSwitch = on; OnModeSwitch?.Invoke(on, ts); }
                else OnLockSwitch?.Invoke(on, ts);
                return true;
            }
            Battery.State bat = Battery.CurrentState;
            int percent = bat.EnergyAvailablePercent;
            if (w.Length == 2 && ((cmd == "mains" && (w[1] == "on" || w[1] == "off")) || (cmd == "battery" && int.TryParse(w[1], out percent) && percent >= 0 && percent <= 100)))
            {
                if (cmd == "mains") bat.ACConnected = w[1] == "on";
                bat.EnergyAvailablePercent = percent;
                bat.EnergyAvailable = bat.TotalCapacity * percent / 100;
                bat.BatteryEmpty = percent == 0;
                bat.Charging = bat.ACConnected && percent < 100;
                return true;
            }
            BrailleDisplayMode.Channels ch;
            if ((cmd == "connect" || cmd == "disconnect") && w.Length >= 2 && Enum.TryParse(w[1], true, out ch))
            {
                BrailleDisplayMode.SetConnection(ch, cmd == "connect", string.Join(" ", w, 2, w.Length - 2));
                return true;
            }
            if (cmd == "pairing" && w.Length == 2) return Bluetooth.RequestPairing(w[1]);
            return Chord(w, ts, now);
        }

        static bool Chord(string[] w, long ts, bool now)
        {
            int hold = 100;
            if (w.Length > 2 || (w.Length == 2 && !int.TryParse(w[1], out hold))) return false;
            string s = w[0].ToUpperInvariant();
            int dots = 0, disp = 0, joy = 0, sys = 0, pos = 0, keys = 0;
            bool left = false, right = false;
            char group = ' ';
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if ("BDWSRP".IndexOf(c) >= 0)
                {
                    group = c;
                    if (c == 'R') { sys |= 0x10; keys++; }
                    continue;
                }
                int d = c - '0';
                if (d < 0 || d > 9) return false;
                switch (group)
                {
                    case 'B':
                        if (d == 9) left = true; else if (d == 0) right = true; else dots |= 1 << (d - 1);
                        break;
                    case 'D': if (d < 1 || d > 6) return false; disp |= 1 << (d - 1); break;
                    case 'W': if (d < 1 || d > 5) return false; joy |= 1 << (d - 1); break;
                    case 'S': if (d < 1 || d > 4) return false; sys |= 1 << (d - 1); break;
                    case 'P': pos = pos * 10 + d; if (pos > short.MaxValue) return false; continue;
                    default: return false;
                }
                keys++;
            }
            if (pos > 0) keys++;
            if (keys == 0) return false;

            if (BrailleDisplayMode.Running) return BrailleDisplayMode.HostKeys(s, dots, left, right, disp);

            KeyMapping.Thumbs(ref left, ref right);
            disp = KeyMapping.Display(disp);
            if (left) sys |= 0x20;
            if (right) sys |= 0x40;
            long up = ts + hold;
            OnInputChanged?.Invoke(keys, ts);
            if (dots != 0) OnBrailleKeys?.Invoke(dots, ts);
            if (disp != 0) OnDisplayKeys?.Invoke(disp, ts);
            if (joy != 0) OnJoystick?.Invoke(joy, ts);
            if (sys != 0) OnKey?.Invoke(sys, ts);
            if (pos != 0) OnSensor?.Invoke((short)pos, ts);
            Action release = delegate
            {
                if (dots != 0) OnBrailleKeys?.Invoke(0, up);
                if (disp != 0) OnDisplayKeys?.Invoke(0, up);
                if (joy != 0) OnJoystick?.Invoke(0, up);
                if (sys != 0) OnKey?.Invoke(0, up);
                if (pos != 0) OnSensor?.Invoke(0, up);
                OnInputChanged?.Invoke(0, up);
            };
            if (now) release(); else { pendingUp = release; pendingHold = hold; }
            return true;
        }
    }
}
