// Shared part of the plain browser stand-ins (stubs/CefSharp, stubs/GeckoFx): a loaded page, the document of its elements that the browser code reads and fills.
using System;
using System.Collections.Generic;
using System.Linq;

namespace HtmlDocumentStandIn
{
    public class HtmlPage
    {
        public HtmlPage(Uri url, BrowserSession session)
        {
            Url = url;
            Session = session;
            Root = new HtmlNode("#document", this);
        }

        public Uri Url { get; internal set; }
        public BrowserSession Session { get; }
        public HtmlNode Root { get; }
        public string Title { get; internal set; } = string.Empty;
        /// <summary>The FRAME or IFRAME element holding this page; null for the top page.</summary>
        public HtmlNode FrameElement { get; internal set; }
        /// <summary>The element last clicked.</summary>
        public HtmlNode Focused { get; set; }

        public IEnumerable<HtmlNode> All => Root.Descendants();

        public HtmlNode Body => GetElementsByTagName("body").FirstOrDefault();

        public HtmlNode GetElementById(string id)
        {
            return All.FirstOrDefault(n => n.GetAttribute("id") == id);
        }

        public List<HtmlNode> GetElementsByName(string name)
        {
            return All.Where(n => n.GetAttribute("name") == name).ToList();
        }

        public List<HtmlNode> GetElementsByTagName(string tagName)
        {
            string tag = tagName.ToUpperInvariant();
            return All.Where(n => n.TagName == tag).ToList();
        }

        public List<HtmlNode> Forms => GetElementsByTagName("form");

        public List<HtmlNode> Frames => All.Where(n => n.IsFrame).ToList();

        /// <summary>
        /// The focused element: the one last clicked, else the frame whose page holds the focus,
        /// else the element marked autofocus, else the body.
        /// </summary>
        public HtmlNode ActiveElement
        {
            get
            {
                if (Focused != null)
                    return Focused;
                HtmlNode frame = Frames.FirstOrDefault(f => f.ContentPage != null && f.ContentPage.HasFocus);
                if (frame != null)
                    return frame;
                return All.FirstOrDefault(n => n.HasAttribute("autofocus")) ?? Body ?? Root;
            }
        }

        internal bool HasFocus => Focused != null || All.Any(n => n.HasAttribute("autofocus"))
            || Frames.Any(f => f.ContentPage != null && f.ContentPage.HasFocus);
    }
}
