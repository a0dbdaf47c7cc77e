/*
 * Re-parses the second person's inner XML as its own document and writes its stylesheet transform
 * to the console.
 */
using System;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;

class SecondPersonTransformer
{
    static void Main(string[] args)
    {
        XslTransform xt = new XslTransform();
        xt.Load("person.xslt");

        XmlDocument doc1 = new XmlDocument();
        doc1.XmlResolver = null;
        doc1.Load("person.xml");

        XmlDocument doc2 = new XmlDocument();
        // LoadXml throws unless the inner XML has exactly one root element.
        doc2.LoadXml(doc1.SelectSingleNode("/people/person[2]").InnerXml);

        xt.Transform(doc2, null, Console.Out);
    }
}
