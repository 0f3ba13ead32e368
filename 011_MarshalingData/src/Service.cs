using Act.UI;
using Microsoft.VisualBasic;
using System;
using System.Data.Common;

namespace MarshalingData
{
    public partial class Service : MarshalByRefObject
    {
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
                if (ActApp is object)
                    return ActApp.ApplicationState.CurrentContact.FullName;
                else
                    return "ActApplication is null";
            }
        }
    }
}
