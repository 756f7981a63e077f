/*
 * Helpers for LINQ to XML elements and attributes. The getters and setters act only on the first
 * element of a sequence. CreateNamespaceAttribute tags each namespace declaration with its
 * XNamespace. RemoveNamedAttributes later reads that tag back to drop a declaration whose prefix
 * is already bound to the same namespace, or to lift a new one off the element into a shared list.
 * ProcessContent and ContentProcessor send content through that step: elements are processed,
 * enumerables go to ProcessSequence, and other values pass through unchanged.
 */
using System.Collections.Generic;
using System;
#pragma warning disable 1591

namespace App.Xml
{
    [global::System.Diagnostics.DebuggerNonUserCode()]
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    internal sealed partial class XmlExtensions
    {
        /// <summary>
        /// With a private constructor no instance can be made, so every member of this class is
        /// called statically.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        private XmlExtensions()
        {
        }

        /// <summary>
        /// Returns the Value of the first element, which is the concatenated text of its
        /// descendants, or null when the sequence is empty.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public static string FirstValue(global::System.Collections.Generic.IEnumerable<global::System.Xml.Linq.XElement> source)
        {
            // Declared outside the try so the finally block can see it. If GetEnumerator throws,
            // it stays null and the null check skips Dispose.
            global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement> enumerator = default(global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement>);
            try
            {
                enumerator = source.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    global::System.Xml.Linq.XElement i = enumerator.Current;
                    // Returning inside the loop means at most one element is read. The finally
                    // block still disposes the enumerator on this early exit.
                    return i.Value;
                }
            }
            finally
            {
                if (!(enumerator == null))
                    enumerator.Dispose();
            }

            // Reached only when MoveNext was false on the first call, that is, on an empty
            // sequence.
            return null;
        }

