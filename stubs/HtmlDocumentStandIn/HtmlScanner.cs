// Shared part of the plain browser stand-ins (stubs/CefSharp, stubs/GeckoFx): a small tolerant HTML tag scanner that builds the element tree of a page.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

namespace HtmlDocumentStandIn
{
    /// <summary>
    /// Parse reads the markup once from left to right, keeping the stack of open elements in open,
    /// with the root first, and the form that controls join in currentForm. ReadStartTag builds
    /// each element, its attributes and any raw text, and AddText appends text to every open
    /// element. Controls that name a form in a form attribute are bound to it only after the whole
    /// tree exists, and the page title is set last.
    /// </summary>
    public static class HtmlScanner
    {
        private static readonly HashSet<string> VoidTags = new HashSet<string>
        {
            "AREA", "BASE", "BR", "COL", "EMBED", "FRAME", "HR", "IMG", "INPUT", "KEYGEN", "LINK", "META", "PARAM", "SOURCE", "TRACK", "WBR"
        };

        // Content read as text up to the closing tag; script and style text is dropped.
        private static readonly HashSet<string> RawTextTags = new HashSet<string> { "SCRIPT", "STYLE", "TEXTAREA", "TITLE" };

        // An open element of the key's kind is closed by a new element of the listed kinds.
        private static readonly Dictionary<string, string[]> ClosedBy = new Dictionary<string, string[]>
        {
            { "P", new[] { "P", "DIV", "FORM", "TABLE", "UL", "OL", "H1", "H2", "H3", "H4", "H5", "H6" } },
            { "LI", new[] { "LI" } },
            { "OPTION", new[] { "OPTION", "OPTGROUP" } },
            { "TD", new[] { "TD", "TH", "TR" } },
            { "TH", new[] { "TD", "TH", "TR" } },
            { "TR", new[] { "TR" } },
            { "DT", new[] { "DT", "DD" } },
            { "DD", new[] { "DT", "DD" } },
        };

        private static readonly HashSet<string> FormControls = new HashSet<string> { "INPUT", "BUTTON", "SELECT", "TEXTAREA", "FIELDSET", "OBJECT", "OUTPUT" };

        /// <summary>
        /// Unlike a browser, this parser adds no HTML, HEAD, BODY or TBODY element when the markup
        /// leaves one out, so the tree holds only the tags that are written and page.Body is null
        /// without a BODY tag.
        /// </summary>
        public static void Parse(string html, HtmlPage page)
        {
            var open = new List<HtmlNode> { page.Root };
            HtmlNode currentForm = null;
            var formAttributeOwners = new List<HtmlNode>();
            int pos = 0;
            int length = html.Length;

            while (pos < length)
            {
                int lt = html.IndexOf('<', pos);
                if (lt < 0)
                {
                    AddText(open, html.Substring(pos));
                    break;
                }
                if (lt > pos)
                    AddText(open, html.Substring(pos, lt - pos));
                pos = lt;

                if (string.CompareOrdinal(html, pos, "<!--", 0, 4) == 0)
                {
                    int end = html.IndexOf("-->", pos + 4, StringComparison.Ordinal);
                    pos = end < 0 ? length : end + 3;
                }
                else if (pos + 1 < length && (html[pos + 1] == '!' || html[pos + 1] == '?'))
                {
                    int end = html.IndexOf('>', pos);
                    pos = end < 0 ? length : end + 1;
                }
                else if (pos + 2 < length && html[pos + 1] == '/' && char.IsLetter(html[pos + 2]))
                {
                    int nameEnd = pos + 2;
                    while (nameEnd < length && !char.IsWhiteSpace(html[nameEnd]) && html[nameEnd] != '>' && html[nameEnd] != '/')
                        nameEnd++;
                    string name = html.Substring(pos + 2, nameEnd - pos - 2).ToUpperInvariant();
                    int end = html.IndexOf('>', nameEnd);
                    pos = end < 0 ? length : end + 1;
                    if (name == "FORM")
                        currentForm = null;
                    int index = open.FindLastIndex(n => n.TagName == name);
                    if (index > 0)
                        open.RemoveRange(index, open.Count - index);
                }
                else if (pos + 1 < length && char.IsLetter(html[pos + 1]))
                {
                    pos = ReadStartTag(html, pos, page, open, ref currentForm, formAttributeOwners);
                }
                else
                {
                    AddText(open, "<");
                    pos++;
                }
            }

            foreach (HtmlNode control in formAttributeOwners)
            {
                HtmlNode form = page.GetElementById(control.GetAttribute("form"));
                control.Form = form != null && form.TagName == "FORM" ? form : null;
            }

            HtmlNode title = page.GetElementsByTagName("title").FirstOrDefault();
            if (title != null)
                page.Title = Regex.Replace(title.Text, @"\s+", " ").Trim();
        }

