/*
 * Stores the values of one navigation-tree entry and, at run time only, the tree Node that shows
 * it, read and written through GetAssignedNode and SetAssignedNode. Clone copies the values but
 * not that link. CustomizeWithMultiEditTags copies only the tagged fields from another item.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using CloudAdminAPI.Interfaces;
using DevComponents.AdvTree;

namespace CloudAdminAPI.DataObjects
{
    /// <summary>
    /// The stored form of a tree entry. Lists of items sort by Sequence, then by Text.
    /// </summary>
    [Serializable]
    public class BaseItem : IBaseItem, ICloneable, IComparable, IMultiEditCustomizeProperties
    {
        private Node m_AssignedNode;

        public Guid ItemId { get; set; }
        public Guid ParentItemId { get; set; }
        public Guid NodeTypeId { get; set; }
        public Guid ImageId { get; set; }
        public Guid UserId { get; set; }
        public string ExternalId { get; set; }
        public string Text { get; set; }
        public string Description { get; set; }
        public bool Private { get; set; }
        public bool Sort { get; set; }
        public bool ParentSort { get; set; }
        public int Sequence { get; set; }

        public Node GetAssignedNode()
        {
            return m_AssignedNode;
        }

        public void SetAssignedNode(Node node)
        {
            m_AssignedNode = node;
        }

        /// <summary>A copy of the stored values; the copy is shown by no tree node yet.</summary>
        public object Clone()
        {
            // MemberwiseClone makes a shallow copy. The stored fields are Guids, bools, ints and
            // immutable strings, so the copy shares nothing changeable apart from the node
            // reference cleared next.
            BaseItem copy = (BaseItem)MemberwiseClone();
            copy.m_AssignedNode = null;
            return copy;
        }

        public int CompareTo(object obj)
        {
            BaseItem other = obj as BaseItem;
            // A null or non-BaseItem argument returns -1, so this item sorts before it.
            if (other == null)
                return -1;
            // Example: Sequence 2 against 5 returns -1 here. With both at 3, "alpha" against
            // "Beta" goes on to the culture-aware compare, which ignores case and puts "alpha"
            // first.
            if (Sequence != other.Sequence)
                return Sequence.CompareTo(other.Sequence);
            return string.Compare(Text, other.Text, StringComparison.CurrentCultureIgnoreCase);
        }

        /// <summary>Tags: "Description", "ImageId", "Private".</summary>
        public void CustomizeWithMultiEditTags(object customized, List<string> multiEditTags)
        {
            IBaseItem source = customized as IBaseItem;
            // Nothing changes when the source is not an IBaseItem or the tag list is null. A field
            // whose tag is absent keeps its own value.
            if (source == null || multiEditTags == null)
                return;
            if (multiEditTags.Contains("Description"))
                Description = source.Description;
            if (multiEditTags.Contains("ImageId"))
                ImageId = source.ImageId;
            if (multiEditTags.Contains("Private"))
                Private = source.Private;
        }
    }
}
