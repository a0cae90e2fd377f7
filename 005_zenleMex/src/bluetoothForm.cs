/*
 * Turns Bluetooth on or off, scans for nearby devices, lists them and pairs or unpairs the
 * selected one, and also answers incoming pairing requests through a PIN dialog. The constructor
 * adds an OS menu entry that shows the form and subscribes to static VarioLib.Bluetooth events,
 * which drive most list refreshes. Long operations go through StatusBox.Show: an action with an
 * argument, a completion predicate that is polled, and an optional finish callback. The flags
 * isDescoverDevicesRunning and isPairInProgress are set before an operation starts and cleared by
 * the matching Bluetooth callback, which is what ends the StatusBox wait. isFocused follows
 * Activated and Deactivate, and it decides whether background events may move focus or show
 * messages.
 */
using System;
using System.Text;
using System.Windows.Forms;
using nt;
using nt.StandardDialogs;
using nt.Controls;
using VarioLib;

namespace zenleMex
{
    public partial class BluetoothForm : Form
    {
        AppManager oMgr;
        FormReader oFr;
        PairDlg pairDlg;
        BTNameDlg btNameDlg;
        private VarioLib.Bluetooth.BluetoothDevice pairingCallbackDevice;
        private VarioLib.Bluetooth.BluetoothDevice pairDevice;
        /// <summary>
        /// Filled in by Bluetooth_OnPairingComplete together with pairDevice while isPairInProgress
        /// is set, then read and reset by the finish callback in btPair_Click.
        /// </summary>
        private bool pairResult;
        /// <summary>
        /// True from the start of a Pair call in btPair_Click until the pairing-complete callback
        /// arrives. The StatusBox predicate waits on it, and it blocks automatic discovery.
        /// </summary>
        private bool isPairInProgress;
        /// <summary>
        /// Set just before every DiscoverDevices call and cleared in
        /// Bluetooth_onDiscoverDevicesComplete, so the timer, Unpair and Scan paths never start a
        /// second scan over a running one.
        /// </summary>
        private bool isDescoverDevicesRunning;
        /// <summary>
        /// Mirrors Activated and Deactivate. Background callbacks move focus or show message boxes
        /// only while it is true.
        /// </summary>
        private bool isFocused;
        /// <summary>
        /// Each time it is enabled it gives one automatic scan 30 seconds later, because the Tick
        /// handler disables it again.
        /// </summary>
        private Timer autoDiscoverDevicesTimer;
        private const string BT_NAME_PATH = "Comm\\SDIO86881\\Parms";

        /// <summary>
        /// Static and shared by every instance. It supplies the localized strings and the
        /// DefaultPin used for pairing.
        /// </summary>
        public static Options options = new Options();

