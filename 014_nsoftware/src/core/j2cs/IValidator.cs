/*
 * Check returns a yes or no answer for an ipw61t item paired with an ipw61s text.
 */
namespace nsoftware.core.j2cs {
	internal interface IValidator {
		bool Check(nsoftware.core.j2cs.ipw61t item, nsoftware.core.j2cs.ipw61s text) ;
	}
}
