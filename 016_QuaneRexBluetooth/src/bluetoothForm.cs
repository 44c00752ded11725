/*
 * Declares the form's shared state: the flags that Bluetooth event handlers clear and StatusBox
 * completion checks poll, plus pending pairing data.
 */
using System;
using System.Windows.Forms;
using Pronto;
using Pronto.Controls;
using ProntoLib;
using Pronto.StandardDialogs;

namespace QuaneRexBluetooth
{
    public partial class BluetoothForm : Form
    {			
        private String lastStringRead;
        PairDlg pairDlg;
        BTNameDlg btNameDlg;
        /// <summary>
        /// Device waiting for an answer from pairDlg; null when there is none.
        /// </summary>
        private ProntoLib.Bluetooth.BluetoothDevice pairingCallbackDevice = null;

        private ProntoLib.Bluetooth.BluetoothDevice pairDevice = null;
        private Boolean pairResult = false;
        private static StatusBox.fnDoWork d;
        private static StatusBox.fnStatusBox_WorkDone f;

        public static Options options = new Options();

        /// <summary>
        /// True from btPair's work step until Bluetooth_OnPairingComplete.
        /// </summary>
        private Boolean isPairInProgress = false;
        private Boolean forgetListDevice = false;

        private Boolean isBtTurningOn = false;
        private Boolean isDiscoverDevicesRunning = false;

        private Boolean isFocused = false;
        private System.Windows.Forms.Timer autoDiscoverDevicesTimer;
        /// <summary>
        /// Set by a suspend while Bluetooth was up; cleared at STACK_UP.
        /// </summary>
        private Boolean hasBTBeenStarted = false;
    }
}