        private static int ReadStartTag(string html, int pos, HtmlPage page, List<HtmlNode> open, ref HtmlNode currentForm, List<HtmlNode> formAttributeOwners)
        {
            int length = html.Length;
            int i = pos + 1;
            while (i < length && !char.IsWhiteSpace(html[i]) && html[i] != '>' && html[i] != '/')
                i++;
            var node = new HtmlNode(html.Substring(pos + 1, i - pos - 1), page);
            bool selfClosing = false;

            while (i < length)
            {
                while (i < length && char.IsWhiteSpace(html[i]))
                    i++;
                if (i >= length)
                    break;
                if (html[i] == '>')
                {
                    i++;
                    break;
                }
                if (html[i] == '/')
                {
                    selfClosing = i + 1 < length && html[i + 1] == '>';
                    i++;
                    continue;
                }
                int nameStart = i;
                while (i < length && !char.IsWhiteSpace(html[i]) && html[i] != '=' && html[i] != '>' && !(html[i] == '/' && i + 1 < length && html[i + 1] == '>'))
                    i++;
                string attrName = html.Substring(nameStart, i - nameStart);
                while (i < length && char.IsWhiteSpace(html[i]))
                    i++;
                string attrValue = string.Empty;
                if (i < length && html[i] == '=')
                {
                    i++;
                    while (i < length && char.IsWhiteSpace(html[i]))
                        i++;
                    if (i < length && (html[i] == '"' || html[i] == '\''))
                    {
                        char quote = html[i];
                        int close = html.IndexOf(quote, i + 1);
                        if (close < 0)
                            close = length;
                        attrValue = html.Substring(i + 1, close - i - 1);
                        i = Math.Min(close + 1, length);
                    }
                    else
                    {
                        int valueStart = i;
                        while (i < length && !char.IsWhiteSpace(html[i]) && html[i] != '>')
                            i++;
                        attrValue = html.Substring(valueStart, i - valueStart);
                    }
                }
                if (attrName.Length > 0)
                    node.AddAttribute(attrName.ToLowerInvariant(), WebUtility.HtmlDecode(attrValue));
            }

            // Close what the new element implicitly ends (an open P, LI, OPTION, table cell...).
            while (open.Count > 1 && ClosedBy.TryGetValue(open[open.Count - 1].TagName, out string[] closers) && closers.Contains(node.TagName))
                open.RemoveAt(open.Count - 1);

            HtmlNode parent = open[open.Count - 1];
            node.Parent = parent;
            parent.Children.Add(node);

            if (node.TagName == "FORM")
                currentForm = node;
            else if (FormControls.Contains(node.TagName))
            {
                if (node.HasAttribute("form"))
                    formAttributeOwners.Add(node);
                else
                    node.Form = currentForm;
            }

            if (RawTextTags.Contains(node.TagName) && !selfClosing)
            {
                string endTag = "</" + node.TagName;
                int end = html.IndexOf(endTag, i, StringComparison.OrdinalIgnoreCase);
                if (end < 0)
                    end = length;
                if (node.TagName != "SCRIPT" && node.TagName != "STYLE")
                    node.TextBuilder.Append(WebUtility.HtmlDecode(html.Substring(i, end - i)));
                int close = end < length ? html.IndexOf('>', end) : -1;
                return close < 0 ? length : close + 1;
            }

            // A slash before the closing bracket ends any element here, as it also does for the
            // raw-text tags above, whereas a browser ignores that slash on an element that is not
            // void and keeps the element open.
            if (!selfClosing && !VoidTags.Contains(node.TagName))
                open.Add(node);
            return i;
        }

        private static void AddText(List<HtmlNode> open, string text)
        {
            string decoded = WebUtility.HtmlDecode(text);
            for (int i = 1; i < open.Count; i++)
                open[i].TextBuilder.Append(decoded);
        }
    }
}
