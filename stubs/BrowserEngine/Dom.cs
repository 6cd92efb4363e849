// Stand-in for the browser engine's document model (part of the mono-webkit stand-in, see
// WebBrowser.cs): the IDocument and IElement that Mono's HtmlDocument and HtmlElement wrap.
// The page is kept as HTML in an HtmlAgilityPack document; setting an element's InnerText edits
// that HTML, so DocumentElement.OuterHTML shows the page as it now stands. The only script it
// runs is the one Mono's HtmlElement.InvokeMember("submit") sends: "eval ('submit()');".
using System;
using System.Collections.Generic;
using HtmlAgilityPack;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
    class Document : Node, IDocument
    {
        readonly WebBrowser browser;
        readonly string url;
        readonly HtmlDocument html = new HtmlDocument();

        public Document(WebBrowser browser, string url, string text)
        {
            this.browser = browser;
            this.url = url;
            html.LoadHtml(text);
        }

        public override IDocument Owner => this;
        public string Url => url;

        /// <summary>
        /// Unlike a browser's HTML parser, HtmlAgilityPack adds no html element to a page that
        /// lacks one, so the root here is then the whole parsed document.
        /// </summary>
        public IElement DocumentElement =>
            new Element(this, html.DocumentNode.SelectSingleNode("/html") ?? html.DocumentNode);

        public IElement GetElementById(string id)
        {
            HtmlNode node = html.GetElementbyId(id);
            return node == null ? null : new Element(this, node);
        }

        public string InvokeScript(string script)
        {
            // Spaces are dropped before comparing, so only this one call in any spacing is
            // accepted; any other script throws in this stub, where a real engine would run it.
            if (script.Replace(" ", "") != "eval('submit()');")
                throw new NotSupportedException("This engine runs no script but submit(): " + script);
            Submit();
            return null;
        }

        // The page's form: its inputs' names and values, to its action, by its method.
        void Submit()
        {
            HtmlNode form = html.DocumentNode.SelectSingleNode("//form");
            if (form == null)
                return;

            var fields = new List<string>();
            // Only input elements are sent; a browser's form submission also sends textarea and
            // select fields, which this stub leaves out.
            foreach (HtmlNode input in form.Descendants("input"))
            {
                string name = HtmlEntity.DeEntitize(input.GetAttributeValue("name", ""));
                string type = input.GetAttributeValue("type", "text").ToLowerInvariant();
                if (name == "" || type == "submit" || type == "button" || type == "reset" || type == "image")
                    continue;
                if ((type == "checkbox" || type == "radio") && input.Attributes["checked"] == null)
                    continue;
                string value = HtmlEntity.DeEntitize(input.GetAttributeValue("value", ""));
                // Uri.EscapeDataString writes a space as %20, where a browser's form encoding
                // writes it as +.
                fields.Add(Uri.EscapeDataString(name) + "=" + Uri.EscapeDataString(value));
            }
            string data = string.Join("&", fields);

            var action = new Uri(new Uri(url), HtmlEntity.DeEntitize(form.GetAttributeValue("action", "")));
            if (form.GetAttributeValue("method", "get").ToLowerInvariant() == "post")
                browser.Load(action.AbsoluteUri, "POST", data);
            else
                browser.Load(new UriBuilder(action) { Query = data }.Uri.AbsoluteUri, "GET", null);
        }

        internal HtmlNode CreateTextNode(string text) => html.CreateTextNode(HtmlDocument.HtmlEncode(text));

        public IAttribute CreateAttribute(string name) => throw new NotSupportedException();
        public IElement CreateElement(string tagName) => throw new NotSupportedException();
        public IElement GetElement(int x, int y) => throw new NotSupportedException();
        public IElementCollection GetElementsByTagName(string name) => throw new NotSupportedException();
        public void Write(string text) => throw new NotSupportedException();
        public IElement Active => throw new NotSupportedException();
        public string ActiveLinkColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElementCollection Anchors => throw new NotSupportedException();
        public IElementCollection Applets => throw new NotSupportedException();
        public string Background { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string BackColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElement Body => throw new NotSupportedException();
        public string Charset { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string Cookie { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IDocumentType DocType => throw new NotSupportedException();
        public string Domain => throw new NotSupportedException();
        public string ForeColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElementCollection Forms => throw new NotSupportedException();
        public IElementCollection Images => throw new NotSupportedException();
        public IDOMImplementation Implementation => throw new NotSupportedException();
        public string LinkColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElementCollection Links => throw new NotSupportedException();
        public IStylesheetList Stylesheets => throw new NotSupportedException();
        public string Title { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string VisitedLinkColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IWindow Window => throw new NotSupportedException();
        public event EventHandler LoadStopped { add { } remove { } }
    }

    class Element : Node, IElement
    {
        readonly Document document;
        readonly HtmlNode node;

        public Element(Document document, HtmlNode node)
        {
            this.document = document;
            this.node = node;
        }

        public override IDocument Owner => document;

        // An input's text is its value, as the program expects when it types PAN and Aadhaar.
        public string InnerText
        {
            get => HtmlEntity.DeEntitize(node.Name == "input" ? node.GetAttributeValue("value", "") : node.InnerText);
            set
            {
                if (node.Name == "input")
                    node.SetAttributeValue("value", HtmlDocument.HtmlEncode(value));
                else
                {
                    node.RemoveAllChildren();
                    node.AppendChild(document.CreateTextNode(value));
                }
            }
        }

        public string OuterHTML { get => node.OuterHtml; set => throw new NotSupportedException(); }

        public IElement AppendChild(IElement child) => throw new NotSupportedException();
        public void Blur() => throw new NotSupportedException();
        public void Focus() => throw new NotSupportedException();
        public bool HasAttribute(string name) => throw new NotSupportedException();
        public string GetAttribute(string name) => throw new NotSupportedException();
        public IElementCollection GetElementsByTagName(string name) => throw new NotSupportedException();
        public void ScrollIntoView(bool alignWithTop) => throw new NotSupportedException();
        public void SetAttribute(string name, string value) => throw new NotSupportedException();
        public IElementCollection All => throw new NotSupportedException();
        public IElementCollection Children => throw new NotSupportedException();
        public int ClientWidth => throw new NotSupportedException();
        public int ClientHeight => throw new NotSupportedException();
        public int ScrollHeight => throw new NotSupportedException();
        public int ScrollWidth => throw new NotSupportedException();
        public int ScrollLeft { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public int ScrollTop { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public int OffsetHeight => throw new NotSupportedException();
        public int OffsetWidth => throw new NotSupportedException();
        public int OffsetLeft => throw new NotSupportedException();
        public int OffsetTop => throw new NotSupportedException();
        public IElement OffsetParent => throw new NotSupportedException();
        public string InnerHTML { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string OuterText { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string Style { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public int TabIndex { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string TagName => throw new NotSupportedException();
        public bool Disabled { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public System.IO.Stream ContentStream => throw new NotSupportedException();
    }

    // What a document and an element share as nodes: only Owner is used (InvokeMember runs its
    // script on the element's document). Equals and GetHashCode are object's.
    abstract class Node : INode
    {
        public abstract IDocument Owner { get; }

        public INode InsertBefore(INode child, INode refChild) => throw new NotSupportedException();
        public INode ReplaceChild(INode child, INode oldChild) => throw new NotSupportedException();
        public INode RemoveChild(INode child) => throw new NotSupportedException();
        public INode AppendChild(INode child) => throw new NotSupportedException();
        public void FireEvent(string eventName) => throw new NotSupportedException();
        public void AttachEventHandler(string eventName, EventHandler handler) => throw new NotSupportedException();
        public void DetachEventHandler(string eventName, EventHandler handler) => throw new NotSupportedException();
        public void AttachEventHandler(string eventName, Delegate handler) => throw new NotSupportedException();
        public void DetachEventHandler(string eventName, Delegate handler) => throw new NotSupportedException();
        public IAttributeCollection Attributes => throw new NotSupportedException();
        public INodeList ChildNodes => throw new NotSupportedException();
        public INode FirstChild => throw new NotSupportedException();
        public INode LastChild => throw new NotSupportedException();
        public string LocalName => throw new NotSupportedException();
        public INode Next => throw new NotSupportedException();
        public INode Parent => throw new NotSupportedException();
        public INode Previous => throw new NotSupportedException();
        public NodeType Type => throw new NotSupportedException();
        public string Value { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IntPtr AccessibleObject => throw new NotSupportedException();

        public event NodeEventHandler Click { add { } remove { } }
        public event NodeEventHandler DoubleClick { add { } remove { } }
        public event NodeEventHandler KeyDown { add { } remove { } }
        public event NodeEventHandler KeyPress { add { } remove { } }
        public event NodeEventHandler KeyUp { add { } remove { } }
        public event NodeEventHandler MouseDown { add { } remove { } }
        public event NodeEventHandler MouseEnter { add { } remove { } }
        public event NodeEventHandler MouseLeave { add { } remove { } }
        public event NodeEventHandler MouseMove { add { } remove { } }
        public event NodeEventHandler MouseOver { add { } remove { } }
        public event NodeEventHandler MouseUp { add { } remove { } }
        public event NodeEventHandler OnFocus { add { } remove { } }
        public event NodeEventHandler OnBlur { add { } remove { } }
    }
}
