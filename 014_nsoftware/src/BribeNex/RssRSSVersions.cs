/*
 * RSS format versions; zero, the default, marks an undefined version.
 */
namespace nsoftware.BribeNex {
	public enum RssRSSVersions {
		rssVersionUndefined = 0,
		rssVersion091 = 1,
		rssVersion092 = 2,
		rssVersion200 = 3
	}
}
