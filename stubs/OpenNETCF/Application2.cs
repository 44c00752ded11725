// Stand-in for OpenNETCF.Windows.Forms.Application2: a message loop for a program without a main form
// (Run), ended by Exit; handed on to System.Windows.Forms.Application.
namespace OpenNETCF.Windows.Forms
{
    public static class Application2
    {
        public static void Run() { System.Windows.Forms.Application.Run(); }

        /// <summary>On the device, runAsSingletonApp lets only one instance run; each run of a helper program here is its own process.</summary>
        public static void Run(bool runAsSingletonApp) { System.Windows.Forms.Application.Run(); }

        public static void Run(System.Windows.Forms.Form mainForm) { System.Windows.Forms.Application.Run(mainForm); }

        public static void Exit() { System.Windows.Forms.Application.Exit(); }
    }
}
