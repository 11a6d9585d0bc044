/*
 * Declares a one-method contract that takes two property objects and a string tag list, and
 * returns an object.
 */
using System.Collections.Generic;

namespace CloudAdminAPI.Interfaces
{
    public interface IPropertiesControlMultiEditCustomizeProperties
    {
        object CustomizePropertiesWithMultiEditTags(object oldProperties, object customizedProperties, List<string> multiEditTags);
    }
}
