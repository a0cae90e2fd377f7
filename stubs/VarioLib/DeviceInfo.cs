// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: DeviceInfo, which reports this machine: its name as serial number, an id made from the name, no
// note-taker type and no hardware revisions; the versions are those of the operating system and of this stand-in.
using System;
using System.Security.Cryptography;
using System.Text;

namespace VarioLib
{
    public static class DeviceInfo
    {
        public enum ProntoDeviceTypes { unknown }

        public static byte[] DeviceSerialNumber { get { return Encoding.ASCII.GetBytes(Environment.MachineName); } }

        public static byte[] PCBSerialNumber { get { return DeviceSerialNumber; } }

        public static byte[] CpuId { get { return MD5.Create().ComputeHash(DeviceSerialNumber); } }

        public static ProntoDeviceTypes DeviceType { get { return ProntoDeviceTypes.unknown; } }

        public static int HardwareRevisionMainboard { get { return 0; } }

        public static int HardwareRevisionModule { get { return 0; } }

        public static int PeripheralControllerType { get { return 0; } }

        public static string OSVersion { get { return Environment.OSVersion.ToString(); } }

        public static string FirmwareVersion { get { return Own(); } }

        public static string DriverVersion { get { return Own(); } }

        public static string BootloaderVersion { get { return Own(); } }

        static string Own()
        {
            return "stand-in " + typeof(DeviceInfo).Assembly.GetName().Version;
        }
    }
}
