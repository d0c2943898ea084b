/*
 * Keeps an ordered list of usage records and reads or writes them as one unit in the binary and
 * XML layouts. It also replays them onto a manager in list order. In binary, each record is
 * wrapped in a 2584 start tag and a 4095 end tag, and one more 4095 ends the list.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;


namespace DataDynamics.SharpUI.Toolbars
{
    internal class UsageRecordCollection : CollectionBase
    {
        public UsageRecordCollection()
        {
        }


        internal void AddOrReplace(UsageRecord record)
        {
            // IndexOf relies on UsageRecord.Equals, so every record for the same object, property
            // and kind is removed, however many there are. The new record is then appended, making
            // it the last to apply.
            int i = this.IndexOfRecord(record);
            while (i != -1)
            {
                this.RemoveRecordAt(i);
                i = this.IndexOfRecord(record);
            }
            this.AddRecord(record);
        }


        internal int AddRecord(UsageRecord record)
        {
            return List.Add(record);
        }


        internal void InsertRecord(int index, UsageRecord record)
        {
            List.Insert(index, record);
        }


        internal void RemoveRecord(UsageRecord record)
        {
            List.Remove(record);
        }


        internal void RemoveRecordAt(int index)
        {
            List.RemoveAt(index);
        }


        internal int IndexOfRecord(UsageRecord record)
        {
            return List.IndexOf(record);
        }


        internal bool ContainsRecord(UsageRecord record)
        {
            return List.Contains(record);
        }


        internal UsageRecord this[int index]
        {
            get
            {
                return List[index] as UsageRecord;
            }
            set
            {
                List[index] = value;
            }
        }


        internal void WriteBinary(BinaryWriter binWriter)
        {
            int count = this.Count;
            for (int i = 0; i < count; i++)
            {
                // Record start tag. ReadBinary only checks that it is not 4095.
                binWriter.Write((short)2584);
                this[i].WriteBinary(binWriter);
                binWriter.Write((short)4095);
            }
            binWriter.Write((short)4095);
        }


        internal void ReadBinary(BinaryReader binReader, UiToolbarManager tbm)
        {
            // Any tag other than 4095 starts a record. Records are appended to the existing
            // contents, and duplicates are not replaced.
            for (short record = binReader.ReadInt16(); record != 4095; record = binReader.ReadInt16())
            {
                UsageRecord usageRecord = new UsageRecord(tbm);
                usageRecord.ReadBinary(binReader);
                this.AddRecord(usageRecord);
            }
        }


        internal void SaveToXml(XmlElement element, XmlDocument layoutDoc)
        {
            int count = base.List.Count;
            for (int i = 0; i < count; i++)
            {
                XmlElement recordElement = layoutDoc.CreateElement("UsageRecord");
                this[i].SaveToXml(recordElement, layoutDoc);
                element.AppendChild(recordElement);
            }
        }


        internal void LoadFromXml(XmlElement element, UiToolbarManager tbm)
        {
            int count = element.ChildNodes.Count;
            for (int i = 0; i < count; i++)
            {
                XmlNode node = element.ChildNodes[i];
                // Non-element children, such as comments or whitespace, are skipped.
                if (node.NodeType == XmlNodeType.Element)
                {
                    UsageRecord usageRecord = new UsageRecord(tbm);
                    usageRecord.LoadFromXml(node as XmlElement);
                    this.AddRecord(usageRecord);
                }
            }
        }


        internal void ApplyTo(UiToolbarManager activeBar)
        {
            int count = base.List.Count;
            // Records apply in list order, so a record that creates a band must come before a
            // ToolWindowItem record that adds a tool to that band.
            for (int i = 0; i < count; i++)
            {
                this[i].ApplyTo(activeBar);
            }
        }
    }
}
