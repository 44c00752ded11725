/*
 * Wraps access to the embedded resources named "DralaFen.Properties.Resources" in this assembly.
 * ResourceManager is created lazily on first read and then reused for all later reads. Culture is
 * a shared settable value that stays null until assigned.
 */
namespace DralaFen.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager _resMgr;
        private static global::System.Globalization.CultureInfo _resCulture;

        internal Resources()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // The check-then-assign has no locking, so concurrent first reads may each build a
                // manager, and the last assignment wins.
                if ((_resMgr == null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("DralaFen.Properties.Resources", typeof(Resources).Assembly);
                    _resMgr = temp;
                }
                return _resMgr;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return _resCulture;
            }
            set
            {
                _resCulture = value;
            }
        }
    }
}
