using System;
using System.Windows.Forms;

namespace DralaFen {
    /// <summary>
    /// Starts the monitor on the main thread (with Pronto around it) and returns only when the program ends.
    /// </summary>
    static class Program {
        [MTAThread]
        static void Main() {
            // The monitor's form needs Pronto's start (menu, AppManager, FormReader): Pronto is started, its loader
            // creates the monitor as it does for the plug-in, and the monitor is shown first.
            System.Windows.Forms.Application.Idle += ShowMonitor;
            Pronto.Loader.RunPronto();
        }

        static void ShowMonitor(object sender, EventArgs e) {
            if (Loader.gethmAppForm() == null) return;
            System.Windows.Forms.Application.Idle -= ShowMonitor;
            Loader.gethmAppForm().Show();
        }
    }
}
