/*
 * Holds the user-facing texts as public, writable instance fields with English defaults, so each
 * instance can have its values replaced. Several entries end in a space so they can be joined
 * directly. For example "Joystick " + "up " + "pressed" gives "Joystick up pressed".
 */
namespace DralaFen
{
public class Strings
{

	public string ApplicationName = "Braille monitor";
	public string LabelPairedDevicesText = "Paired devices";
	public string LabelEventsText = "Events";
	public string Connected = "Device connected";
	public string Disconnected = "Device disconnected";
	public string ConnectionError = "Connection error!";
	public string NoPairedDevices = "No paired devices found!";
	public string BluetoothOFF = "Bluetooth turned off. Please turn it on.";
	public string BrailleKey = "Braille key ";
	public string AllBrailleKeysReleased = "All braille keys released";
	public string DisplayKey = "Display key ";
	public string AllDisplayKeysReleased = "All display keys released";
	public string SensorKey = "Sensor key ";
	public string JoystickKey = "Joystick ";
	public string JoystickUP = "up ";
	public string JoystickDOWN = "down ";
	public string JoystickLEFT = "left ";
	public string JoystickRIGHT = "right ";
	public string Pressed = "pressed";
	public string Released = "released";
	public string Unpressed = "unpressed";
	public string DotsReceived = "Dots received";
	public string SerialNo = "Serial number ";
	public string CellsCount = "Cells count ";
	public string DeviceID = "Device ID ";
}	// Strings
}
