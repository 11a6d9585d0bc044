/*
 * A server-kept container as it travels over the wire: its id and the list of its fields.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace PsrApi.Data
{
    [DataContract]
    public class PsrContainer
    {
        [DataMember]
        public Guid Id { get; set; }

        [DataMember]
        public List<PsrContainerItem> Items { get; set; }
    }
}
