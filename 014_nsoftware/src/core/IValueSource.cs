/*
 * Supplies a single long value through a parameterless GetValue.
 */
namespace nsoftware.core {
	internal interface IValueSource {
		long GetValue() ;
	}
}
