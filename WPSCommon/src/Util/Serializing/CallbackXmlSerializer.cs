/*
 * An XmlSerializer that, after each deserialization, checks whether the resulting object
 * implements IXmlDeserializationCallback. If it does, the serializer calls OnXmlDeserialization
 * with itself, so the object can finish its setup once all members are filled. The public
 * Deserialize overloads hide the base ones with new, so they run only when the variable's static
 * type is CallbackXmlSerializer. Through an XmlSerializer reference the base methods run and no
 * callback is made.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace WPSCommon.Util.Serializing
{
    public class CallbackXmlSerializer : XmlSerializer
    {

        /// <summary>
        /// Each constructor only forwards to the matching XmlSerializer constructor; the class adds
        /// no state of its own.
        /// </summary>
        public CallbackXmlSerializer(Type type) : base(type) { }

        public CallbackXmlSerializer(XmlTypeMapping xmlTypeMapping) : base(xmlTypeMapping) { }

        public CallbackXmlSerializer(Type type, string defaultNamespace) : base(type, defaultNamespace) { }

        public CallbackXmlSerializer(Type type, Type[] extraTypes) : base(type, extraTypes) { }

        public CallbackXmlSerializer(Type type, XmlAttributeOverrides overrides) : base(type, overrides) { }

        public CallbackXmlSerializer(Type type, XmlRootAttribute root) : base(type, root) { }

        public CallbackXmlSerializer(Type type, XmlAttributeOverrides overrides, Type[] extraTypes, XmlRootAttribute root, string defaultNamespace) : base(type, overrides, extraTypes, root, defaultNamespace) { }

        public CallbackXmlSerializer(Type type, XmlAttributeOverrides overrides, Type[] extraTypes, XmlRootAttribute root, string defaultNamespace, string location) : base(type, overrides, extraTypes, root, defaultNamespace, location) { }

        /// <summary>
        /// Sends the protected reader-based path through the same notification step as the public
        /// overloads.
        /// </summary>
        protected override object Deserialize(XmlSerializationReader reader)
        {
            return NotifyDeserialized(base.Deserialize(reader));
        }

        public new object Deserialize(Stream stream) { return NotifyDeserialized(base.Deserialize(stream)); }

        public new object Deserialize(TextReader textReader) { return NotifyDeserialized(base.Deserialize(textReader)); }

        public new object Deserialize(XmlReader xmlReader) { return NotifyDeserialized(base.Deserialize(xmlReader)); }

        public new object Deserialize(XmlReader xmlReader, string encodingStyle) { return NotifyDeserialized(base.Deserialize(xmlReader, encodingStyle)); }

        public new object Deserialize(XmlReader xmlReader, XmlDeserializationEvents events) { return NotifyDeserialized(base.Deserialize(xmlReader, events)); }

        public new object Deserialize(XmlReader xmlReader, string encodingStyle, XmlDeserializationEvents events) { return NotifyDeserialized(base.Deserialize(xmlReader, encodingStyle, events)); }

        /// <summary>
        /// Objects that do not implement the interface, including null, are returned unchanged.
        /// </summary>
        private object NotifyDeserialized(object o)
        {
            IXmlDeserializationCallback callback = o as IXmlDeserializationCallback;
            if (callback != null)
                callback.OnXmlDeserialization(this);
            return o;
        }
    }
}
