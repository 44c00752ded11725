/*
 * Holds a named button's state, which starts released and is overwritten by Push or Release;
 * repeated calls just set the same value again.
 */
using System;

namespace DralaFen.Evvelio {
	public class Button : IDisposable {
		public string Name { get; set; }
		public ButtonStatus Status { get; set; }

		public void Push () {
			Status = ButtonStatus.BTN_Pushed;
		}

		public void Release () {
			Status = ButtonStatus.BTN_Released;
		}

		public Button (string Name) {
			this.Name = Name;
			Status = ButtonStatus.BTN_Released;
		}

		public void Dispose () {
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		~Button () {
			Dispose(false);
		}

		protected virtual void Dispose (bool Disposing) {
		}
	}
}
