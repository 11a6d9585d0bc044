using System;
using System.Collections.Generic;

namespace CloudAdminConsole.Helper
{
	 /// <summary>
	 /// Serializable so instances can be copied through the Windows clipboard.
	 /// </summary>
	 [Serializable]
    public class NodesCopyData
    {
       public List<Guid> NodeIds;
        public bool Copy;
        public Guid CopyNodeTypeId;
    }
}
