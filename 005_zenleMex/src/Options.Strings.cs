/*
 * Holds the application options: a default pairing PIN and the user-facing strings that the
 * display code shows or appends. The Options constructor builds one Strings instance, and its
 * property setters are private, but the string fields themselves stay public and writable.
 */
namespace zenleMex
{
    using System;

    public partial class Options
    {
        public Options()
        {
            this.localizationStrings = new Strings();
            this.DefaultPin = "1111";
        }

        public Strings localizationStrings { get; private set; }
        public String DefaultPin { get; private set; }
    }

    public class Strings
    {
        public string PleaseWaitWhileBtTurnOn = "Please wait while bluetooth is turned on";
        public string PleaseWaitWhileBtTurnOff = "";
        public string BtOffNoDataAvailable = "No data available. Be sure that the Bluetooth is on.";
        public string BtIsOff = "Bluetooth is turned off";
        /// <summary>
        /// These suffixes start with a space because ToString appends them directly after the
        /// device name.
        /// </summary>
        public string InRange = " in range";
        public string NotInRange = " not in range";
        public string Trusted = " trusted";
        public string LookingForDevices = "Searching for devices, please wait";
        public string PairSuccessful = " paired successful";
        public string PairUnsuccessful = " not paired";
        public string AcceptPairing = "Accept pairing from ";
        public string EnterPin = " Please enter pin";
        public string PairWithDevice = "Please wait while pairing with device ";
        public string ChangingBtName = "Changing name...";
        public string DefaultPIN = "1111";
    }
}