        /// <summary>
        /// Only the first element is changed, because the loop breaks after one pass. An empty
        /// sequence changes nothing.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public static void SetValues(global::System.Collections.Generic.IEnumerable<global::System.Xml.Linq.XElement> source, string value)
        {
            global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement> enumerator = default(global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement>);
            try
            {
                enumerator = source.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    global::System.Xml.Linq.XElement i = enumerator.Current;
                    // Setting Value replaces all child nodes of the element with a single text
                    // node.
                    i.Value = value;
                    break;
                }
            }
            finally
            {
                if (!(enumerator == null))
                    enumerator.Dispose();
            }
        }

        /// <summary>
        /// The explicit string conversion of XAttribute yields null for a missing attribute. So
        /// null means either an empty sequence or a first element without that attribute.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public static string FirstAttributeValue(global::System.Collections.Generic.IEnumerable<global::System.Xml.Linq.XElement> source, global::System.Xml.Linq.XName name)
        {
            global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement> enumerator = default(global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement>);
            try
            {
                enumerator = source.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    global::System.Xml.Linq.XElement i = enumerator.Current;
                    return (string)i.Attribute(name);
                }
            }
            finally
            {
                if (!(enumerator == null))
                    enumerator.Dispose();
            }

            return null;
        }

        /// <summary>
        /// As with SetValues, only the first element is touched. SetAttributeValue with a null
        /// value removes the attribute instead of setting it.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public static void SetAttributeValues(global::System.Collections.Generic.IEnumerable<global::System.Xml.Linq.XElement> source, global::System.Xml.Linq.XName name, string value)
        {
            global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement> enumerator = default(global::System.Collections.Generic.IEnumerator<global::System.Xml.Linq.XElement>);
            try
            {
                enumerator = source.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    global::System.Xml.Linq.XElement i = enumerator.Current;
                    // The cast to object selects the object overload of SetAttributeValue.
                    i.SetAttributeValue(name, (object)value);
                    break;
                }
            }
            finally
            {
                if (!(enumerator == null))
                    enumerator.Dispose();
            }
        }

        /// <summary>
        /// Single-element form of FirstAttributeValue, giving null when the attribute is absent.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public static string GetAttributeValue(global::System.Xml.Linq.XElement element, global::System.Xml.Linq.XName name) => (string)element.Attribute(name);

        /// <summary>
        /// Single-element form of SetAttributeValues; a null value removes the attribute.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public static void SetAttribute(global::System.Xml.Linq.XElement element, global::System.Xml.Linq.XName name, string value) => element.SetAttributeValue(name, (object)value);

        /// <summary>
        /// Returns null instead of calling the XAttribute constructor, which rejects a null value.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        public static global::System.Xml.Linq.XAttribute CreateAttribute(global::System.Xml.Linq.XName name, object value) => value != null ? new global::System.Xml.Linq.XAttribute(name, value) : default(global::System.Xml.Linq.XAttribute);

        /// <summary>
        /// Builds a namespace declaration whose text is the namespace name. For example, name
        /// xmlns:a with ns urn:x gives xmlns:a="urn:x".
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        public static global::System.Xml.Linq.XAttribute CreateNamespaceAttribute(global::System.Xml.Linq.XName name, global::System.Xml.Linq.XNamespace ns)
        {
            global::System.Xml.Linq.XAttribute xAttribute = new global::System.Xml.Linq.XAttribute(name, ns.NamespaceName);
            // RemoveNamedAttributes finds this annotation with Annotation<XNamespace>().
            // Declarations without it are left untouched there.
            xAttribute.AddAnnotation(ns);
            return xAttribute;
        }

        /// <summary>
        /// Null content gives null. A string is IEnumerable, so string content also takes the
        /// sequence branch rather than being returned as is.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        public static object ProcessContent(string[] prefixes, global::System.Xml.Linq.XNamespace[] namespaces, global::System.Collections.Generic.List<global::System.Xml.Linq.XAttribute> attributes, object content)
        {
            object result = default(object);
            global::System.Xml.Linq.XElement xElement = default(global::System.Xml.Linq.XElement);
            if (content != null)
            {
                xElement = (content as global::System.Xml.Linq.XElement);
                if (xElement != null)
                    result = RemoveNamedAttributes(prefixes, namespaces, attributes, xElement);
                else
                {
                    global::System.Collections.IEnumerable enumerable = content as global::System.Collections.IEnumerable;
                    if (enumerable != null)
                        result = ProcessSequence(prefixes, namespaces, attributes, enumerable);
                    else
                        result = content;
                }
            }

            return result;
        }

        /// <summary>
        /// Example: prefixes ["a"] and namespaces [urn:x], with an empty list. Annotated
        /// xmlns:a="urn:x" is removed. Annotated xmlns:a="urn:y" stays, since prefix a matched.
        /// Annotated xmlns:b="urn:z" moves into the list, so a later element with the same b
        /// declaration has its copy removed.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        public static global::System.Xml.Linq.XElement RemoveNamedAttributes(string[] prefixes, global::System.Xml.Linq.XNamespace[] namespaces, global::System.Collections.Generic.List<global::System.Xml.Linq.XAttribute> attributes, global::System.Xml.Linq.XElement element)
        {
            if (element != null)
            {
                global::System.Xml.Linq.XAttribute xAttribute = element.FirstAttribute;
                while (xAttribute != null)
                {
                    // Saved before any Remove, because a detached attribute no longer links to its
                    // former neighbours.
                    global::System.Xml.Linq.XAttribute nextAttribute = xAttribute.NextAttribute;
                    if (xAttribute.IsNamespaceDeclaration)
                    {
                        global::System.Xml.Linq.XNamespace xNamespace = xAttribute.Annotation<global::System.Xml.Linq.XNamespace>();
                        // For xmlns:p this is p. For a default declaration named xmlns it is xmlns
                        // itself.
                        string prefix = xAttribute.Name.LocalName;
                        if ((object)xNamespace != null)
                        {
                            if (prefixes != null && namespaces != null)
                            {
                                // prefixes and namespaces are read as parallel arrays by index, so
                                // namespaces must be at least as long as prefixes.
                                int lastIndex = prefixes.Length - 1;
                                for (int i = 0; i <= lastIndex; i++)
                                {
                                    string inScopePrefix = prefixes[i];
                                    global::System.Xml.Linq.XNamespace inScopeNamespace = namespaces[i];
                                    if (prefix.Equals(inScopePrefix))
                                    {
                                        // XNamespace instances are atomized, so == here amounts to
                                        // comparing namespace names.
                                        if (xNamespace == inScopeNamespace)
                                            xAttribute.Remove();
                                        // The first matching prefix decides. If its namespace
                                        // differs, the declaration stays on the element and is not
                                        // collected.
                                        xAttribute = null;
                                        break;
                                    }
                                }
                            }

                            if (xAttribute != null)
                            {
                                if (attributes != null)
                                {
                                    int lastIndex = attributes.Count - 1;
                                    for (int i = 0; i <= lastIndex; i++)
                                    {
                                        global::System.Xml.Linq.XAttribute current = attributes[i];
                                        string currentPrefix = current.Name.LocalName;
                                        global::System.Xml.Linq.XNamespace currentNamespace = current.Annotation<global::System.Xml.Linq.XNamespace>();
                                        // List entries without a namespace annotation are skipped
                                        // even when their local name matches.
                                        if ((object)currentNamespace != null && prefix.Equals(currentPrefix))
                                        {
                                            // Same rule as the in-scope check: remove only on an
                                            // equal namespace, and stop searching once the prefix
                                            // has matched.
                                            if (xNamespace == currentNamespace)
                                                xAttribute.Remove();
                                            xAttribute = null;
                                            break;
                                        }
                                    }
                                }

                                if (xAttribute != null)
                                {
                                    // The declaration is detached from this element and appended
                                    // to the shared list. Later elements processed with the same
                                    // list then drop identical declarations.
                                    xAttribute.Remove();
                                    attributes.Add(xAttribute);
                                }
                            }
                        }
                    }

                    xAttribute = nextAttribute;
                }
            }

            return element;
        }

        /// <summary>
        /// Holds the three arguments of RemoveNamedAttributes so each later call needs only the
        /// item. The readonly fields keep references, so the same attribute list is shared and
        /// grows as elements are processed.
        /// </summary>
        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        private sealed class ContentProcessor
        {
            private readonly string[] prefixes;

            private readonly global::System.Xml.Linq.XNamespace[] namespaces;

            private readonly global::System.Collections.Generic.List<global::System.Xml.Linq.XAttribute> attributes;

            [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
            internal ContentProcessor(string[] prefixes, global::System.Xml.Linq.XNamespace[] namespaces, global::System.Collections.Generic.List<global::System.Xml.Linq.XAttribute> attributes)
            {
                this.prefixes = prefixes;
                this.namespaces = namespaces;
                this.attributes = attributes;
            }

            /// <summary>
            /// Delegates straight to RemoveNamedAttributes with the captured state.
            /// </summary>
            [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
            internal global::System.Xml.Linq.XElement ProcessElement(global::System.Xml.Linq.XElement element) => global::App.Xml.XmlExtensions.RemoveNamedAttributes(prefixes, namespaces, attributes, element);

            [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
            internal object ProcessNode(object node)
            {
                object result = default(object);
                while (true)
                {
                    global::System.Xml.Linq.XElement xElement = node as global::System.Xml.Linq.XElement;
                    if (xElement != null)
                    {
                        result = global::App.Xml.XmlExtensions.RemoveNamedAttributes(prefixes, namespaces, attributes, xElement);
                        break;
                    }

                    result = node;
                    break;
                }

                return result;
            }
        }
    }
}
