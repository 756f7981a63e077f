using System.Linq;

namespace App.Xml
{
    internal sealed partial class XmlExtensions
    {
        /// <summary>
        /// Runs each item of a sequence through ContentProcessor.ProcessNode, so elements in the
        /// sequence have their namespace declarations hoisted and other items pass unchanged.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        public static global::System.Collections.Generic.IEnumerable<object> ProcessSequence(string[] prefixes, global::System.Xml.Linq.XNamespace[] namespaces, global::System.Collections.Generic.List<global::System.Xml.Linq.XAttribute> attributes, global::System.Collections.IEnumerable source)
        {
            return source.Cast<object>().Select(new ContentProcessor(prefixes, namespaces, attributes).ProcessNode);
        }
    }
}
