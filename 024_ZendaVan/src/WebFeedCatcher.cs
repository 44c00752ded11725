/*
 * A hidden control runs a background thread at below-normal priority that reloads the web feeds
 * listed in a WebFeedDB and adds the results back to it. The thread waits on three auto-reset
 * events (closing, refresh, reset timer) or on a timeout equal to the soonest channel expiry.
 * RefreshFeeds forces every channel to reload, and SubscriptionAdded only wakes the thread so
 * expiry times are checked again. When an Add reports an update, OnUpdated runs on the UI thread
 * before the database is closed. Close, which dispose also triggers, stops and joins the thread
 * and then releases the events.
 */
using System;
using System.Threading;
using System.Windows.Forms;

namespace ZendaVan
{
    public class WebFeedCatcher : UserControl
    {
        #region Class Private Members

        private static double MinsToMilliSecs(int mins)
        {
            // The product is computed as an int and then widened, e.g. 10 minutes gives 600000 ms.
            return (mins * 60) * 1000;
        }

        private static double MinCheckTime
        {
            get
            {
                // Used as the retry wait after a failure or a negative expiry time.
                return MinsToMilliSecs(10);
            }
        }
        private WebFeedDB _DB;
        private Thread _Thread;
        private EventWaitHandle[] _Events;

        private enum ThreadEvents : int
        {
            /// <summary>
            /// WaitAny returns the lowest signalled index, so closing takes priority over the other
            /// events.
            /// </summary>
            ClosingEvent = 0,
            RefreshEvent,
            ResetTimer,
            EventCount
        }

        #endregion

        public WebFeedCatcher()
        {
            this.Disposed += new EventHandler(WebFeedCatcher_Disposed);

            Visible = false;

            this._DB = new WebFeedDB();

            // One handle per enum value, so the index WaitAny returns maps straight back to a
            // ThreadEvents value.
            this._Events = new EventWaitHandle[(int)ThreadEvents.EventCount];

            for (ThreadEvents i = ThreadEvents.ClosingEvent; i < ThreadEvents.EventCount; i++)
            {
                // Auto-reset means several Set calls made before the thread wakes count as a
                // single wake-up.
                this._Events[(int)i] = new EventWaitHandle(false, EventResetMode.AutoReset);
            }


            this._Thread = new Thread(new ThreadStart(this.Run));
            this._Thread.Priority = ThreadPriority.BelowNormal;
            this._Thread.Start();

        }
        void WebFeedCatcher_Disposed(object sender, EventArgs e)
        {
            this.Close();
        }

        // thread proc
        private void Run()
        {
            DateTime lastMaintenance = DateTime.MinValue;
            // Starting at 0 makes the first WaitAny time out immediately, so feeds are checked as
            // soon as the thread starts.
            double sleepTime = 0;
            

            while (true)
            {

                // This can go negative when an expired channel fails to load, e.g. -1000, and it
                // is then replaced by 600000 ms.
                if (sleepTime < 0)
                {
                    sleepTime = WebFeedCatcher.MinCheckTime;
                }


                int iSleep = Int32.MaxValue;

                try
                {
                    // Values above Int32.MaxValue throw here, and the wait then stays at
                    // Int32.MaxValue ms (about 24.8 days).
                    iSleep = Convert.ToInt32(sleepTime);

                }
                catch (Exception)
                {

                }

                int iSignalIndex = EventWaitHandle.WaitAny(this._Events, iSleep, false);

                // This resets the minimum search, so with no channels, or when Open fails, the
                // next wait lasts until an event is set.
                sleepTime = Int32.MaxValue;


                if (iSignalIndex == (int)ThreadEvents.ClosingEvent) return;

                if (this._DB.Open() == true)
                {
                    try
                    {
                        bool bUpdatesOccurred = false;

                        WebFeedChannel[] Channels = this._DB.GetAllChannels();

                        if (Channels != null)
                        {
                            foreach (WebFeedChannel Channel in Channels)
                            {
                                double milliSecsTilExpired = Channel.MilliSecsTilExpired();
                                // ResetTimer only wakes the loop, and unexpired channels are
                                // reloaded only on the refresh event.
                                if (milliSecsTilExpired <= 0 || iSignalIndex == (int)ThreadEvents.RefreshEvent)
                                {
                                    try
                                    {
                                        WebFeed thisFeed = new WebFeed();

                                        if (thisFeed.Load(Channel.FeedUrl) == true)
                                        {
                                            if (this._DB.Add(thisFeed, false) == true) bUpdatesOccurred = true;

                                            // A failed load leaves the old value at zero or below,
                                            // which feeds the negative-sleep retry above.
                                            milliSecsTilExpired = WebFeedCatcher.MinsToMilliSecs(Channel.Ttl);

                                        }
                                    }
                                    catch (Exception)
                                    {
                                    }
                                }

                                // Is this the smallest time to expire?
                                if (milliSecsTilExpired < sleepTime)
                                {
                                    // The next wake-up is the earliest expiry among all channels.
                                    sleepTime = milliSecsTilExpired;
                                }

                            }

                            // Time for a database maintenance?
                            if (DateTime.Now > lastMaintenance.AddDays(1))
                            {
                                // Runs at most once a day, and on the first pass that returns
                                // channels because lastMaintenance starts at MinValue.
                                _DB.DoMaintenance();
                                lastMaintenance = DateTime.Now;
                            }


                            // Did something change?

                            if (bUpdatesOccurred == true && this.OnUpdated != null)
                            {
                                // The handler runs on the UI thread, and this thread waits for it
                                // before closing the database, unless closing is signalled.
                                IAsyncResult res = this.BeginInvoke(OnUpdated);
                                // Polling every 100 ms lets Close end the thread even while the UI
                                // thread is busy, and returning from inside the try still closes
                                // the database.
                                while (!res.IsCompleted)
                                {
                                    if (this._Events[(int)ThreadEvents.ClosingEvent].WaitOne(100, false)) return;
                                }
                                this.EndInvoke(res);
                            }

                        }
                    }
                    catch (Exception)
                    {
                        // Any failure in the cycle schedules a retry in 10 minutes.
                        sleepTime = WebFeedCatcher.MinCheckTime;
                    }
                    finally
                    {
                        this._DB.Close();
                    }
                }
            }
        }

        public void RefreshFeeds()
        {
            // Reloads every channel on the next pass, whatever its expiry.
            this._Events[(int)ThreadEvents.RefreshEvent].Set();
        }

        public void SubscriptionAdded()
        {
            // Wakes the thread so a new channel's expiry joins the sleep calculation.
            this._Events[(int)ThreadEvents.ResetTimer].Set();
        }

        // Event that occurs when the web feed has refreshed feeds.
        public delegate void VoidFunc();
        public event VoidFunc OnUpdated;


        public void Close()
        {
            // Close may be called again, for example through Disposed, and the nulled events below
            // turn that second call into a no-op; Join blocks the caller until Run returns.
            if (this._Events[(int)ThreadEvents.ClosingEvent] != null)
            {
                // Cause the thread to close
                this._Events[(int)ThreadEvents.ClosingEvent].Set();

                // Wait for the thread to close
                this._Thread.Join();

                // Ready for a clean open.
                for (ThreadEvents i = ThreadEvents.ClosingEvent; i < ThreadEvents.EventCount; i++)
                {
                    this._Events[(int)i].Close();
                    // Nulling the handle is what the check above tests.
                    this._Events[(int)i] = null;
                }

            }

        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Name = "WebFeedCatcher";
            this.Size = new System.Drawing.Size(25, 19);
            this.ResumeLayout(false);
        }

    }
}
