/*
 * load creates the form and keeps it in a static field, replacing any earlier one.
 */
using DralaFen;
namespace DralaFen {
	public class Loader
{
	private static FormBrailleMonitor hmAppForm;

	public static void load() {
        hmAppForm = new FormBrailleMonitor();
	}	// load
	
	public static FormBrailleMonitor gethmAppForm() {
		return hmAppForm;
	}	// gethmAppForm
}	// Loader

} // namespace DralaFen
