using System.Collections.Generic;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>
    /// Takes over from customized only the values named by the multi-edit tags, so that editing
    /// several items at once changes just the fields the user touched.
    /// </summary>
    public interface IMultiEditCustomizeProperties
    {
        void CustomizeWithMultiEditTags(object customized, List<string> multiEditTags);
    }
}
