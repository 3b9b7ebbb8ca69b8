namespace WPSCommon.Util.Serializing
{
    /// <summary>
    /// Implemented by objects that finish their set-up after CallbackXmlSerializer has read them.
    /// </summary>
    public interface IXmlDeserializationCallback
    {
        void OnXmlDeserialization(object sender);
    }
}
