/*
 * Holds one shared BluetoothForm; load creates it, and getBtAppForm returns null until load is
 * called.
 */
using System.Windows.Forms;

namespace QuaneRexBluetooth
{
    public class Loader
    {
        private static BluetoothForm btAppForm;
        public static void load()
        {
            btAppForm = new BluetoothForm();
        }
        public static BluetoothForm getBtAppForm()
        {
            return btAppForm;
        }
    }
}
