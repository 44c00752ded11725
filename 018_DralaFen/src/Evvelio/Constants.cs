/*
 * Fixed limits and a resource file name, each exposed as a read-only static property whose getter
 * returns a constant.
 */
namespace DralaFen.Evvelio
{
	public static class Constants
	{
		public static int MAX_NUMBER_OF_BRAILLECELLS { get { return 80; } }
		public static int MAX_RECEIVED_BUFFER_LENGTH { get { return 1024; } }
		public static string BrailleMonitorLocalizerXML { get { return "BrailleMonitorLocalizer.XML"; } }
		
	}	// Constants
}
