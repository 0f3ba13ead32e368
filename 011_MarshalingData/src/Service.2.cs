using Act.UI;
using System;

namespace MarshalingData
{

    public partial class Service: MarshalByRefObject
    {
        /// <summary>
        /// Instances are reached across processes by reference, because the class derives from
        /// MarshalByRefObject.
        /// </summary>
        public Service(ActApplication App) {
            ActApp = App;
        }
        public string CurrentActContactFullName {
            get {
                // A null handle yields a fixed message instead of an exception, so remote callers
                // always receive a string.
                if (ActApp != null)
                    return ActApp.ApplicationState.CurrentContact.FullName;
                else
                    return "ActApplication is null";
            }
        } 
    }
}
