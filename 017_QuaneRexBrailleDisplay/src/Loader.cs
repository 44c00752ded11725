/*
 * Creates one BrlApp on the first call to load; later calls do nothing.
 */
namespace QuaneRexBrailleDisplay
{
  /// <summary>
  /// Loader
  /// </summary>
  public class Loader
  {
    static BrlApp app; 
    
    public static void load()
    {
      if (app == null)
        app = new QuaneRexBrailleDisplay.BrlApp();
    }
  }
}
