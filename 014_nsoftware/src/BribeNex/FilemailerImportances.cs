/*
 * Mail importance levels; an unset field holds zero, the unspecified value.
 */
namespace nsoftware.BribeNex {
	public enum FilemailerImportances {
		miUnspecified = 0,
		miHigh = 1,
		miNormal = 2,
		miLow = 3
	}
}