        public BluetoothForm()
        {
            InitializeComponent();

            oMgr = new AppManager(this);
            oFr = new FormReader(this, false);
            oFr.SetDefaultButton(btnOK);
            oFr.SetCancelButton(btnOK);

            oMgr.AddMenuItem("Bluetooth...", AppManager.MenuSection.CommSection, 1000);

            oFr.LocalizeControls("bluetoothApp.xml", "mainform");
            oFr.LocalizeStrings(options.localizationStrings, "bluetoothApp.xml", "strings");
                        
            oMgr.On_MenuItemClick += new AppManager.On_MenuItemClickEventHandler(oMgr_On_MenuItemClick);

            // setup pair dialog
            pairDlg = new PairDlg();
            pairDlg.okClicked += new PairDlg.OkPairEventHandler(onPairFormOk);
            pairDlg.cancelClicked += new PairDlg.CancelPairEventHandler(onPairFormCancel);

            btNameDlg = new BTNameDlg();

            btnOK.Click += new EventHandler(btnOK_Click);
            chkBTOnOff.CheckStateChanged += new EventHandler(chkBTOnOff_CheckStateChanged);

            // These are static events, so the handlers keep firing while the form is hidden.
            // updateVisibility returns early when the form is not Visible, but RefreshDevicesList
            // does not.
            VarioLib.Bluetooth.OnDiscoverDevicesComplete += new VarioLib.Bluetooth.OnDiscoverDevicesCompleteEventHandler(Bluetooth_onDiscoverDevicesComplete);
            VarioLib.Bluetooth.OnDeviceListChanged += new VarioLib.Bluetooth.OnDeviceListChangedEventHandler(Bluetooth_OnDeviceListChanged);
            VarioLib.Bluetooth.OnStateChanged += new VarioLib.Bluetooth.OnStateChangedEventHandler(Bluetooth_OnStateChanged);
            VarioLib.Bluetooth.OnPairingComplete += new VarioLib.Bluetooth.OnPairingCompleteEventHandler(Bluetooth_OnPairingComplete);
            VarioLib.Bluetooth.OnPairingRequest += new VarioLib.Bluetooth.OnPairingRequestEventHandler(Bluetooth_OnPairingRequest);

            // The list is still empty here, so both Pair and Unpair start disabled.
            UpdateBtnsForSelectedItem();

            // The handler only runs after construction, so the timer created below already exists
            // when it is enabled here.
            Activated += delegate(object o, EventArgs e)
            {
                autoDiscoverDevicesTimer.Enabled = true;
                isFocused = true;
                
            };

            Deactivate += delegate(object o, EventArgs e)
            {
                autoDiscoverDevicesTimer.Enabled = false;
                isFocused = false;
               
            };
            
            autoDiscoverDevicesTimer = new Timer();
            // 30000 ms, which is 30 seconds.
            autoDiscoverDevicesTimer.Interval = 30000;
            autoDiscoverDevicesTimer.Tick += delegate(object o,EventArgs e)
                {
                    // No scan is started while a scan or a pairing is running, but the timer is
                    // still disabled below, so that tick is simply lost.
                    if (!isDescoverDevicesRunning && !isPairInProgress)
                    {
                        isDescoverDevicesRunning = true;
                        VarioLib.Bluetooth.DiscoverDevices();
                    }

                    // The timer fires only once per enable. Activated and updateVisibility (when
                    // Bluetooth is up) re-arm it.
                    autoDiscoverDevicesTimer.Enabled = false;
                };
        }

        // main mwnu item in OS menu
        void oMgr_On_MenuItemClick(MenuItem mi)
        {
            this.ShowMe();           
        }

        public void ShowMe()
        {
            // Show must come before updateVisibility, because that method does nothing while the
            // form is not Visible.
            this.Show();
            this.BringToFront();

            updateVisibility();
            oFr.SetInitialFocus(chkBTOnOff);
        }
     
        // dataList contains disscovered BT devices
        // if there is currently selected device and it is found in dataList
        // we will set this device as selected when list is refreshed        
        private void RefreshDevicesList()
        {
            // The selection is captured before Clear, which empties the list and drops the
            // selection.
            BluetoothDeviceDisplayItem selectedItem = lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
            lsDevices.Items.Clear();

            BluetoothDeviceDisplayItem ddi;

            // Trusted devices are inserted at index 0, so they end up first in reverse enumeration
            // order, and untrusted ones are appended. For example, A (trusted), B, C (trusted)
            // becomes C, A, B.
            foreach (VarioLib.Bluetooth.BluetoothDevice d in VarioLib.Bluetooth.Devices.Values)
            {
                ddi = new BluetoothDeviceDisplayItem(d);

                if (ddi.Trusted())
                {
                    lsDevices.Items.Insert(0, ddi);
                }
                else
                {
                    lsDevices.Items.Add(ddi);
                }
            }

            // A fresh display item is built for every device, so whether the old selection is
            // found again depends on how BluetoothDeviceDisplayItem compares. Any exception from
            // the assignment is swallowed and the list is left unselected.
            if (isFocused && selectedItem != null)
            {
                try
                { 
                    lsDevices.SelectedItem = selectedItem;
                }
                catch
                { }
            }
            else
            {
                // With isFocused false this call returns immediately. With isFocused true and
                // nothing previously selected, it selects the first item.
                setFocusOnDevicesList(false);
            }

            UpdateBtnsForSelectedItem();
        }
        
