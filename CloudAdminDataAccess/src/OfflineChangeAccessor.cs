/*
 * Keeps an in-memory list of offline change records and saves it to, or loads it from, one XML
 * file whose path is fixed at construction. AddChange stamps each record with UTC time and a
 * running counter. SaveOfflineChanges writes the whole list, and ReadOfflineChanges replaces it
 * from the file. Both I/O methods catch any exception into m_Exception instead of throwing.
 * OfflineChangeItem sorts records newest first, by timestamp and then by counter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace CloudAdminDataAccess
{
    public class OfflineChangeAccessor
    {
        /// <summary>
        /// Null until AddChange or a successful ReadOfflineChanges creates it;
        /// GetOfflineChangesList hands out this same list.
        /// </summary>
        List<OfflineChangeItem> m_OfflineChanges;
        /// <summary>
        /// Holds the last I/O error and is reset at the start of each save or read.
        /// </summary>
        Exception m_Exception;
        string m_FilePath = string.Empty;

        public OfflineChangeAccessor(string filepath)
        {
            m_FilePath = filepath;
        }

        public bool SaveOfflineChanges()
        {
            m_Exception = null;

            StreamWriter reader = null;
            try
            {
                XmlSerializer xmlSer = new XmlSerializer(typeof(List<OfflineChangeItem>));
                // Passing false overwrites any existing file instead of appending, so the file
                // holds only the current list.
                reader = new StreamWriter(m_FilePath, false);
                xmlSer.Serialize(reader, m_OfflineChanges);
            }
            catch (Exception serializationException)
            {
                m_Exception = serializationException;
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }

            // Returns false when serialization failed; m_Exception records the failure.
            return m_Exception == null;
        }

        public bool ReadOfflineChanges()
        {
            m_Exception = null;

            StreamReader reader = null;
            try
            {
                XmlSerializer xmlSer = new XmlSerializer(typeof(List<OfflineChangeItem>));
                reader = new StreamReader(m_FilePath);
                m_OfflineChanges = (List<OfflineChangeItem>)xmlSer.Deserialize(reader);
            }
            catch (Exception serializationException)
            {
                m_Exception = serializationException;
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }

            // Success is judged by whether a list is held, not by m_Exception. A failed read
            // leaves any earlier list in place, so this can still return true.
            if (m_OfflineChanges == null)
                return false;

            return true;
        }

        public void ClearOfflineChanges()
        {
            if(m_OfflineChanges != null)
                m_OfflineChanges.Clear();
        }

        public int OfflineChangeCount()
        {
            if (m_OfflineChanges == null)
                return 0;

            return m_OfflineChanges.Count;
        }

        public void AddChange(ChangeActionTypes actionType, ChangeDestinationTypes destination, string xmlNewData)
        {
            AddChange(actionType, destination, xmlNewData, string.Empty);
        }

        public void AddChange(ChangeActionTypes actionType, ChangeDestinationTypes destination, string xmlNewData, string xmlOldData)
        {
            OfflineChangeItem item = new OfflineChangeItem();
            item.ChangeAction = actionType;
            item.ChangeDestination = destination;
            item.ChangeTimestamp = DateTime.UtcNow;
            item.NewData = xmlNewData;
            item.OldData = xmlOldData;

            if (m_OfflineChanges == null)
                m_OfflineChanges = new List<OfflineChangeItem>();

            // Counter is the list size before the add, so records are numbered 0, 1, 2 in order.
            // It breaks ties between equal UtcNow timestamps, and numbering restarts at 0 after
            // ClearOfflineChanges.
            item.Counter = m_OfflineChanges.Count;
            m_OfflineChanges.Add(item);
        }

        public List<OfflineChangeItem> GetOfflineChangesList()
        {
            return m_OfflineChanges;
        }

    }

    public class OfflineChangeItem : IComparable
    {
        public DateTime ChangeTimestamp;
        public ChangeActionTypes ChangeAction;
        public ChangeDestinationTypes ChangeDestination;
        public string OldData;
        public string NewData;
        public int Counter;

        /// <summary>
        /// Compares the other item to this one, reversing the usual order so that newest sorts
        /// first. With A at 10:00 and B at 10:01, A.CompareTo(B) gives 1, placing A after B. Equal
        /// timestamps fall back to Counter the same way, and any object that is not an item
        /// compares as -1.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (!(obj is OfflineChangeItem))
                return -1;

            OfflineChangeItem otherItem = (OfflineChangeItem)obj;
            if (otherItem.ChangeTimestamp == this.ChangeTimestamp)
                return otherItem.Counter.CompareTo(this.Counter);

            return otherItem.ChangeTimestamp.CompareTo(this.ChangeTimestamp);
        }
    }
}
