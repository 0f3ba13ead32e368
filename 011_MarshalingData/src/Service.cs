using Act.UI;
using System;

namespace MarshalingData
{
    public class Service : MarshalByRefObject
    {
        private ActApplication ActApp;

        /// <summary>
        /// Derives from MarshalByRefObject so callers in another application domain get a proxy and
        /// each call runs here.
        /// </summary>
        public Service(ActApplication App)
            => ActApp = App;

        public string CurrentActContactFullName
        {
            get
            {
                // Only the host reference is checked here.
                if (ActApp != null)
                    return ActApp.ApplicationState.CurrentContact.FullName;
                else
                    return "ActApplication is null";
            }
        }

        // The host's service lives as long as the host, not for a lease's five minutes.
        public override object InitializeLifetimeService() => null;
    }
}