        // lsDevices only shows discovered devices
        // we need to refresh it only after we made action on it, or when list of discovered devices changes
        private void setFocusOnDevicesList(bool ignoreIsFocused)
        {          
            // The dialog finish callbacks pass true so that focus is set even if the isFocused
            // flag is stale.
            if (!isFocused && !ignoreIsFocused)
            {
                return;
            }

            if (!lsDevices.Focused)
            {
                // The focus target follows the state: the On/Off checkbox when Bluetooth is not
                // up, the list when it has items, and otherwise the Scan button.
                if (VarioLib.Bluetooth.State != VarioLib.Bluetooth.BT_STATE.BT_STATE_UP)
                {
                    this.chkBTOnOff.Focus();
                }
                else if (lsDevices.Items.Count > 0)
                {
                    this.lsDevices.Focus();
                }
                else
                {
                    this.btRefresh.Focus();
                }
            }

            // Resetting to -1 first makes selecting index 0 an actual selection change even when
            // index 0 was already selected. An empty list stays at -1.
            lsDevices.SelectedIndex = -1;

            if (lsDevices.Items.Count > 0)
            {
                lsDevices.SelectedIndex = 0;
            }

            UpdateBtnsForSelectedItem();
        }

        private void enableButtons(bool btPairEnabled, bool btUnpairEnabled)
        {
            // Enabled is written only when it differs from the requested value.
            if (this.btPair.Enabled != btPairEnabled)
            {
                this.btPair.Enabled = btPairEnabled;
            }

            if (this.btUnpair.Enabled != btUnpairEnabled)
            {
                this.btUnpair.Enabled = btUnpairEnabled;
            }
        }

        private void UpdateBtnsForSelectedItem()
        {
            BluetoothDeviceDisplayItem item = lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
            if (item != null)
            {
                // A trusted (paired) device can only be unpaired and an untrusted one can only be
                // paired. With no selection, both buttons are disabled.
                if (item.Trusted())
                {
                    enableButtons(false, true);
                }
                else
                {
                    enableButtons(true, false);
                }
            }
            else
            {
                enableButtons(false, false);
            }
        }

        // BT state change callback
        private void Bluetooth_OnStateChanged()
        {
            updateVisibility();
        }

        private void updateVisibility()
        {
            // State changes that happen while the form is hidden are picked up later, because
            // ShowMe calls this method after Show.
            if (!Visible)
            {
                return;
            }

            VarioLib.Bluetooth.BT_STATE btState = VarioLib.Bluetooth.State;
            bool isBtEnabled = btState == VarioLib.Bluetooth.BT_STATE.BT_STATE_UP;

            // Every state change clears the list and disables Pair and Unpair. Only BT_STATE_UP
            // repopulates the list, via RefreshDevicesList.
            lsDevices.Items.Clear();
            btPair.Enabled = false;
            btUnpair.Enabled = false;

            lsDevices.Enabled = isBtEnabled;
            btRefresh.Enabled = isBtEnabled;
            this.BT_ShowBluetoothInfo.Enabled = isBtEnabled;

            switch (btState)
            {
                case VarioLib.Bluetooth.BT_STATE.BT_STATE_OFF:
                    enableCB_OnOff(false);
                    this.chkBTOnOff.Focus();
                    break;
                case VarioLib.Bluetooth.BT_STATE.BT_STATE_UP:
                    enableCB_OnOff(true);
                    RefreshDevicesList();
                    break;
                // In intermediate states the checkbox stays disabled (chkBTOnOff_CheckStateChanged
                // disabled it) until the state reaches OFF or UP.
                default:
                    // we should not have to do anything
                    break;
            }

            // Automatic discovery is armed only while Bluetooth is up.
            autoDiscoverDevicesTimer.Enabled = isBtEnabled;            
        }

