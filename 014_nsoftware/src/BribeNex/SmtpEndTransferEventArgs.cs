namespace nsoftware.BribeNex {
	using System;
	
	

	/// <summary><p>Fired when data delivery is complete.</p></summary>
	public class SmtpEndTransferEventArgs : EventArgs {
	

		/// <summary>
		/// Carries no data; the event itself marks that delivery finished.
		/// </summary>
		public SmtpEndTransferEventArgs(){}
	}
}
