using System.Runtime.Serialization;
using PsrApi.Data.Enums;

namespace PsrApi.Data
{
    /// <summary>
    /// One field of a container. A Password item holds its value encrypted for the session;
    /// ContainerManager.DecryptContainerItem returns the clear text.
    /// </summary>
    [DataContract]
    public class PsrContainerItem
    {
        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Value { get; set; }

        [DataMember]
        public PsrContainerItemType ContainerItemType { get; set; }
    }
}
