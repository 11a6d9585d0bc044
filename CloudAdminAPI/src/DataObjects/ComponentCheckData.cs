using System;

namespace CloudAdminAPI.DataObjects
{
    public enum ComponentCheckResult
    {
        OK,
        Warning,
        Error
    }

    /// <summary>One result of a plug-in's component check, with an optional fix button.</summary>
    public class ComponentCheckData
    {
        public string Category { get; set; }
        public ComponentCheckResult Result { get; set; }
        public string Text { get; set; }
        public bool ShowFixButton { get; set; }
        public string FixButtonText { get; set; }
        public EventHandler FixButtonClick { get; set; }
    }
}
