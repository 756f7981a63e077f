/*
 * Checks the XmlExtensions helpers with xUnit facts: reading and writing only the first matching
 * element, attribute get, set and removal, null-aware attribute creation, and hoisting namespace
 * declarations into a shared list. The hoisting fact reuses one list across several ProcessContent
 * and RemoveNamedAttributes calls, so each later assertion depends on entries added earlier.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using App.Xml;
using Xunit;

public class XmlExtensionsTests
{
    static readonly XNamespace A = "urn:a", B = "urn:b";

    [Fact]
    public void FirstValueAndSetValuesTouchOnlyTheFirstElement()
    {
        var root = XElement.Parse("<r><i>1</i><i>2</i></r>");
        Assert.Equal("1", XmlExtensions.FirstValue(root.Elements("i")));
        Assert.Null(XmlExtensions.FirstValue(root.Elements("none")));
        XmlExtensions.SetValues(root.Elements("i"), "9");
        // An empty sequence is a no-op rather than an error, so the serialized result below shows
        // only the first "i" changed.
        XmlExtensions.SetValues(root.Elements("none"), "x");
        Assert.Equal("<r><i>9</i><i>2</i></r>", root.ToString(SaveOptions.DisableFormatting));
    }

    [Fact]
    public void AttributeHelpersGetSetAndRemove()
    {
        var root = XElement.Parse("<r><i a='1'/><i a='2'/></r>");
        var first = root.Elements("i").First();
        Assert.Equal("1", XmlExtensions.FirstAttributeValue(root.Elements("i"), "a"));
        Assert.Null(XmlExtensions.FirstAttributeValue(root.Elements("i"), "b"));
        Assert.Null(XmlExtensions.FirstAttributeValue(root.Elements("none"), "a"));
        XmlExtensions.SetAttributeValues(root.Elements("i"), "a", "7");
        Assert.Equal("7", XmlExtensions.GetAttributeValue(first, "a"));
        Assert.Equal("2", XmlExtensions.GetAttributeValue(first.ElementsAfterSelf().First(), "a"));
        XmlExtensions.SetAttribute(first, "b", "x");
        Assert.Equal("x", XmlExtensions.GetAttributeValue(first, "b"));
        // Passing null removes the attribute, which is why neither "b" nor the first "a" appears
        // in the final string.
        XmlExtensions.SetAttribute(first, "b", null);
        XmlExtensions.SetAttributeValues(root.Elements("i"), "a", null);
        Assert.Equal("<r><i /><i a=\"2\" /></r>", root.ToString(SaveOptions.DisableFormatting));
    }

    [Fact]
    public void CreateAttributeGivesNullForNull()
    {
        Assert.Equal("5", XmlExtensions.CreateAttribute("n", 5).Value);
        Assert.Null(XmlExtensions.CreateAttribute("n", null));
        // The null returned for a null value is dropped by the XElement constructor, giving an
        // empty element.
        Assert.Equal("<e />", new XElement("e", XmlExtensions.CreateAttribute("n", null)).ToString());
    }

    static XElement Declaring(string name, string prefix, XNamespace ns) =>
        new XElement(name, XmlExtensions.CreateNamespaceAttribute(XNamespace.Xmlns + prefix, ns));

    [Fact]
    public void ProcessContentHoistsNamespaceDeclarations()
    {
        var hoisted = new List<XAttribute>();
        // Prefixes pair with namespaces by index, so "s" is in scope as urn:a and "o" as urn:b.
        var prefixes = new[] { "s", "o" };
        var namespaces = new[] { A, B };

        // An element: an unknown prefix moves to the list, a plain xmlns attribute stays.
        var e = Declaring("e", "n", A);
        // Added with the plain XAttribute constructor instead of CreateNamespaceAttribute, this
        // declaration remains on the element.
        e.Add(new XAttribute(XNamespace.Xmlns + "p", "urn:plain"));
        Assert.Same(e, XmlExtensions.ProcessContent(prefixes, namespaces, hoisted, e));
        Assert.Equal(new[] { "n" }, hoisted.Select(a => a.Name.LocalName));
        Assert.Equal(new[] { "p" }, e.Attributes().Select(a => a.Name.LocalName));

        // A sequence goes through ProcessSequence: two siblings declaring "m" leave one entry,
        // a prefix already in scope with the same namespace is removed, with another one kept.
        var seq = new object[] { Declaring("x", "m", B), Declaring("y", "m", B), Declaring("z", "s", A), Declaring("w", "o", A), "text" };
        // A sequence comes back as a lazy IEnumerable of object, so ToList forces the processing.
        var result = ((IEnumerable<object>)XmlExtensions.ProcessContent(prefixes, namespaces, hoisted, seq)).ToList();
        Assert.Equal("text", result[4]);
        Assert.Equal(new[] { "n", "m" }, hoisted.Select(a => a.Name.LocalName));
        // Worked case: x loses "m" to the list, y's duplicate "m" is dropped, z's "s" matches
        // urn:a and goes, w's "o" maps to urn:b not urn:a and stays.
        Assert.Equal(new[] { 0, 0, 0, 1 }, result.Take(4).Select(x => ((XElement)x).Attributes().Count()));

        // Same prefix in the list with another namespace stays on the element.
        var other = Declaring("v", "n", B);
        // The list already holds "n" as urn:a, so "n" as urn:b is kept.
        XmlExtensions.RemoveNamedAttributes(null, null, hoisted, other);
        Assert.Single(other.Attributes());
        Assert.Null(XmlExtensions.ProcessContent(prefixes, namespaces, hoisted, null));
    }
}
