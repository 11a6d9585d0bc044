using System;
using System.Collections.Generic;

namespace CommonHelper.Helper
{
    /// <summary>List helpers.</summary>
    public static class GenericListHelper
    {
        /// <summary>A new list with the same ids; null gives null.</summary>
        public static List<Guid> CopyGuidList(List<Guid> list)
        {
            return list == null ? null : new List<Guid>(list);
        }
    }
}
