/*
 * Holds off automatic power-off while callers want it: a reference count starts one background
 * thread on the first On and stops it when Off brings the count to zero. That thread resets the
 * power-off counter every three seconds.
 */
using nt;
using System.Threading;

namespace dalvaTor
{
    public class KeepAwake
    {
        private AppManager AppManager;
        private int Count;
        private Thread KeepAwakeThread;
        private AutoResetEvent DoneEvent;

        public KeepAwake(AppManager appManager)
        {
            AppManager = appManager;
            DoneEvent = new AutoResetEvent(false);
        }

        private void Run()
        {
            // WaitOne returns false after each 3000 ms timeout, which resets the counter; Set from
            // Off makes it return true and ends the loop.
            while (!DoneEvent.WaitOne(3000, false))
            {
                if (AppManager != null)
                {
                    AppManager.AutoPowerOff_ResetCounter();
                }
            }
        }

        public void On()
        {
            if ((Count == 0) && (KeepAwakeThread == null))
            {
                DoneEvent.Reset();
                KeepAwakeThread = new Thread(new ThreadStart(Run));
                KeepAwakeThread.Start();
            }

            Count++;
        }

        public void Off()
        {
            Count--;

            if (Count <= 0)
            {
                if (DoneEvent != null)
                {
                    DoneEvent.Set();
                }

                if (KeepAwakeThread != null)
                {
                    // Join blocks the caller until Run has exited.
                    KeepAwakeThread.Join();
                    KeepAwakeThread = null;
                }

                // Surplus Off calls leave Count at zero rather than negative.
                Count = 0;
            }
        }
    }
}