        private void enableCB_OnOff(bool on)
        {
            if (this.chkBTOnOff.Checked != on) 
            {
                // The handler is detached so that syncing the checkbox to the real state does not
                // call ToggleBTOnOff again.
                this.chkBTOnOff.CheckStateChanged -= chkBTOnOff_CheckStateChanged;
                this.chkBTOnOff.Checked = on;
                this.chkBTOnOff.CheckStateChanged += chkBTOnOff_CheckStateChanged;
            }

            // This re-enables the checkbox that chkBTOnOff_CheckStateChanged disabled when the
            // user toggled it.
            this.chkBTOnOff.Enabled = true;
        }

        // button pressed  refresh discovered devices
        private void btRefresh_Click(object sender, EventArgs e)
        {
            StartDiscoverDevices();
        }

        private void StartDiscoverDevices()
        {
            lsDevices.Items.Clear();
            // The flag is set before StatusBox starts, so a timer tick or Unpair cannot start an
            // overlapping scan.
            isDescoverDevicesRunning = true;

            StatusBox.Show(options.localizationStrings.LookingForDevices, "",
           
            delegate(object obj)
            {
                // If Bluetooth is no longer up, clearing the flag makes the predicate below true
                // at once, so the status box closes immediately.
                if (VarioLib.Bluetooth.State == VarioLib.Bluetooth.BT_STATE.BT_STATE_UP)
                {
                    VarioLib.Bluetooth.DiscoverDevices();
                }
                else
                {
                    isDescoverDevicesRunning = false;
                }
            }, null,
            
            delegate
            {
                // This becomes true once Bluetooth_onDiscoverDevicesComplete clears the flag.
                return !isDescoverDevicesRunning;
            },
            
            delegate(DialogResult DlgResult)
            {
                nt.Audio.BusyBeep_Stop(false);
                setFocusOnDevicesList(true);
            },
            500, 0, 500);
        }

        // turn BT on/off
        private void chkBTOnOff_CheckStateChanged(object sender, EventArgs e)
        {
            // The checkbox stays disabled until updateVisibility sees the OFF or UP state, which
            // blocks repeated toggles during the switch.
            this.chkBTOnOff.Enabled = false;
            this.ToggleBTOnOff(this.chkBTOnOff.Checked);
        }

        private void ToggleBTOnOff(bool on)
        {
            // Requests for the state Bluetooth is already in do nothing.
            if (on && VarioLib.Bluetooth.State == VarioLib.Bluetooth.BT_STATE.BT_STATE_UP)
            {
                return;
            }

            if (!on && VarioLib.Bluetooth.State == VarioLib.Bluetooth.BT_STATE.BT_STATE_OFF)
            {
                return;
            }

            if (on)
            {
                StatusBox.Show(options.localizationStrings.PleaseWaitWhileBtTurnOn, "",

                delegate(object obj)
                {
                    VarioLib.Bluetooth.On();
                },
                 null,

                delegate
                {
                    // The status box stays open until the state reports UP. Its finish callback
                    // then forces focus onto the list.
                    return VarioLib.Bluetooth.State == VarioLib.Bluetooth.BT_STATE.BT_STATE_UP;
                }, 
                
                delegate(DialogResult DlgResult)
                {
                    setFocusOnDevicesList(true);                   
                },
                50, 0, 50);
            }
            else
            {
                StatusBox.Show(options.localizationStrings.PleaseWaitWhileBtTurnOff, "",

                delegate(object obj)
                {
                    VarioLib.Bluetooth.Off();
                },
                null,

                delegate
                {
                    // There is no finish callback here. Focus returns to the checkbox through the
                    // OFF case of updateVisibility, which runs on the state-change event.
                    return VarioLib.Bluetooth.State == VarioLib.Bluetooth.BT_STATE.BT_STATE_OFF;
                }, null,
                50, 0, 50);
            }
        }

