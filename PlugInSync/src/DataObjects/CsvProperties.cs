using System;
using CloudAdminCommon.Helper;

namespace PlugInSync.DataObjects
{
    /// <summary>Settings of a folder synced from a CSV file, stored as XML on the folder.</summary>
    public class CsvProperties : ICloneable
    {
        public string SourceFile = string.Empty;
        public char Delimiter = ';';
        public SyncOptions.SyncDeleteOptions DeleteOption;
        public bool ImportOnly;
        public bool MessageImport;
        public DateTime LastSync = DateTime.MinValue;

        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
