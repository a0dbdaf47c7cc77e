/*
 * Validates zoo.xml against the urn:zoo schema while reading it and prints each complex type it
 * meets, then prints every element the schema declares with its substitution group name.
 */
using System;
using System.Xml;
using System.Xml.Schema;
class SchemaReflection
{
  private static void FindSubstitutionGroups(XmlSchema s)
  {
    foreach (XmlSchemaElement m in s.Elements.Values)
      Console.WriteLine("element: {0}, substitution: {1}", m.Name, m.SubstitutionGroup.Name);
  }

  static void Main(string[] args)
  {
    XmlTextReader r = new XmlTextReader("zoo.xml");
    XmlValidatingReader v = new XmlValidatingReader(r);
    v.Schemas.Add("urn:zoo", "zoo.xsd");
    // read and validate the document
    while (v.Read()) {
      // Nodes without a schema type are skipped, and the next check drops simple types.
      if (v.SchemaType != null)
        if (v.SchemaType is XmlSchemaComplexType)
          Console.WriteLine(((XmlSchemaType)v.SchemaType).Name);
    }
    v.Close();
    FindSubstitutionGroups(v.Schemas["urn:zoo"]);
  }
}
