/*
 * Requires Dispose through IDisposable, two parameterless int methods, and two methods over an
 * input byte range.
 */
using System;
using nsoftware.core;

namespace nsoftware.core {
	#pragma warning disable 1591
	internal interface ipw61b4 : IDisposable {
		int d();
		int e();
		int f(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset);
		byte[] ad(byte[] inputBuffer, int inputOffset, int inputCount);
	}
}
