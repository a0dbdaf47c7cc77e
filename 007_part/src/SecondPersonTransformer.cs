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
        XslTransform transform = new XslTransform();
        transform.Load("person.xslt");

        XmlDocument people = new XmlDocument();
        people.XmlResolver = null;
        people.Load("person.xml");

        XmlDocument secondPerson = new XmlDocument();
        // LoadXml throws unless the inner XML has exactly one root element.
        secondPerson.LoadXml(people.SelectSingleNode("/people/person[2]").InnerXml);

        transform.Transform(secondPerson, null, Console.Out);
    }
}
