/*
 * Declares the callback contract for a client as overloaded Fire, Notify and Report methods, which
 * C# tells apart only by their parameter lists, so an added overload must differ in parameter
 * types or order from every existing one.
 */
namespace nsoftware.core {
	internal interface IClientEvents {
		void Fire(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value) ;
		/// <summary>
		/// accept is an array, so values the implementation writes into its elements stay visible
		/// to the caller after the call returns.
		/// </summary>
		void Fire(nsoftware.core.j2cs.ipw61s location, bool[] accept) ;
		/// <summary>
		/// Here accept is a plain bool passed by value, so assigning it inside the implementation
		/// does not reach the caller, unlike the array in the overload above.
		/// </summary>
		void Fire(nsoftware.core.j2cs.ipw61s certificate, nsoftware.core.j2cs.ipw61s subject, nsoftware.core.j2cs.ipw61s issuer, nsoftware.core.j2cs.ipw61s status, nsoftware.core.j2cs.ipw61s details, bool accept) ;
		void Fire(long count, byte[] data) ;
		void Fire(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s address, nsoftware.core.j2cs.ipw61s value, nsoftware.core.j2cs.ipw61s type, nsoftware.core.j2cs.ipw61s description, nsoftware.core.j2cs.ipw61s details) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire() ;
		void Notify(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify(nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description) ;
		void Notify() ;
		void Notify(nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value) ;
		void Report(int code, nsoftware.core.j2cs.ipw61s description) ;
	}
}
