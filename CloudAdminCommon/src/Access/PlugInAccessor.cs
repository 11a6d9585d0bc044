using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The plug-ins: Initialize finds in the program's folder the assemblies that use the API and
    /// creates each public IPlugIn class they hold (parameterless constructor), then registers
    /// their roles, property pages and images. Connections, syncs, menu extensions and the end of
    /// the program are handed to the plug-ins that offer them.
    /// </summary>
    public static class PlugInAccessor
    {
        private static List<IPlugIn> m_PlugIns;

        /// <summary>The loaded plug-ins (empty before Initialize).</summary>
        public static List<IPlugIn> PlugIns
        {
            get { return m_PlugIns == null ? new List<IPlugIn>() : new List<IPlugIn>(m_PlugIns); }
        }

        /// <summary>Loads the plug-ins beside the program once.</summary>
        public static void Initialize()
        {
            Initialize(AppDomain.CurrentDomain.BaseDirectory);
        }

        public static void Initialize(string folder)
        {
            if (m_PlugIns != null)
                return;
            List<IPlugIn> plugIns = new List<IPlugIn>();
            foreach (string file in Directory.GetFiles(folder, "*.dll"))
            {
                Assembly assembly = LoadPlugInAssembly(file);
                if (assembly == null)
                    continue;
                foreach (Type type in GetTypes(assembly))
                {
                    if (type != null && type.IsClass && type.IsPublic && !type.IsAbstract && typeof(IPlugIn).IsAssignableFrom(type) && type.GetConstructor(Type.EmptyTypes) != null)
                        plugIns.Add((IPlugIn)Activator.CreateInstance(type));
                }
            }
            foreach (IPlugIn plugIn in plugIns)
                Register(plugIn);
            m_PlugIns = plugIns;
        }

        /// <summary>Loads the plug-ins when the start did not, before the environment's data is read.</summary>
        public static void InitializeExtensionPlugIns()
        {
            Initialize();
        }

        /// <summary>A new client control for the protocol from the first plug-in that serves it; null when none does.</summary>
        public static IClientControl GetConnectionControl(ConnectionProtocols protocol)
        {
            foreach (IPlugIn plugIn in PlugIns)
            {
                IPlugInConnectionControl connectionControl = plugIn as IPlugInConnectionControl;
                IClientControl client = connectionControl == null ? null : connectionControl.GetClientControl(protocol);
                if (client != null)
                    return client;
            }
            return null;
        }

        /// <summary>Runs the sync type on the item with the plug-in that supports it; -1 when none does.</summary>
        public static int SyncSilent(Guid id, string type, Dictionary<string, string> commands)
        {
            foreach (IPlugIn plugIn in PlugIns)
            {
                IPlugInSyncSilent sync = plugIn as IPlugInSyncSilent;
                if (sync != null && sync.SupportSyncType(type))
                    return sync.SyncSilent(type, id, commands ?? new Dictionary<string, string>());
            }
            return -1;
        }

        /// <summary>Opening an item: a connection connects, an application starts.</summary>
        public static void ExecuteDoubleClickOnNode(Guid itemId, Guid nodeTypeId)
        {
            if (nodeTypeId == NodeTypeIds.Connection)
                ConnectionManagerAccessor.ConnectionManager.Connect(itemId);
            else if (nodeTypeId == NodeTypeIds.Application)
                ExtAppManagerAccessor.ExtAppManager.Start(itemId, Guid.Empty, false);
        }

        /// <summary>The menu entries the plug-ins add for the item (linkItem: the favorite it was reached through).</summary>
        public static List<ButtonItem> GetExtensionMenuItemsForNode(IBaseItem baseItem, Control owner, IBaseItem linkItem)
        {
            List<ButtonItem> items = new List<ButtonItem>();
            if (baseItem == null)
                return items;
            foreach (IPlugIn plugIn in PlugIns)
            {
                IPlugInExtensionMenu menu = plugIn as IPlugInExtensionMenu;
                List<ButtonItem> added = menu == null ? null : menu.GetExtensionMenuItemsForNode(baseItem, owner, linkItem);
                if (added != null)
                    items.AddRange(added);
            }
            // The menus that show them remove the entries tagged so when they close.
            items.ForEach(cp => cp.Tag = "ExtensionItem");
            return items;
        }

        /// <summary>Whether the connection tab's client runs the process (a client that hosts a program exposes it as a Process property).</summary>
        public static bool CheckClientControlForKnwonType(Control connectionControl, int processId)
        {
            IConnectionDocument document = connectionControl as IConnectionDocument;
            object client = document == null ? null : document.ClientControl;
            if (client == null)
                return false;
            foreach (PropertyInfo property in client.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (property.PropertyType != typeof(System.Diagnostics.Process) || property.GetIndexParameters().Length > 0)
                    continue;
                try
                {
                    System.Diagnostics.Process process = (System.Diagnostics.Process)property.GetValue(client, null);
                    if (process != null && !process.HasExited && process.Id == processId)
                        return true;
                }
                catch (InvalidOperationException)
                {
                    // A process that was never started has no id.
                }
            }
            return false;
        }

        /// <summary>Tells every plug-in that the program ends; a failing plug-in does not stop the others.</summary>
        public static void Exit()
        {
            foreach (IPlugIn plugIn in PlugIns)
            {
                IPlugInExit exit = plugIn as IPlugInExit;
                if (exit == null)
                    continue;
                try
                {
                    exit.Exit();
                }
                catch (Exception ex)
                {
                    TraceWriter.WriteLine("PlugInAccessor.Exit: " + plugIn.GetType().FullName + ": " + ex.Message);
                }
            }
        }

        private static void Register(IPlugIn plugIn)
        {
            IPlugInNodeRoles roles = plugIn as IPlugInNodeRoles;
            if (roles != null)
                NodeRolesAccessor.AddNodeRoles(roles.GetPlugInNodeRoles());
            IPlugInNodeRoleProperties properties = plugIn as IPlugInNodeRoleProperties;
            if (properties != null)
                NodeRolePropertiesAccessor.AddNodeRoleProperties(properties.GetPlugInNodeRoleProperties());
            IPlugInImages images = plugIn as IPlugInImages;
            if (images != null && images.GetPlugInImages() != null)
            {
                foreach (IBaseImage image in images.GetPlugInImages())
                    ImagesAccessor.AddImage(image.ImageId, image.Icon);
            }
        }

        /// <summary>The assembly when it is a .NET assembly that references the API; null otherwise.</summary>
        private static Assembly LoadPlugInAssembly(string file)
        {
            try
            {
                AssemblyName.GetAssemblyName(file);
                Assembly assembly = Assembly.LoadFrom(file);
                foreach (AssemblyName reference in assembly.GetReferencedAssemblies())
                {
                    if (reference.Name == typeof(IPlugIn).Assembly.GetName().Name)
                        return assembly;
                }
            }
            catch (BadImageFormatException)
            {
            }
            catch (FileLoadException)
            {
            }
            return null;
        }

        private static Type[] GetTypes(Assembly assembly)
        {
            try
            {
                return assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException ex)
            {
                return ex.Types;
            }
        }
    }
}
