/*
 * Static helpers that save an object of type T to a file and load it back, in binary format or in
 * XML. The XML loader uses CallbackXmlSerializer, so loaded objects that implement
 * IXmlDeserializationCallback get their callback. Saving uses a plain XmlSerializer.
 */
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml;
using System.Xml.Serialization;

namespace WPSCommon.Util.Serializing
{
    public class Serializing
    {
        /**
         * Allows serializing and deserializing with the binary formatter
         * 
         */

        public static T BinDeserialize<T> ( string filepath )
        {
            // FileMode.Open requires the file to exist, and the cast to T fails if the stored
            // object has another type.
            using ( FileStream stream = new FileStream ( filepath, FileMode.Open, FileAccess.Read ) )
            {
                BinaryFormatter bin = new BinaryFormatter ();
                return ( T ) bin.Deserialize ( stream );
            }
        }

        /**
          * Allows serializing and deserializing with the binary formatter
          * 
          */

        public static void BinSerialize<T> ( string filepath, T obj )
        {
            // FileMode.Create replaces any existing file, so a failure while writing can leave it
            // truncated.
            using ( FileStream stream = new FileStream ( filepath, FileMode.Create, FileAccess.Write ) )
            {
                var bin = new BinaryFormatter ();
                bin.Serialize ( stream, obj );
            }
        }

        /**
         * Allows serializing and deserializing with the xml formatter
         * 
         */

        public static T XmlDesearialize<T> ( string filename )
        {
            using ( FileStream stream = new FileStream ( filename, FileMode.Open, FileAccess.Read ) )
            {
                var xml = new CallbackXmlSerializer ( typeof ( T ) );
                // Any DTD is skipped and no XmlResolver is set, so external references in the file
                // are not loaded.
                var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null };
                using ( var reader = XmlReader.Create ( stream, settings ) )
                {
                    // Goes through the XmlReader overload hidden in CallbackXmlSerializer, which
                    // runs the post-load callback.
                    return ( T ) xml.Deserialize ( reader );
                }
            }
        }

        /**
        * Allows serializing and deserializing with the xml formatter
        * 
        */
        public static void XmlSerialize<T> ( string filename, T obj )
        {
            // StreamWriter overwrites an existing file with new UTF-8 text.
            using ( TextWriter stream = new StreamWriter ( filename ) )
            {
                var xml = new XmlSerializer ( typeof ( T ) );
                xml.Serialize ( stream, obj );
            }
        }
    }
}
