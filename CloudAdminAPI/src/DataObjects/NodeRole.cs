using System;
using System.Collections.Generic;
using System.Drawing;
using CloudAdminAPI.Interfaces;

namespace CloudAdminAPI.DataObjects
{
    /// <summary>Which usages (shared, inherited, personal) a property page allows. None is No.</summary>
    public enum PropertiesAllowedUsageTypes
    {
        No = 0,
        None = No,
        DefaultOnly = 1,
        DefaultInherited = 2,
        All = 3,
        InheritedPersonal = 4
    }

    /// <summary>Flags: in which environment kinds a property page is shown.</summary>
    [Flags]
    public enum PropertiesAllowedEnvironmentTypes
    {
        Settings = 1,
        Application = 2
    }

    public class NodeType : INodeType
    {
        public Guid NodeTypeId { get; set; }
        public string Text { get; set; }
        public Guid ImageId { get; set; }
        public List<INodeRelation> Childs { get; set; } = new List<INodeRelation>();
    }

    public class NodeRelation : INodeRelation
    {
        public NodeRelation(Guid nodeTypeId, bool readOnlyNew = false)
        {
            NodeTypeId = nodeTypeId;
            ReadOnlyNew = readOnlyNew;
        }

        public Guid NodeTypeId { get; set; }
        public bool ReadOnlyNew { get; set; }
    }

    public class NodeRole : INodeRole
    {
        public Guid NodeRoleId { get; set; }
        public Guid NodeRoleGroupId { get; set; }
        public string Text { get; set; }
        public Guid ImageId { get; set; }
        public bool NotForQuickConnect { get; set; }
    }

    public class BaseImage : IBaseImage
    {
        public Icon Icon { get; set; }
        public Guid ImageId { get; set; }
    }

    /// <summary>
    /// A property page description. The page is the class named by PropertyControlFullname (found
    /// among the loaded assemblies; a page whose constructor takes a Type gets PropertyDataType)
    /// or the given PropertyControl; PropertyDataObject gives the type of the data the page edits.
    /// Usage All and every environment kind unless set otherwise.
    /// </summary>
    public class NodeRoleProperties : INodeRoleProperties
    {
        private IPropertiesControl m_PropertyControl;
        private Type m_PropertyDataType;

        public Guid RolePropertiesId { get; set; }
        public Guid NodeRoleId { get; set; }
        public List<Guid> NodeTypeIdList { get; set; } = new List<Guid>();
        public string Text { get; set; }
        public string PropertyControlFullname { get; set; }
        public object PropertyDataObject { get; set; }
        public PropertiesAllowedUsageTypes AllowedUsageType { get; set; } = PropertiesAllowedUsageTypes.All;
        public int AllowedEnvironmentTypes { get; set; } = (int)(PropertiesAllowedEnvironmentTypes.Settings | PropertiesAllowedEnvironmentTypes.Application);
        public bool ShowAlways { get; set; }
        public Guid ShowOnParentNodeRoleId { get; set; }
        public Guid DoNotShowOnParentNodeRoleId { get; set; }
        public bool DoNotShowOnRootNode { get; set; }
        public int HelpTopicId { get; set; }

        /// <summary>A page for a single node type.</summary>
        public Guid NodeTypeId
        {
            get { return NodeTypeIdList.Count > 0 ? NodeTypeIdList[0] : Guid.Empty; }
            set { NodeTypeIdList = new List<Guid> { value }; }
        }

        public Type PropertyDataType
        {
            get { return m_PropertyDataType ?? (PropertyDataObject == null ? null : PropertyDataObject.GetType()); }
            set { m_PropertyDataType = value; }
        }

        public IPropertiesControl PropertyControl
        {
            get
            {
                if (m_PropertyControl == null && !string.IsNullOrEmpty(PropertyControlFullname))
                {
                    Type type = FindType(PropertyControlFullname);
                    if (type != null && type.GetConstructor(new[] { typeof(Type) }) != null)
                        m_PropertyControl = (IPropertiesControl)Activator.CreateInstance(type, PropertyDataType);
                    else if (type != null)
                        m_PropertyControl = (IPropertiesControl)Activator.CreateInstance(type);
                }
                return m_PropertyControl;
            }
            set { m_PropertyControl = value; }
        }

        /// <summary>A copy with its own page, created again on first use.</summary>
        public object Clone()
        {
            NodeRoleProperties copy = (NodeRoleProperties)MemberwiseClone();
            copy.NodeTypeIdList = new List<Guid>(NodeTypeIdList);
            if (!string.IsNullOrEmpty(PropertyControlFullname))
                copy.m_PropertyControl = null;
            return copy;
        }

        private static Type FindType(string fullName)
        {
            foreach (System.Reflection.Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type type = assembly.GetType(fullName, false);
                if (type != null)
                    return type;
            }
            return null;
        }
    }

    /// <summary>The fields (tags) changed on one page while editing several items.</summary>
    public class PropertiesItemMultiEdit : IPropertiesItemMultiEdit
    {
        public Guid PropertiesId { get; set; }
        public Guid UserId { get; set; }
        public List<string> MultiEditTags { get; set; } = new List<string>();
        public INodeRoleProperties NodeRole { get; set; }
    }
}
