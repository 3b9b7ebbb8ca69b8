using System;

namespace WPSMaker.Util
{
    /// <summary>
    /// A document that does not fit the configuration, e.g. a parameter whose metadata is unknown.
    /// </summary>
    public class InvalidWpsDocumentException : Exception
    {
        public InvalidWpsDocumentException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// A document written by a newer version than this program reads.
    /// </summary>
    public class IncompatibleWpsDocumentVersionException : Exception
    {
        public IncompatibleWpsDocumentVersionException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    /// A damaged configuration (metadata) file.
    /// </summary>
    public class MetadataException : Exception
    {
        public MetadataException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// A file that could not be written; the user has already been told.
    /// </summary>
    public class FileException : Exception
    {
    }
}