        // widsom callback
        // we have discovered new devices
        private void Bluetooth_onDiscoverDevicesComplete(int DevicesInRangeCnt, int TrustedDevicesInRangeCnt)
        {
            // Clearing the flag ends the StatusBox wait in StartDiscoverDevices and allows later
            // timer or Unpair scans.
            isDescoverDevicesRunning = false;
            
            if (VarioLib.Bluetooth.State == VarioLib.Bluetooth.BT_STATE.BT_STATE_UP)
            {
                RefreshDevicesList();
            }
        }

        private void lsDevices_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.UpdateBtnsForSelectedItem();
        }

        private void lsDevices_GotFocus(object sender, EventArgs e)
        {
            this.UpdateBtnsForSelectedItem();
        }

        // wisdom callback
        // we have changed device list
        private void Bluetooth_OnDeviceListChanged()
        {
            // When Bluetooth is not up, updateVisibility has already emptied the list, so the list
            // is not rebuilt.
            if (VarioLib.Bluetooth.State != VarioLib.Bluetooth.BT_STATE.BT_STATE_UP)
            {
                return;
            }

            RefreshDevicesList();

            if (lsDevices.Focused)
            {
                oFr.GotInfo();
            }
        }

        // pair with a device
        private void btPair_Click(object sender, EventArgs e)
        {
            BluetoothDeviceDisplayItem item = lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
            if (item != null)
            {
                StringBuilder sb = new StringBuilder(options.localizationStrings.PairWithDevice);
                sb.Append(item.Name());

                // The selected item is passed as the action's argument and comes back as obj.
                StatusBox.Show(sb.ToString(), sb.ToString(),

                delegate(object obj)
                {
                    BluetoothDeviceDisplayItem devDi = obj as BluetoothDeviceDisplayItem;
                    if (devDi != null)
                    {
                        // The flag is set before Pair, so Bluetooth_OnPairingComplete stores the
                        // outcome for this callback instead of showing its own message.
                        isPairInProgress = true;
                        enableButtons(false, false);
                        devDi.Pair(options.DefaultPin);
                    }
                }, item,

                 delegate
                 {
                     // This turns true when Bluetooth_OnPairingComplete clears the flag.
                     return !isPairInProgress;
                 },
                 
                 delegate(DialogResult DlgResult)
                {
                    // pairDevice stays null when no completion was stored, for example when obj
                    // was not a display item and the flag was never set. In that case no message
                    // is shown and the list is not refreshed.
                    if (pairDevice == null)
                    {
                        return;
                    }

                    nt.Audio.BusyBeep_Stop(false);
                    StringBuilder res = new StringBuilder(pairDevice.Name);

                    if (pairResult)
                    {
                        res.Append(options.localizationStrings.PairSuccessful);
                        MsgBox.Show(res.ToString(), MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK,
                        delegate(DialogResult dlgResult)
                        {
                            setFocusOnDevicesList(true);
                        });                        
                    }
                    else
                    {
                        res.Append(options.localizationStrings.PairUnsuccessful);
                        MsgBox.Show(res.ToString(), MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK,
                        delegate(DialogResult dlgResult)
                        {
                            setFocusOnDevicesList(true);
                        });                       
                    }

                    // The stored outcome is reset so the next pairing starts clean. The list is
                    // then rebuilt, which moves a newly trusted device to the top.
                    pairResult = false;
                    pairDevice = null;

                    RefreshDevicesList();
                },
                500, 0, 500);
            }
        }

