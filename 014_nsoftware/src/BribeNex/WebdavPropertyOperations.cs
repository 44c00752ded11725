/*
 * WebDAV property operations; zero, the default, reads properties.
 */
namespace nsoftware.BribeNex {
	public enum WebdavPropertyOperations {
		opGet = 0,
		opSet = 1,
		opDelete = 2
	}
}
