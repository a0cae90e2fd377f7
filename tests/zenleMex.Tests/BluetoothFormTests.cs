/*
 * Drives the program's Bluetooth screen through its own controls, read by reflection from private
 * fields, and checks the radio switch, the device list, pairing and renaming. The static
 * constructor writes three named addresses to a temporary file and points NT_BT_DEVICES at it. It
 * then runs the non-public init of nt.Config and nt.Braille, loads the apps and keeps the one
 * Bluetooth form that all tests share. Every test but the menu test first calls ShowAndScan, so it
 * starts from a shown form with the radio up and at least three devices listed, whatever an
 * earlier test left.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using VarioLib;
using Xunit;

namespace zenleMex.Tests
{
    /// <summary>
    /// The Bluetooth app as the program loads it, against the stand-in radio, which finds the devices
    /// listed in the file that NT_BT_DEVICES names.
    /// </summary>
    public class BluetoothFormTests
    {
        /// <summary>
        /// Static is included because Get also serves static fields, and NonPublic because the
        /// fields and methods read below are private or protected.
        /// </summary>
        const BindingFlags Flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        static readonly BluetoothForm form;

        static BluetoothFormTests()
        {
            string devices = Path.Combine(Path.GetTempPath(), "zenleMex.Tests.devices");
            // Each line gives a device's name, then its address; the tests find devices by these
            // names.
            File.WriteAllLines(devices, new[] { "Phone 00:11:22:33:44:01", "Headset 00:11:22:33:44:02", "Keyboard 00:11:22:33:44:03" });
            Environment.SetEnvironmentVariable("NT_BT_DEVICES", devices);
            // Each init is looked up by name with no parameters and run in this order, Config
            // before Braille.
            foreach (string typeName in new[] { "nt.Config", "nt.Braille" })
                typeof(nt.AppManager).Assembly.GetType(typeName).GetMethod("init", Flags, null, Type.EmptyTypes, null).Invoke(null, null);
            Loader.load();
            form = Loader.getBtAppForm();
        }

        static object Get(object o, string name)
        {
            // Uses the object's runtime type; a wrong name gives a null FieldInfo, and the call
            // then throws.
            return o.GetType().GetField(name, Flags).GetValue(o);
        }

        static void Press(object o, string button)
        {
            ((Button)Get(o, button)).PerformClick();
        }

        /// <summary>Runs the program's timers until done holds and the status box has closed.</summary>
        static void WaitFor(Func<bool> condition)
        {
            // Done only when the condition holds and StatusBox.IsFree reports true, so no test
            // goes on while a status box is still open.
            Func<bool> done = () => condition() && (bool)typeof(nt.StandardDialogs.StatusBox).GetMethod("IsFree", Flags).Invoke(null, null);
            // At most 500 rounds of about 10 ms each, so roughly five seconds, before the final
            // assert fails the test.
            for (int i = 0; i < 500 && !done(); i++)
            {
                // DoEvents runs pending messages and timer ticks on this thread, which is how the
                // form's work advances while the test waits.
                Application.DoEvents();
                Thread.Sleep(10);
            }
            Assert.True(done());
        }

        /// <summary>A click on the check box, as the user gives it.</summary>
        static void Click(Control c)
        {
            // OnClick is protected on Control, so it is reached by reflection; CheckBox has no
            // PerformClick.
            typeof(Control).GetMethod("OnClick", Flags).Invoke(c, new object[] { EventArgs.Empty });
        }

        static ListBox Devices { get { return (ListBox)Get(form, "lsDevices"); } }

        static Bluetooth.BluetoothDevice Device(string name)
        {
            // Devices is keyed by address, so the test searches by name; First throws if that name
            // has not been found yet.
            return Bluetooth.Devices.Values.First(d => d.Name == name);
        }

        /// <summary>Radio on and the devices scanned, through the screen's own buttons.</summary>
        static void ShowAndScan()
        {
            form.ShowMe();
            CheckBox onOff = (CheckBox)Get(form, "chkBTOnOff");
            // The switch is clicked only when it is off, so a radio left on by an earlier test
            // stays on.
            if (!onOff.Checked) Click(onOff);
            WaitFor(() => Bluetooth.State == Bluetooth.BT_STATE.BT_STATE_UP && onOff.Enabled);
            Press(form, "btRefresh");
            // At least three entries means the devices from the file have all been listed.
            WaitFor(() => !(bool)Get(form, "isDescoverDevicesRunning") && Devices.Items.Count >= 3);
        }

        [Fact]
        public void MenuItemOpensTheScreen()
        {
            // The form is hidden first, so Visible afterwards can only come from the menu click.
            form.Hide();
            // Each entry of the static MenuEntries collection holds its MenuItem in a field named
            // mi; First throws if none is titled "Bluetooth...".
            MenuItem item = ((System.Collections.IEnumerable)typeof(nt.AppManager).GetField("MenuEntries", Flags).GetValue(null))
                .Cast<object>().Select(e => (MenuItem)e.GetType().GetField("mi", Flags).GetValue(e)).First(mi => mi.Text == "Bluetooth...");
            item.PerformClick();
            Assert.True(form.Visible);
        }

        [Fact]
        public void RadioSwitchesOnAndOff()
        {
            ShowAndScan();
            CheckBox onOff = (CheckBox)Get(form, "chkBTOnOff");
            Click(onOff);
            WaitFor(() => Bluetooth.State == Bluetooth.BT_STATE.BT_STATE_OFF && onOff.Enabled);
            // Switching the radio off empties the device list.
            Assert.Equal(0, Devices.Items.Count);
            Click(onOff);
            WaitFor(() => Bluetooth.State == Bluetooth.BT_STATE.BT_STATE_UP && onOff.Enabled);

            // The radio goes down before the status box starts the scan: the scan is given up, not awaited.
            Press(form, "btRefresh");
            Bluetooth.Off();
            // The scan is done when its flag clears and the switch shows off; the radio is then
            // turned on again so later tests find it up.
            WaitFor(() => !(bool)Get(form, "isDescoverDevicesRunning") && !onOff.Checked);
            Click(onOff);
            WaitFor(() => Bluetooth.State == Bluetooth.BT_STATE.BT_STATE_UP && onOff.Enabled);
        }

        [Fact]
        public void ScanListsTrustedDevicesFirst()
        {
            ShowAndScan();
            // Keyboard is paired before the rescan and unpaired at the end, so later tests see it
            // untrusted.
            Device("Keyboard").Pair("0000");
            Press(form, "btRefresh");
            WaitFor(() => !(bool)Get(form, "isDescoverDevicesRunning") && Devices.Items.Count >= 3);
            // Keyboard comes last in the device file, yet as a trusted device it heads the list,
            // with text naming both in range and trusted.
            Assert.Equal("Keyboard in range, trusted", Devices.Items[0].ToString());
            Device("Keyboard").Unpair();
        }

        [Fact]
        public void PairsWithThePinAndUnpairs()
        {
            ShowAndScan();
            // The index is found by text, because the list order depends on trust, not on the
            // file.
            Devices.SelectedIndex = Devices.Items.Cast<object>().ToList().FindIndex(i => i.ToString().StartsWith("Phone"));
            Press(form, "btPair");
            WaitFor(() => Device("Phone").Trusted && !(bool)Get(form, "isPairInProgress"));
            // No PIN was typed, so pairing used 1111, the same value PairDlg shows preset in the
            // incoming-request test.
            Assert.Equal("1111", Device("Phone").PIN);

            Devices.SelectedIndex = Devices.Items.Cast<object>().ToList().FindIndex(i => i.ToString().StartsWith("Phone"));
            Press(form, "btUnpair");
            // Unpair takes effect at once; no WaitFor comes before this check.
            Assert.False(Device("Phone").Trusted);
        }

        [Fact]
        public void IncomingPairingRequestIsAnsweredInPairDlg()
        {
            ShowAndScan();
            form.Activate();
            // Waits for the form's own focus flag before raising the request for an address not in
            // the file.
            WaitFor(() => (bool)Get(form, "isFocused"));
            Bluetooth.RequestPairing("00:11:22:33:44:09");
            PairDlg dlg = (PairDlg)Get(form, "pairDlg");
            Assert.True(dlg.Visible);
            Assert.Equal("1111", ((TextBox)Get(dlg, "tbEnterPin")).Text);
            ((TextBox)Get(dlg, "tbEnterPin")).Text = "4711";
            Press(dlg, "btOk");

            Assert.False(dlg.Visible);
            // The key is the address read as a number: 00:11:22:33:44:09 becomes 0x001122334409.
            Assert.Equal("4711", Bluetooth.Devices[0x001122334409].PIN);
            Assert.True(Bluetooth.Devices[0x001122334409].Trusted);
        }

        [Fact]
        public void RenameKeepsTheNewName()
        {
            ShowAndScan();
            // This button opens btNameDlg, filled with the current local name.
            Press(form, "BT_ShowBluetoothInfo");
            BTNameDlg dlg = (BTNameDlg)Get(form, "btNameDlg");
            Assert.Equal(Bluetooth.LocalName, ((TextBox)Get(dlg, "txtBTName")).Text);
            ((TextBox)Get(dlg, "txtBTName")).Text = "My note-taker";
            Press(dlg, "btnOK");

            // Pressing OK both stores the new name in Bluetooth.LocalName and closes the dialog.
            Assert.Equal("My note-taker", Bluetooth.LocalName);
            Assert.False(dlg.Visible);
        }
    }
}
