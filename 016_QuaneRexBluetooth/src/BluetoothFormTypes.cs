using System;
using System.Text;
using System.Windows.Forms;
using ProntoLib;

namespace QuaneRexBluetooth
{
    public class Options
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public Options()
        {
            localizationStrings = new Strings();

            // Kept apart from Strings.DefaultPIN; both hold the same digits, so changing one does
            // not change the other.
            DefaultPin = "1111";
        }

        /// <summary>
        /// Gets or sets the localization strings.
        /// </summary>
        /// <value>The localization strings.</value>
        public Strings localizationStrings { get; private set; }

        /// <summary>
        /// Default value for pin, by default is 1111
        /// </summary>
        public string DefaultPin { get; private set; }
    }

    /// <summary>
    /// Display wrapper around one device; every member reads through to the wrapped device, so none
    /// may be called while it is null.
    /// </summary>
    internal class BluetoothDeviceDisplayItem
    {
        private ProntoLib.Bluetooth.BluetoothDevice bluetoothDevice = null;
        public BluetoothDeviceDisplayItem(
            ProntoLib.Bluetooth.BluetoothDevice btDevice
        )
        {
            bluetoothDevice = btDevice;
        }

        /// <summary>
        /// Swaps the wrapped device without changing identity for lists as long as the address
        /// stays the same, letting a displayed entry show fresh state.
        /// </summary>
        public void SetBtDevice(
            ProntoLib.Bluetooth.BluetoothDevice btDevice
        )
        {
            bluetoothDevice = btDevice;
        }

        public override bool Equals(object obj)
        {
            BluetoothDeviceDisplayItem other = obj as BluetoothDeviceDisplayItem;

            // Equality is decided by the numeric address alone, so two items wrapping different
            // device objects with the same address are equal; name, range and trust state play no
            // part.
            return other != null &&
                   this.Address().ToLong() == other.Address().ToLong();
        }

        /// <summary>
        /// Hashes the address object itself while Equals compares its ToLong value, so hashed
        /// collections only behave if equal addresses also hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return Address().GetHashCode();
        }

        public override String ToString()
        {
            // Builds "<name> in range" or "<name> not in range", adding ", trusted" for trusted
            // devices, e.g. "Phone in range, trusted"; the strings carry their own leading spaces.
            StringBuilder str = new StringBuilder(bluetoothDevice.Name);
                        
            if (InRange())
            {
                // Reads the shared static options on BluetoothForm, so the suffixes follow
                // whatever localization strings it holds at display time.
                str.Append(BluetoothForm.options.localizationStrings.InRange);
            }
            else
            {
                str.Append(BluetoothForm.options.localizationStrings.NotInRange);
            }

            if (Trusted())
            {
                str.Append(",");
                str.Append(BluetoothForm.options.localizationStrings.Trusted);
            }

            return str.ToString();
        }
        #region BluetoothDevice Proxy Methods

        /// <summary>
        /// Pairs with the remote device
        /// </summary>
        public void Pair(string pin)
        {
            bluetoothDevice.Pair( pin );
        }

        /// <summary>
        /// Removes the pairing with the device
        /// </summary>
        public void Unpair()
        {
            bluetoothDevice.Unpair();
        }

        /// <summary>
        /// Accepts an incoming pairing request
        /// </summary>
        /// <param name="pin">Pin</param>
        public void AcceptPairing( string pin )
        {
            bluetoothDevice.AcceptPairing( pin );
        }

        /// <summary>
        /// Refuses an incoming pairing request
        /// </summary>
        public void RefusePairing()
        {
            bluetoothDevice.RefusePairing();
        }

        /// <summary>
        /// Gets the Bluetooth device's unique address
        /// </summary>
        public ProntoLib.Bluetooth.BluetoothAddress Address()
        {
            return bluetoothDevice.Address;
        }

        /// <summary>
        /// Gets the Bluetooth device's class
        /// </summary>
        public int ClassOfDevice()
        {
            return bluetoothDevice.ClassOfDevice;
        }
        /// <summary>
        /// True if the remote device is in range.
        /// </summary>
        public bool InRange()
        {
            return bluetoothDevice.InRange;
        }

        /// <summary>
        /// Gets the Bluetooth device's name
        /// </summary>
        public string Name()
        {
            return bluetoothDevice.Name;
        }
        /// <summary>
        /// Gets the Bluetooth device passkey.
        /// </summary>
        /// <value>The PIN used in trusted relationship (paired devices).</value>
        public string Pin()
        {
            return bluetoothDevice.PIN;
        }

        /// <summary>
        /// True if the device is trusted.
        /// </summary>
        public bool Trusted()
        {
            return bluetoothDevice.Trusted;
        }
        #endregion
    }

    /// <summary>
    /// User-facing texts as public fields so callers can replace them for localization; each
    /// fragment's spacing matters because callers join them directly to device names.
    /// </summary>
    public class Strings
    {
        public string PleaseWaitWhileBtTurnOn = "Please wait while bluetooth is turned on";
        public string BtOffNoDataAvailable = "No data available. Be sure that the Bluetooth is on.";
        public string ErrorChangingBTName = "Error changing Bluetooth name. Be sure that the Bluetooth is on.";
        public string BtIsOff = "Bluetooth is turned off";
        public string InRange = " in range";
        public string NotInRange = " not in range";
        public string Trusted = " trusted";
        public string LookingForDevices = "Searching for devices, please wait";
        public string PairSuccessful = " paired successful";
        public string PairUnsuccessful = " not paired";
        public string AcceptPairing = "Accept pairing from ";
        public string EnterPin = " Please enter pin";
        public string PairWithDevice = "Please wait while pairing with device ";
        public string EnterDigits = "Please enter only digits";
        public string DefaultPIN = "1111";
    };

}
