using System;
using System.Collections.Generic;
using System.Xml.Linq;
using App.Xml;

// Builds a small order document with the XmlExtensions helpers and prints it.
static class Program
{
    static void Main()
    {
        XNamespace tax = "urn:example:tax";
        var order = XElement.Parse("<Order><Item>Tea</Item><Item>Cake</Item></Order>");
        XmlExtensions.SetValues(order.Elements("Item"), "Green tea");
        XmlExtensions.SetAttributeValues(order.Elements("Item"), "Qty", "2");
        XmlExtensions.SetAttribute(order, "Table", "T4");
        order.Add(new XElement("Note", XmlExtensions.CreateAttribute("By", null), "no sugar"));

        // Each line declares the tax prefix; the declarations are hoisted to the root.
        var hoisted = new List<XAttribute>();
        foreach (var rate in new[] { 5, 12 })
        {
            var line = new XElement("Line", XmlExtensions.CreateNamespaceAttribute(XNamespace.Xmlns + "t", tax), new XAttribute(tax + "Rate", rate));
            order.Add(XmlExtensions.ProcessContent(null, null, hoisted, line));
        }
        order.Add(hoisted.ToArray());

        Console.WriteLine(order);
        Console.WriteLine("First item: " + XmlExtensions.FirstValue(order.Elements("Item")) + ", qty " + XmlExtensions.FirstAttributeValue(order.Elements("Item"), "Qty"));
    }
}
