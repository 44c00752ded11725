/*
 * Mail priority values; an unset field holds zero, the unspecified value.
 */
namespace nsoftware.BribeNex {
	public enum FilemailerPriorities {
		epUnspecified = 0,
		epNormal = 1,
		epUrgent = 2,
		epNonUrgent = 3
	}
}