        // widsom callback
        private void Bluetooth_OnPairingComplete(VarioLib.Bluetooth.BluetoothDevice device, bool Result)
        {
            // The buttons are updated for every pairing completion, whichever code path started
            // the pairing.
            UpdateBtnsForSelectedItem();

            // A pairing started from btPair_Click only has its result recorded here. Clearing the
            // flag lets that StatusBox finish, and its callback reports the result.
            if (isPairInProgress)
            {
                pairDevice = device;
                pairResult = Result;
                isPairInProgress = false;
                return;
            }

            // Other completions, such as one accepted through the PIN dialog, show a message only
            // while the form is focused.
            if (!isFocused)
            {
                return;
            }
            
            if (Result)
            {
                StringBuilder sb = new StringBuilder(device.Name);
                sb.Append(options.localizationStrings.PairSuccessful);

                MsgBox.Show(sb.ToString(), MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK,
                delegate(DialogResult dlgResult)
                {
                    setFocusOnDevicesList(true);
                });
            }
            else
            {
                StringBuilder sb = new StringBuilder(device.Name);
                sb.Append(options.localizationStrings.PairUnsuccessful);

                MsgBox.Show(sb.ToString(), MsgBox.enButtons.OK, MsgBox.enDefaultBt.BtOK,
                delegate(DialogResult dlgResult) 
                {
                    setFocusOnDevicesList(true);
                });
            }
        }

        // unpair with device
        private void btUnpair_Click(object sender, EventArgs e)
        {
            BluetoothDeviceDisplayItem item = lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
            if (item != null)
            {
                item.Unpair();

                // since we just have made forget action on bluetooth device, it make sense to set focus on the list.
                setFocusOnDevicesList(true);

                UpdateBtnsForSelectedItem();

                // Unpair starts a background scan without a status box, unless a scan or pairing
                // is already running. The flag is set first so the timer will not overlap it.
                if (!isDescoverDevicesRunning && !isPairInProgress)
                {
                    isDescoverDevicesRunning = true;
                    VarioLib.Bluetooth.DiscoverDevices();
                }
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Hiding keeps the form and its static event subscriptions alive, and ShowMe can bring
            // it back.
            Hide();
        }

        private void BT_ShowBluetoothInfo_Click(object sender, EventArgs e)
        {            
            String BluetoothName = VarioLib.Bluetooth.LocalName;
            String BluetoothAddress = String.Empty;

            try
            {
                // Any exception while reading the local address is replaced by the localized
                // no-data text. The local name is read without a guard.
                BluetoothAddress = VarioLib.Bluetooth.LocalAddress.ToString();
            }
            catch (Exception)
            {
                BluetoothAddress = options.localizationStrings.BtOffNoDataAvailable;
            }

            btNameDlg.ShowBTName(BluetoothName, BluetoothAddress);
        }

        // widsom callback
        // receive BT pairing request
        private void Bluetooth_OnPairingRequest(VarioLib.Bluetooth.BluetoothDevice device)
        {
            // When the mode switch is set or the form is not focused, the request is refused at
            // once. The device is stored first because onPairFormCancel acts only on
            // pairingCallbackDevice.
            if (VarioLib.DeviceButtons.ModeSwitch || !isFocused)
            {
                pairingCallbackDevice = device;
                onPairFormCancel();
                return;
            }

            StringBuilder sb = new StringBuilder(options.localizationStrings.AcceptPairing);
            sb.Append(device.Name);
            sb.Append(options.localizationStrings.EnterPin);

            // The device is kept until the user answers in the PIN dialog. A second request
            // arriving before that answer replaces it.
            pairingCallbackDevice = device;

            pairDlg.SetDeviceText(sb.ToString());
            pairDlg.ShowMe();
        }

        private void onPairFormOk(string pin)
        {
            // An answer with no pending request is ignored. Clearing the field below turns a
            // repeated answer into a no-op.
            if (pairingCallbackDevice == null)
            {
                return;
            }

            pairingCallbackDevice.AcceptPairing(pin);
            pairingCallbackDevice = null;
        }

        private void onPairFormCancel()
        {
            if (pairingCallbackDevice == null)
            {
                return;
            }

            // Cancel refuses the pending request and clears it, the same way OK accepts it.
            pairingCallbackDevice.RefusePairing();
            pairingCallbackDevice = null;
        }
    }
}
