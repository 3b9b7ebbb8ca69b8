namespace WPSCommon.Util
{
    using System.IO;
    using System.Runtime.Serialization.Formatters.Binary;
    using System.Windows.Controls;
    using System.Xml.Serialization;

    /// <summary>
    /// Class serializes and deserializes an object.
    /// </summary>
    public class Serializing
    {
        /// <summary>
        /// Xml serialize an object.
        /// </summary>
        /// <typeparam name="T">type of objecte</typeparam>
        /// <param name="filename">filename</param>
        /// <param name="obj">object</param>
        public static void XmlSerialize<T>(string filename, T obj)
        {
            using (TextWriter writer = new StreamWriter(filename))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(T));
                serializer.Serialize(writer, obj);
            }
        }

        /// <summary>
        /// Xml deserialize an object.
        /// </summary>
        /// <typeparam name="T">type of object</typeparam>
        /// <param name="filename">filename</param>
        /// <returns>object</returns>
        public static T XmlDesearialize<T>(string filename)
        {
            using (FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(T));
                return (T)serializer.Deserialize(fs);
            }
        }

        /// <summary>
        /// Binary serialize an object.
        /// </summary>
        /// <typeparam name="T">type of objecte</typeparam>
        /// <param name="filepath">filepath</param>
        /// <param name="obj">object</param>
        public static void BinSerialize<T>(string filepath, T obj)
        {
            using (FileStream fs = new FileStream(filepath, FileMode.Create, FileAccess.Write))
            {
                BinaryFormatter binaryFormatter = new BinaryFormatter();
                binaryFormatter.Serialize(fs, obj);
            }
        }

        /// <summary>
        /// Binary deserialize an object.
        /// </summary>
        /// <typeparam name="T">type of object</typeparam>
        /// <param name="filepath">filepath</param>
        /// <returns>object</returns>
        public static T BinDeserialize<T>(string filepath)
        {
            using (FileStream fs = new FileStream(filepath, FileMode.Open, FileAccess.Read))
            {
                var binaryFormatter = new BinaryFormatter();
                return (T)binaryFormatter.Deserialize(fs);
            }
        }
    }
}
