// Stand-in for the host SDK's shared types (Act.Shared), not the SDK itself.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Act.Shared.Collections
{
    /// <summary>The base of the record lists: indexable, counted, and an IList that a BindingContext binds.</summary>
    public class EntityList<T> : ReadOnlyCollection<T>
    {
        protected EntityList(IList<T> records) : base(records) { }
    }
}

namespace Act.Shared.ComponentModel
{
    /// <summary>Marks a layout control that takes part in the tab order; the stand-in reads it nowhere.</summary>
    public class TabableAttribute : Attribute
    {
        public TabableAttribute(bool tabable) { }
    }

    public class CustomControlAttribute : Attribute
    {
        public CustomControlAttribute(bool custom) { }
    }

    public class LayoutToolboxItemFriendlyNameAttribute : Attribute
    {
    }
}
