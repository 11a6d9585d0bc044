/*
 * Classes that XmlSerializer uses to bind XML documents about groups, accounts, vaults, records
 * and token passwords; they hold no logic of their own. Elements come from two XML namespaces.
 * Link, Permission, AdditionalObject and Value belong to a shared namespace and are reused inside
 * most of the other classes, while the remaining fields sit in a second, main namespace. The types
 * nest only through properties: ItemsAndSegments holds Groups, Vault holds Records, Group holds an
 * AdditionalObjects wrapper, and AdditionalObject holds a Value. Every scalar field is kept as a
 * string.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace OAuthConnector.KeyHub
{
    /// <summary>
    /// The four fields are attributes with no namespace, so they match bare id, rel, type and href
    /// attributes. The XmlRoot name and namespace apply only when Link is the type given to
    /// XmlSerializer; when Link is a property, that property's XmlElement sets the element name.
    /// </summary>
    [XmlRoot(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
    public class Link { 

        [XmlAttribute(AttributeName="id")]
        public string Id { get; set; } 

        [XmlAttribute(AttributeName="rel")]
        public string Rel { get; set; } 

        [XmlAttribute(AttributeName="type")]
        public string Type { get; set; } 

        [XmlAttribute(AttributeName="href")]
        public string Href { get; set; } 
    }

    /// <summary>
    /// Every value, full included, is kept as raw attribute text: nothing is parsed to bool or
    /// split into separate operations, so callers compare or parse the strings themselves. An
    /// absent attribute leaves its property null.
    /// </summary>
    [XmlRoot(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
    public class Permission { 

        [XmlAttribute(AttributeName="full")]
        public string Full { get; set; } 

        [XmlAttribute(AttributeName="type")]
        public string Type { get; set; } 

        [XmlAttribute(AttributeName="operations")]
        public string Operations { get; set; } 

        [XmlAttribute(AttributeName="instances")]
        public string Instances { get; set; } 
    }

    /// <summary>
    /// Link, permission and additionalObjects come from the shared namespace, while the uuid, name,
    /// color and username attributes and the types element are in the main namespace.
    /// </summary>
    [XmlRoot(ElementName="vaultRecord", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class VaultRecord { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        [XmlElement(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Permission Permission { get; set; } 

        /// <summary>
        /// Because XmlElement is on a list, there is no wrapper element. Each additionalObjects
        /// element becomes one AdditionalObject, its name and value are read as that element's
        /// direct children, and document order is kept.
        /// </summary>
        [XmlElement(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public List<AdditionalObject> AdditionalObjects { get; set; } 

        /// <summary>
        /// These attributes are declared with a namespace, so only prefixed, namespace-qualified
        /// attributes match. An unprefixed uuid attribute would leave Uuid null, because attributes
        /// without a prefix have no namespace.
        /// </summary>
        [XmlAttribute(AttributeName="uuid", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Uuid { get; set; } 

        [XmlAttribute(AttributeName="name", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Name { get; set; } 

        [XmlAttribute(AttributeName="color", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Color { get; set; } 

        [XmlAttribute(AttributeName="username", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Username { get; set; } 

        [XmlElement(ElementName="types", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public Types Types { get; set; } 
    }


    /// <summary>
    /// Unlike VaultRecord, the name here is a child element rather than an attribute, and
    /// additionalObjects is held as a string.
    /// </summary>
    [XmlRoot(ElementName="vault", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class Vault { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        [XmlElement(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Permission Permission { get; set; } 

        [XmlElement(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public string AdditionalObjects { get; set; } 

        [XmlElement(ElementName="accessAvailable", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string AccessAvailable { get; set; } 

        [XmlElement(ElementName="name", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Name { get; set; } 

        /// <summary>
        /// Each repeated records element is read as one Record in document order, with its uuid,
        /// name and other values taken from that element's attributes.
        /// </summary>
        [XmlElement(ElementName="records", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public List<Record> Records { get; set; } 
    }

    /// <summary>
    /// Same shape as VaultRecord, except that additionalObjects is an attribute string here rather
    /// than a list of child elements.
    /// </summary>
    [XmlRoot(ElementName="record", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class Record { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        [XmlElement(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Permission Permission { get; set; } 

        [XmlAttribute(AttributeName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public string AdditionalObjects { get; set; } 

        [XmlAttribute(AttributeName="uuid", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Uuid { get; set; } 

        [XmlAttribute(AttributeName="name", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Name { get; set; } 

        [XmlAttribute(AttributeName="color", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Color { get; set; } 

        [XmlAttribute(AttributeName="username", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Username { get; set; } 

        [XmlElement(ElementName="types", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public Types Types { get; set; } 
    }

    /// <summary>
    /// Holds a single Record, whereas Vault.Records binds the repeated records elements directly as
    /// a list of Record.
    /// </summary>
    [XmlRoot(ElementName="records", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class Records { 

        [XmlElement(ElementName="record", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public Record Record { get; set; } 
    }

    /// <summary>
    /// Only the type attribute of the types element is read, and it too is namespace-qualified.
    /// </summary>
    [XmlRoot(ElementName="types", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class Types { 

        [XmlAttribute(AttributeName ="type", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Type { get; set; } 
    }


    /// <summary>
    /// Each repeated group child becomes one Group in list order, and segments is taken as a
    /// string.
    /// </summary>
    [XmlRoot(ElementName="itemsAndSegments", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class ItemsAndSegments { 

        [XmlElement(ElementName="group", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public List<Group> Group { get; set; } 

        [XmlElement(ElementName="segments", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Segments { get; set; } 

        /// <summary>
        /// Kh and Co are bound to the namespace reserved for xmlns declarations, so they refer to
        /// prefix declarations on the element rather than to data fields.
        /// </summary>
        [XmlAttribute(AttributeName="kh", Namespace="http://www.w3.org/2000/xmlns/")]
        public string Kh { get; set; } 

        [XmlAttribute(AttributeName="co", Namespace="http://www.w3.org/2000/xmlns/")]
        public string Co { get; set; } 
    }

    /// <summary>
    /// Wrapper used by Group: the additionalObjects element holds one additionalObject child, which
    /// carries the name and value.
    /// </summary>
    [XmlRoot(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
    public class AdditionalObjects { 

        [XmlElement(ElementName="additionalObject", Namespace="http://cobra.teldedex.nl/v0.1")]
        public AdditionalObject AdditionalObject { get; set; } 
    }

    /// <summary>
    /// Password and WriteTotp are both mapped, so one class can hold whichever of the two children
    /// the document supplies. The child that is absent stays null.
    /// </summary>
    [XmlRoot(ElementName="value", Namespace="http://cobra.teldedex.nl/v0.1")]
    public class Value { 

        [XmlElement(ElementName="password", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Password { get; set; } 

        [XmlElement(ElementName="writeTotp", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string WriteTotp { get; set; } 

        /// <summary>
        /// Xsi is the xmlns declaration for the schema-instance prefix, not a data value.
        /// </summary>
        [XmlAttribute(AttributeName="xsi", Namespace="http://www.w3.org/2000/xmlns/")]
        public string Xsi { get; set; } 

        /// <summary>
        /// This is the xsi:type attribute from the XML Schema instance namespace, which names the
        /// value's subtype; here it is kept as plain text next to the two possible children.
        /// </summary>
        [XmlAttribute(AttributeName="type", Namespace="http://www.w3.org/2001/XMLSchema-instance")]
        public string Type { get; set; } 
    }

    /// <summary>
    /// A name together with its Value. It is reached through Group's AdditionalObjects wrapper or
    /// directly from VaultRecord's list.
    /// </summary>
    [XmlRoot(ElementName="additionalObject", Namespace="http://cobra.teldedex.nl/v0.1")]
    public class AdditionalObject { 

        [XmlElement(ElementName="name", Namespace="http://cobra.teldedex.nl/v0.1")]
        public string Name { get; set; } 

        [XmlElement(ElementName="value", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Value Value { get; set; } 
    }

    /// <summary>
    /// Flags, timestamps and statuses such as active, lastActive, lastModifiedAt and
    /// twoFactorStatus are all strings. Deserialization accepts any text in these fields, and any
    /// conversion to bool or DateTime is left to the caller.
    /// </summary>
    [XmlRoot(ElementName="account", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class Account { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        [XmlElement(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Permission Permission { get; set; } 

        [XmlElement(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public string AdditionalObjects { get; set; } 

        [XmlElement(ElementName="validity", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Validity { get; set; } 

        [XmlElement(ElementName="uuid", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Uuid { get; set; } 

        [XmlElement(ElementName="username", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Username { get; set; } 

        [XmlElement(ElementName="displayName", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string DisplayName { get; set; } 

        [XmlElement(ElementName="lastActive", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string LastActive { get; set; } 

        [XmlElement(ElementName="active", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Active { get; set; } 

        [XmlElement(ElementName="reregistrationRequired", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ReregistrationRequired { get; set; } 

        [XmlElement(ElementName="validInDirectory", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ValidInDirectory { get; set; } 

        [XmlElement(ElementName="canRequestGroups", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string CanRequestGroups { get; set; } 

        [XmlElement(ElementName="tokenPasswordEnabled", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string TokenPasswordEnabled { get; set; } 

        [XmlElement(ElementName="keyHubPasswordChangeRequired", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string KeyHubPasswordChangeRequired { get; set; } 

        [XmlElement(ElementName="directoryPasswordChangeRequired", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string DirectoryPasswordChangeRequired { get; set; } 

        [XmlElement(ElementName="idInDirectory", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string IdInDirectory { get; set; } 

        /// <summary>
        /// Each repeated element named permissions, in the plural, becomes one Permission read from
        /// that element's attributes, kept in document order.
        /// </summary>
        [XmlElement(ElementName="permissions", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public List<Permission> Permissions { get; set; } 

        [XmlElement(ElementName="directoryType", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string DirectoryType { get; set; } 

        [XmlElement(ElementName="directoryName", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string DirectoryName { get; set; } 

        [XmlElement(ElementName="directoryRotatingPassword", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string DirectoryRotatingPassword { get; set; } 

        [XmlElement(ElementName="locale", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Locale { get; set; } 

        [XmlElement(ElementName="lastModifiedAt", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string LastModifiedAt { get; set; } 

        [XmlElement(ElementName="twoFactorStatus", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string TwoFactorStatus { get; set; } 
    }

    /// <summary>
    /// Appears inside both AccountGroup and Group; only its link and the additionalObjects text are
    /// bound.
    /// </summary>
    [XmlRoot(ElementName="auditConfig", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class AuditConfig { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        [XmlElement(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public string AdditionalObjects { get; set; } 
    }

    /// <summary>
    /// Shares most fields with Group. Here permission is a list and additionalObjects is plain
    /// text, and it adds rights, provisioningEndTime and visibleForProvisioning, all as strings.
    /// </summary>
    [XmlRoot(ElementName="accountGroup", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class AccountGroup { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        /// <summary>
        /// Every permission child is collected in document order, whereas Group binds the element
        /// to a single Permission.
        /// </summary>
        [XmlElement(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
        public List<Permission> Permission { get; set; } 

        [XmlElement(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public string AdditionalObjects { get; set; } 

        [XmlElement(ElementName="admin", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Admin { get; set; } 

        [XmlElement(ElementName="uuid", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Uuid { get; set; } 

        [XmlElement(ElementName="name", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Name { get; set; } 

        [XmlElement(ElementName="applicationAdministration", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ApplicationAdministration { get; set; } 

        [XmlElement(ElementName="auditor", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Auditor { get; set; } 

        [XmlElement(ElementName="singleManaged", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string SingleManaged { get; set; } 

        [XmlElement(ElementName="extendedAccess", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ExtendedAccess { get; set; } 

        [XmlElement(ElementName="recordTrail", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string RecordTrail { get; set; } 

        [XmlElement(ElementName="rights", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Rights { get; set; } 

        [XmlElement(ElementName="provisioningEndTime", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ProvisioningEndTime { get; set; } 

        [XmlElement(ElementName="visibleForProvisioning", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string VisibleForProvisioning { get; set; } 

        [XmlElement(ElementName="description", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Description { get; set; } 

        [XmlElement(ElementName="auditConfig", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public AuditConfig AuditConfig { get; set; } 
    }

    /// <summary>
    /// The element type that ItemsAndSegments collects. Unlike AccountGroup, it reads
    /// additionalObjects through the AdditionalObjects wrapper class and holds one Permission.
    /// </summary>
    [XmlRoot(ElementName="group", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class Group { 

        [XmlElement(ElementName="link", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Link Link { get; set; } 

        [XmlElement(ElementName="permission", Namespace="http://cobra.teldedex.nl/v0.1")]
        public Permission Permission { get; set; } 

        /// <summary>
        /// The additionalObjects element is read as a wrapper whose single additionalObject child
        /// holds the name and value.
        /// </summary>
        [XmlElement(ElementName="additionalObjects", Namespace="http://cobra.teldedex.nl/v0.1")]
        public AdditionalObjects AdditionalObjects { get; set; } 

        [XmlElement(ElementName="admin", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Admin { get; set; } 

        [XmlElement(ElementName="uuid", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Uuid { get; set; } 

        [XmlElement(ElementName="name", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Name { get; set; } 

        [XmlElement(ElementName="applicationAdministration", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ApplicationAdministration { get; set; } 

        [XmlElement(ElementName="auditor", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Auditor { get; set; } 

        [XmlElement(ElementName="singleManaged", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string SingleManaged { get; set; } 

        [XmlElement(ElementName="extendedAccess", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string ExtendedAccess { get; set; } 

        [XmlElement(ElementName="recordTrail", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string RecordTrail { get; set; } 

        [XmlElement(ElementName="description", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Description { get; set; } 

        [XmlElement(ElementName="auditConfig", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public AuditConfig AuditConfig { get; set; } 
    }

    /// <summary>
    /// A single password element, plus the co and kh prefix declarations bound in the same way as
    /// in ItemsAndSegments.
    /// </summary>
    [XmlRoot(ElementName="tokenPassword", Namespace="http://keyhub.teldedex.nl/v0.1")]
    public class TokenPassword { 

        [XmlElement(ElementName="password", Namespace="http://keyhub.teldedex.nl/v0.1")]
        public string Password { get; set; } 

        [XmlAttribute(AttributeName="co", Namespace="http://www.w3.org/2000/xmlns/")]
        public string Co { get; set; } 

        [XmlAttribute(AttributeName="kh", Namespace="http://www.w3.org/2000/xmlns/")]
        public string Kh { get; set; } 
    }


}
