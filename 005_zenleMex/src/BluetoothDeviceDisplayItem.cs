/*
 * Wraps a Bluetooth device for display in a list. It forwards pairing calls and property reads to
 * the wrapped device and builds a localized status line in ToString. Equality and hashing are
 * keyed on the device address, so two wrappers around the same address count as one item.
 */
namespace zenleMex
{
    using static VarioLib.Bluetooth;
    using System.Text;

    class BluetoothDeviceDisplayItem
    {
        /// <summary>
        /// Every method reads this field, so it must be set through the constructor or SetBtDevice
        /// before any other call.
        /// </summary>
        private BluetoothDevice bluetoothDevice = null;

        public BluetoothDeviceDisplayItem(BluetoothDevice btDevice)
        {
            bluetoothDevice = btDevice;
        }

        /// <summary>
        /// Lets an existing list item point to a new device object without creating a new wrapper.
        /// </summary>
        public void SetBtDevice(BluetoothDevice btDevice)
        {
            bluetoothDevice = btDevice;
        }

        public override bool Equals(object obj)
        {
            BluetoothDeviceDisplayItem btDevice = obj as BluetoothDeviceDisplayItem;
            if (btDevice == null)
            {
                return false;
            }

            // Compares the addresses as long values rather than by object reference.
            return Address().ToLong() == btDevice.Address().ToLong();
        }

        public override int GetHashCode()
        {
            return Address().GetHashCode();
        }

        public override string ToString()
        {
            // Example: a device named "Phone" that is in range and trusted gives "Phone in range,
            // trusted", because the range strings carry their own leading space.
            StringBuilder Data = new StringBuilder(bluetoothDevice.Name);

            if (InRange())
            {
                Data.Append(BluetoothForm.options.localizationStrings.InRange);
            }
            else
            {
                Data.Append(BluetoothForm.options.localizationStrings.NotInRange);
            }

            if (Trusted())
            {
                Data.Append(",");
                Data.Append(BluetoothForm.options.localizationStrings.Trusted);
            }

            return Data.ToString();
        }

        public void Pair(string pin)
        {
            bluetoothDevice.Pair(pin);
        }

        public void Unpair()
        {
            bluetoothDevice.Unpair();
        }

        public void AcceptPairing(string pin)
        {
            bluetoothDevice.AcceptPairing(pin);
        }

        public void RefusePairing()
        {
            bluetoothDevice.RefusePairing();
        }

        public BluetoothAddress Address()
        {
            return bluetoothDevice.Address;
        }

        public int ClassOfDevice()
        {
            return bluetoothDevice.ClassOfDevice;
        }

        public bool InRange()
        {
            return bluetoothDevice.InRange;
        }

        public string Name()
        {
            return bluetoothDevice.Name;
        }

        public string Pin()
        {
            return bluetoothDevice.PIN;
        }

        public bool Trusted()
        {
            return bluetoothDevice.Trusted;
        }
    }
}
