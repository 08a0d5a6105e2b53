/*
 * Runs the Main window in a Windows Forms message loop on an STA thread.
 */
using System;
using System.Windows.Forms;

namespace ArtNetMonitor
{
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            Application.Run(new Main());
        }
    }
}
