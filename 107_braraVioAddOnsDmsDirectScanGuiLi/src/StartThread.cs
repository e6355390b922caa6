/*
 * Queues ShowProgressBar on a thread-pool thread, which creates a ProgressWindow, calls Init and
 * then blocks that thread in ShowDialog until the window closes.
 */
using System;
using System.Threading;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    class StartThread
    {
        public void Initialisation()
        {
            ThreadPool.QueueUserWorkItem(new WaitCallback(ShowProgressBar));
        }

        public void ShowProgressBar(Object state)
        {
            ProgressWindow pw = new ProgressWindow();
            pw.Init();
            pw.ShowDialog();
        }
    }
}
