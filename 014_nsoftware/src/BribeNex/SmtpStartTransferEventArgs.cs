namespace nsoftware.BribeNex {
	using System;
	
	

	/// <summary><p>Marks the beginning of data delivery.</p></summary>
	public class SmtpStartTransferEventArgs : EventArgs {
	

		/// <summary>
		/// Carries no data; the event marks the start of delivery.
		/// </summary>
		public SmtpStartTransferEventArgs(){}
	}
}
