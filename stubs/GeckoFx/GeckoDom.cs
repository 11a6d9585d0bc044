// Stand-in for GeckoFx's DOM classes (Gecko, Gecko.DOM): the document, elements and collections of a page the stand-in browser loaded, read and filled by the plug-in.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Gecko.DOM;
using HtmlDocumentStandIn;

namespace Gecko
{
    public class GeckoNode
    {
        internal GeckoNode(HtmlNode node)
        {
            Node = node;
        }

        internal HtmlNode Node { get; }

        public string NodeName => Node.TagName;
        public bool HasChildNodes => Node.Children.Count > 0;
        public GeckoNodeCollection ChildNodes => new GeckoNodeCollection(Node.Children);

        internal static GeckoHtmlElement Wrap(HtmlNode node)
        {
            if (node == null)
                return null;
            if (node.TagName == "INPUT")
                return new GeckoInputElement(node);
            if (node.IsFrame)
                return new GeckoFrameElement(node);
            return new GeckoHtmlElement(node);
        }
    }

    public class GeckoElement : GeckoNode
    {
        internal GeckoElement(HtmlNode node) : base(node)
        {
        }

        public string TagName => Node.TagName;
        public string Id => Node.Id;

        public string GetAttribute(string name)
        {
            return Node.GetAttribute(name);
        }
    }

    public class GeckoHtmlElement : GeckoElement
    {
        internal GeckoHtmlElement(HtmlNode node) : base(node)
        {
        }

        public void Click()
        {
            Node.Click();
        }
    }

    public class GeckoElementCollection : IEnumerable<GeckoHtmlElement>
    {
        private readonly List<HtmlNode> m_Nodes;

        internal GeckoElementCollection(IEnumerable<HtmlNode> nodes)
        {
            m_Nodes = nodes.ToList();
        }

        public IEnumerator<GeckoHtmlElement> GetEnumerator()
        {
            return m_Nodes.Select(GeckoNode.Wrap).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class GeckoNodeCollection : IEnumerable<GeckoNode>
    {
        private readonly List<HtmlNode> m_Nodes;

        internal GeckoNodeCollection(IEnumerable<HtmlNode> nodes)
        {
            m_Nodes = nodes.ToList();
        }

        public IEnumerator<GeckoNode> GetEnumerator()
        {
            return m_Nodes.Select(n => (GeckoNode)GeckoNode.Wrap(n)).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class GeckoDocument
    {
        internal GeckoDocument(HtmlPage page)
        {
            Page = page;
        }

        internal HtmlPage Page { get; }

        public GeckoHtmlElement ActiveElement => GeckoNode.Wrap(Page.ActiveElement);
        public GeckoElementCollection Forms => new GeckoElementCollection(Page.Forms);

        public GeckoHtmlElement GetElementById(string id)
        {
            return GeckoNode.Wrap(Page.GetElementById(id));
        }

        public GeckoElementCollection GetElementsByTagName(string tagName)
        {
            return new GeckoElementCollection(Page.GetElementsByTagName(tagName));
        }
    }

    public class GeckoWindow
    {
        internal GeckoWindow(HtmlPage page)
        {
            Document = page == null ? null : new GeckoDocument(page);
        }

        public GeckoDocument Document { get; }
        /// <summary>
        /// Returns this wrapper itself, where GeckoFx gives the native DOM window; the stub's
        /// AutoJSContext takes it and ignores it.
        /// </summary>
        public object DomWindow => this;
    }
}

namespace Gecko.DOM
{
    public class GeckoInputElement : GeckoHtmlElement
    {
        internal GeckoInputElement(HtmlNode node) : base(node)
        {
        }

        public string Value
        {
            get { return Node.Value; }
            set { Node.Value = value; }
        }
    }

    public class GeckoFrameElement : GeckoHtmlElement
    {
        internal GeckoFrameElement(HtmlNode node) : base(node)
        {
        }

        public string Name => Node.Name;
        public GeckoDocument ContentDocument => ContentWindow.Document;
        public GeckoWindow ContentWindow => new GeckoWindow(Node.ContentPage);
    }
}
