/*
 * Callback contract whose Fire overloads carry wide argument lists that mix codes, counts, names,
 * addresses, ports and byte buffers described by offset and length. Several overloads share long
 * prefixes, so argument order must match the chosen signature exactly, because two ints or two
 * ipw61s values passed in swapped order still compile.
 */
namespace nsoftware.core {
	internal interface IProtocolEvents {
		/// <summary>
		/// Unlike the overload two below, which takes a single offset and size, this one takes
		/// offsets and lengths as two int arrays.
		/// </summary>
		void Fire(int code, int count, nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, int port, nsoftware.core.j2cs.ipw61s address, int length, int[] offsets, int[] lengths, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, int count, nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, int port, nsoftware.core.j2cs.ipw61s address, int length, nsoftware.core.j2cs.ipw61s description, int size) ;
		void Fire(int code, nsoftware.core.j2cs.ipw61s description) ;
		void Fire(int code, int count, nsoftware.core.j2cs.ipw61s name, nsoftware.core.j2cs.ipw61s value, int port, nsoftware.core.j2cs.ipw61s address, int length, int offset, int size, nsoftware.core.j2cs.ipw61s description) ;
		/// <summary>
		/// data with offset and length marks a slice of one buffer, and accept is an array so the
		/// implementation can write a decision back to the caller.
		/// </summary>
		void Fire(byte[] data, int offset, int length, nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description, int count, bool[] accept) ;
		void Fire(byte[] data, int length, nsoftware.core.j2cs.ipw61s address, int port) ;
		/// <summary>
		/// Takes the same arguments in the same order as the overload above, without the accept
		/// array.
		/// </summary>
		void Fire(byte[] data, int offset, int length, nsoftware.core.j2cs.ipw61s name, int code, nsoftware.core.j2cs.ipw61s description, int count) ;
		void Fire(byte[] data, nsoftware.core.j2cs.ipw61s name, int code, int count, nsoftware.core.j2cs.ipw61s description, bool[] accept) ;
	}
}
