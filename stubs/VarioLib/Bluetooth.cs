// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: Bluetooth. On/Off switch a radio state; DiscoverDevices "finds" the devices listed in the file named by
// NT_BT_DEVICES (one a line: name, then the address, e.g. "My Phone 00:1A:7D:DA:71:13"); pairing trusts a device
// that is in range; a device asking to pair is typed on standard input ("pairing 00:1A:7D:DA:71:13").
// Nothing is kept once the program ends.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;

namespace VarioLib
{
    public static class Bluetooth
    {
        public enum BT_STATE { BT_STATE_OFF, BT_TURNING_ON, BT_STATE_UP }

        public delegate void OnDiscoverDevicesCompleteEventHandler(int DevicesInRangeCnt, int TrustedDevicesInRangeCnt);
        public delegate void OnDeviceListChangedEventHandler();
        public delegate void OnStateChangedEventHandler();
        public delegate void OnPairingCompleteEventHandler(BluetoothDevice device, bool Result);
        public delegate void OnPairingRequestEventHandler(BluetoothDevice device);

        public static event OnDiscoverDevicesCompleteEventHandler OnDiscoverDevicesComplete;
        public static event OnDeviceListChangedEventHandler OnDeviceListChanged;
        public static event OnStateChangedEventHandler OnStateChanged;
        public static event OnPairingCompleteEventHandler OnPairingComplete;
        public static event OnPairingRequestEventHandler OnPairingRequest;

        public class BluetoothAddress
        {
            readonly long value;

            public BluetoothAddress(long value) { this.value = value; }

            public long ToLong() { return value; }

            public override bool Equals(object obj) { return obj is BluetoothAddress && ((BluetoothAddress)obj).value == value; }

            public override int GetHashCode() { return value.GetHashCode(); }

            public override string ToString()
            {
                return string.Join(":", Enumerable.Range(0, 6).Select(i => ((value >> (40 - 8 * i)) & 0xFF).ToString("X2")));
            }

            internal static BluetoothAddress Parse(string text)
            {
                long v;
                string hex = text.Replace(":", "").Replace("-", "");
                return hex.Length <= 12 && long.TryParse(hex, System.Globalization.NumberStyles.HexNumber, null, out v) ? new BluetoothAddress(v) : null;
            }
        }

        public class BluetoothDevice
        {
            internal BluetoothDevice(string name, BluetoothAddress address) { Name = name; Address = address; }

            public string Name { get; internal set; }
            public BluetoothAddress Address { get; private set; }
            public int ClassOfDevice { get { return 0; } }
            public bool InRange { get; internal set; }
            public string PIN { get; private set; }
            public bool Trusted { get; private set; }

            /// <summary>Succeeds when the radio is up and the device in range.</summary>
            public void Pair(string pin)
            {
                bool ok = State == BT_STATE.BT_STATE_UP && InRange;
                Host.Line("bluetooth: pair with " + Name + (ok ? "" : " failed"));
                Trust(ok, pin);
                OnPairingComplete?.Invoke(this, ok);
            }

            public void Unpair()
            {
                Host.Line("bluetooth: unpair " + Name);
                Trust(false, null);
            }

            public void AcceptPairing(string pin)
            {
                Host.Line("bluetooth: pairing of " + Name + " accepted");
                Trust(true, pin);
                OnPairingComplete?.Invoke(this, true);
            }

            public void RefusePairing()
            {
                Host.Line("bluetooth: pairing of " + Name + " refused");
            }

            void Trust(bool trusted, string pin)
            {
                if (Trusted == trusted) return;
                Trusted = trusted;
                PIN = pin;
                OnDeviceListChanged?.Invoke();
            }
        }

        public static BT_STATE State { get; private set; }

        public static Dictionary<long, BluetoothDevice> Devices { get; } = new Dictionary<long, BluetoothDevice>();

        public static string LocalName { get; set; } = Environment.MachineName;

        /// <summary>The address of this machine's first network adapter: there is none to give with the radio off.</summary>
        public static BluetoothAddress LocalAddress
        {
            get
            {
                if (State != BT_STATE.BT_STATE_UP) throw new InvalidOperationException("Bluetooth is off");
                NetworkInterface nic = NetworkInterface.GetAllNetworkInterfaces().First(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback);
                return BluetoothAddress.Parse(nic.GetPhysicalAddress().ToString());
            }
        }

        public static void On()
        {
            if (State == BT_STATE.BT_STATE_UP) return;
            Host.Line("bluetooth: on");
            SetState(BT_STATE.BT_TURNING_ON);
            SetState(BT_STATE.BT_STATE_UP);
        }

        public static void Off()
        {
            if (State == BT_STATE.BT_STATE_OFF) return;
            Host.Line("bluetooth: off");
            SetState(BT_STATE.BT_STATE_OFF);
        }

        static void SetState(BT_STATE s)
        {
            State = s;
            OnStateChanged?.Invoke();
        }

        /// <summary>Devices listed in the NT_BT_DEVICES file are in range, all others out of range.</summary>
        public static void DiscoverDevices()
        {
            foreach (BluetoothDevice d in Devices.Values) d.InRange = false;
            string file = Host.Setting("NT_BT_DEVICES", "");
            if (State == BT_STATE.BT_STATE_UP && File.Exists(file))
                foreach (string line in File.ReadAllLines(file))
                {
                    string l = line.Trim();
                    int cut = l.LastIndexOf(' ');
                    BluetoothAddress a = cut > 0 ? BluetoothAddress.Parse(l.Substring(cut + 1)) : null;
                    if (a == null) continue;
                    Find(a).Name = l.Substring(0, cut).Trim();
                    Find(a).InRange = true;
                }
            OnDeviceListChanged?.Invoke();
            OnDiscoverDevicesComplete?.Invoke(Devices.Values.Count(d => d.InRange), Devices.Values.Count(d => d.InRange && d.Trusted));
        }

        static BluetoothDevice Find(BluetoothAddress a)
        {
            BluetoothDevice d;
            if (!Devices.TryGetValue(a.ToLong(), out d)) Devices[a.ToLong()] = d = new BluetoothDevice(a.ToString(), a);
            return d;
        }

        /// <summary>A device asks to pair (typed on standard input); false if the text is no address.</summary>
        public static bool RequestPairing(string address)
        {
            BluetoothAddress a = BluetoothAddress.Parse(address);
            if (a == null) return false;
            BluetoothDevice d = Find(a);
            d.InRange = true;
            OnPairingRequest?.Invoke(d);
            return true;
        }
    }
}
