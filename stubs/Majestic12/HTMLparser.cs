// Stand-in for the Majestic12 HTML parser: ParseNextTag returns the document's tags one by one in
// the order they open (then null), with their name and attributes. Only the members 010_BralaVel
// calls, over HtmlAgilityPack.
using System.Collections.Generic;
using System.Linq;
using HtmlAgilityPack;

namespace Majestic12
{
    public enum HTMLchunkType { OpenTag }

    public class HTMLchunk
    {
        private readonly HtmlNode m_cNode;

        internal HTMLchunk(HtmlNode cNode)
        {
            m_cNode = cNode;
            sTag = cNode.Name;
            oType = HTMLchunkType.OpenTag;
        }

        public string sTag;
        public HTMLchunkType oType;

        public string GetParamValue(string csName)
        {
            HtmlAttribute cAttr = m_cNode.Attributes[csName];
            return cAttr == null ? null : cAttr.Value;
        }
    }

    public class HTMLparser
    {
        private readonly IEnumerator<HtmlNode> m_cNodes;

        public HTMLparser(string csHtml)
        {
            HtmlDocument cDoc = new HtmlDocument();
            cDoc.LoadHtml(csHtml);
            m_cNodes = cDoc.DocumentNode.Descendants().Where(n => n.NodeType == HtmlNodeType.Element).GetEnumerator();
        }

        public HTMLchunk ParseNextTag()
        {
            return m_cNodes.MoveNext() ? new HTMLchunk(m_cNodes.Current) : null;
        }
    }
}
