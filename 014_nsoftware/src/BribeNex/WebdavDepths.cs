/*
 * WebDAV request depths; zero, the default, leaves the depth unspecified.
 */
namespace nsoftware.BribeNex {
	public enum WebdavDepths {
		dpUnspecified = 0,
		dpResourceOnly = 1,
		dpImmediateChildren = 2,
		dpInfinity = 3
	}
}
