using System;
using System.Windows.Forms;

namespace DralaFen {
    /// <summary>
    /// Starts the monitor form on the main thread and returns only when that form closes.
    /// </summary>
    static class Program {
        [MTAThread]
        static void Main() {
            System.Windows.Forms.Application.Run(new DralaFen.FormBrailleMonitor());
        }
    }
}
