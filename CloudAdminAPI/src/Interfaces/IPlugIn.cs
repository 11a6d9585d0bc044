using System;
using System.Collections.Generic;
using CloudAdminAPI.DataObjects;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>
    /// The entry class of a plug-in: a public class with a parameterless constructor in an
    /// assembly beside the program. PlugInAccessor.Initialize creates one instance of each and
    /// asks it, through the other IPlugIn* interfaces it implements, for what it brings.
    /// </summary>
    public interface IPlugIn
    {
        string GetPlugInName { get; }
    }

    public interface IPlugInNodeRoles
    {
        List<INodeRole> GetPlugInNodeRoles();
    }

    public interface IPlugInNodeRoleProperties
    {
        List<INodeRoleProperties> GetPlugInNodeRoleProperties();
    }

    public interface IPlugInImages
    {
        List<IBaseImage> GetPlugInImages();
    }

    /// <summary>A sync the command line can run without dialogs; the result is the program's exit code.</summary>
    public interface IPlugInSyncSilent
    {
        bool SupportSyncType(string type);
        int SyncSilent(string type, Guid id, Dictionary<string, string> commands);
    }

    /// <summary>Checks of the components the plug-in needs (shown in the components check window).</summary>
    public interface IPlugInComponentCheck
    {
        List<ComponentCheckData> ExecuteCheck();
    }

    /// <summary>Called once when the program ends.</summary>
    public interface IPlugInExit
    {
        void Exit();
    }
}
