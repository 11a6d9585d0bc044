// Shared part of the plain browser stand-ins (stubs/CefSharp, stubs/GeckoFx): one element of a loaded page with its attributes, value and form.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace HtmlDocumentStandIn
{
    public class HtmlNode
    {
        private readonly Dictionary<string, string> m_Attributes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private string m_Value;
        private bool? m_Checked;
        internal readonly StringBuilder TextBuilder = new StringBuilder();

        public HtmlNode(string tagName, HtmlPage page)
        {
            TagName = tagName.ToUpperInvariant();
            Page = page;
        }

        /// <summary>Upper-case tag name, "#document" for the root.</summary>
        public string TagName { get; }
        public HtmlPage Page { get; }
        public HtmlNode Parent { get; internal set; }
        public List<HtmlNode> Children { get; } = new List<HtmlNode>();
        /// <summary>The form this control belongs to (also when the markup leaves the form unclosed).</summary>
        public HtmlNode Form { get; internal set; }
        /// <summary>The page loaded into a FRAME or IFRAME.</summary>
        public HtmlPage ContentPage { get; internal set; }
        /// <summary>The text inside the element.</summary>
        public string Text => TextBuilder.ToString();

        public string Id => GetAttribute("id") ?? string.Empty;
        public string Name => GetAttribute("name") ?? string.Empty;

        public string Type
        {
            get
            {
                string type = GetAttribute("type");
                if (string.IsNullOrWhiteSpace(type))
                    return TagName == "BUTTON" ? "submit" : "text";
                return type.Trim().ToLowerInvariant();
            }
        }

        public bool IsFrame => TagName == "FRAME" || TagName == "IFRAME";

        public bool IsSubmitButton => (TagName == "INPUT" && (Type == "submit" || Type == "image")) || (TagName == "BUTTON" && Type == "submit");

        public string GetAttribute(string name)
        {
            return m_Attributes.TryGetValue(name, out string value) ? value : null;
        }

        public bool HasAttribute(string name) => m_Attributes.ContainsKey(name);

        internal void AddAttribute(string name, string value)
        {
            if (!m_Attributes.ContainsKey(name))
                m_Attributes[name] = value;
        }

        /// <summary>Checked state of a checkbox or radio button, selected state of an option.</summary>
        public bool Checked
        {
            get { return m_Checked ?? HasAttribute(TagName == "OPTION" ? "selected" : "checked"); }
            set { m_Checked = value; }
        }

        /// <summary>The current value; setting it keeps the value for the form that is sent.</summary>
        public string Value
        {
            get
            {
                if (m_Value != null)
                    return m_Value;
                switch (TagName)
                {
                    case "TEXTAREA":
                        return Text;
                    case "OPTION":
                        return GetAttribute("value") ?? Text.Trim();
                    case "SELECT":
                        HtmlNode option = SelectedOption();
                        return option == null ? string.Empty : option.Value;
                }
                if (TagName == "INPUT" && (Type == "checkbox" || Type == "radio"))
                    return GetAttribute("value") ?? "on";
                return GetAttribute("value") ?? string.Empty;
            }
            set
            {
                if (TagName == "SELECT")
                {
                    foreach (HtmlNode option in Descendants().Where(n => n.TagName == "OPTION"))
                        option.Checked = option.Value == value;
                    return;
                }
                m_Value = value ?? string.Empty;
            }
        }

        internal HtmlNode SelectedOption()
        {
            List<HtmlNode> options = Descendants().Where(n => n.TagName == "OPTION").ToList();
            return options.FirstOrDefault(o => o.Checked) ?? (HasAttribute("multiple") ? null : options.FirstOrDefault());
        }

        /// <summary>
        /// Focuses the element and does what a click does on it: toggles a checkbox, checks a radio
        /// button, and sends the form when it is a submit button.
        /// </summary>
        public void Click()
        {
            if (HasAttribute("disabled"))
                return;
            Page.Focused = this;
            if (TagName == "INPUT" && Type == "checkbox")
                Checked = !Checked;
            else if (TagName == "INPUT" && Type == "radio")
            {
                foreach (HtmlNode other in Page.GetElementsByName(Name).Where(n => n.Form == Form))
                    other.Checked = false;
                Checked = true;
            }
            if (IsSubmitButton && Form != null && Page.Session != null)
                Page.Session.Submit(Form, this);
        }

        /// <summary>All elements below this one, in document order.</summary>
        public IEnumerable<HtmlNode> Descendants()
        {
            foreach (HtmlNode child in Children)
            {
                yield return child;
                foreach (HtmlNode below in child.Descendants())
                    yield return below;
            }
        }
    }
}
