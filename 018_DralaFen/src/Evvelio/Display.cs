/*
 * Keeps a fixed-length array of braille cells and passes dot patterns and button presses to the
 * cell at a given index.
 */
using System;

namespace DralaFen.Evvelio {
	public class Display : IDisposable {
		private int CellsCount;
		private BrailleCell[] Cells;

		public Display (int NumberOfCells) {
			CellsCount = NumberOfCells;
			Cells = new BrailleCell[NumberOfCells];
		}

		/// <summary>
		/// CellNumber must lie in 0 to NumberOfCells - 1, or indexing throws; after Dispose, Cells
		/// is null and every call throws.
		/// </summary>
		public void SetCellDots (int CellNumber, byte Dots) {
			Cells[CellNumber].Dots = Dots;
		}

		public void PushCellDisplayButton (int CellNumber) {
			Cells[CellNumber].DisplayButton.Push();
		}

		public void ReleaseCellDisplayButton (int CellNumber) {
			Cells[CellNumber].DisplayButton.Release();
		}

		public void Dispose () {
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		~Display () {
			Dispose(false);
		}

		protected virtual void Dispose (bool Disposing) {
			if (Disposing) {
				Cells = null;
			}
		}
	}
}
