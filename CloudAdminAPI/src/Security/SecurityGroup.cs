using System;
using System.Collections.Generic;

namespace CloudAdminAPI.Security
{
    public enum SecurityGroupUserTypes
    {
        ActiveDirectoryUser,
        LocalAccount,
        InternalUser
    }

    /// <summary>A security group with its members; groups sort by name.</summary>
    [Serializable]
    public class SecurityGroup : IComparable
    {
        /// <summary>The built-in administrators group: its members may do everything.</summary>
        public static readonly Guid AdminGroupId = new Guid("5B0A4F2E-8C1D-4E37-9A62-3D7F1C0B9E45");

        public Guid GroupId { get; set; }
        public string Groupname { get; set; }
        public string Description { get; set; }
        public bool BuiltInGroup { get; set; }
        public List<SecurityGroupUsers> GroupUsers { get; set; } = new List<SecurityGroupUsers>();

        public int CompareTo(object obj)
        {
            SecurityGroup other = obj as SecurityGroup;
            if (other == null)
                return -1;
            return string.Compare(Groupname, other.Groupname, StringComparison.CurrentCultureIgnoreCase);
        }
    }

    /// <summary>A member of a group. Two members are equal when they name the same account in the same group.</summary>
    [Serializable]
    public class SecurityGroupUsers
    {
        public Guid Id { get; set; }
        public Guid GroupId { get; set; }
        public string Username { get; set; }
        public string Domain { get; set; }
        public string SID { get; set; }
        public SecurityGroupUserTypes UserType { get; set; }

        public override bool Equals(object obj)
        {
            SecurityGroupUsers other = obj as SecurityGroupUsers;
            return other != null && GroupId == other.GroupId && UserType == other.UserType &&
                string.Equals(Username, other.Username, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(Domain ?? string.Empty, other.Domain ?? string.Empty, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(SID ?? string.Empty, other.SID ?? string.Empty, StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            return GroupId.GetHashCode() ^ (Username ?? string.Empty).ToLowerInvariant().GetHashCode();
        }
    }

    /// <summary>
    /// The security idents a group holds on one item; ItemId Guid.Empty holds the global idents.
    /// </summary>
    [Serializable]
    public class SecurityGroupAssignments
    {
        public Guid ItemId { get; set; }
        public Guid GroupId { get; set; }
        public string GroupName { get; set; }
        public List<string> SecurityIdents { get; set; } = new List<string>();
    }

    /// <summary>A user known to the environment (its login name, domain and SID).</summary>
    [Serializable]
    public class ConsoleUser
    {
        public Guid Id { get; set; }
        public string Username { get; set; }
        public string Domain { get; set; }
        public string Sid { get; set; }
        public int Type { get; set; }
    }
}
