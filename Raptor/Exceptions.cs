using System;

namespace Raptor
{
    /// <summary>The file holds a graph type the viewer does not plot.</summary>
    public class UnsupportedGraphException : Exception
    {
        public string FileName { get; }

        public UnsupportedGraphException(string file, string message) : base(message)
        {
            FileName = file;
        }
    }

    /// <summary>The file's checksum does not match its content.</summary>
    public class ChecksumValidationException : Exception
    {
        public string FileName { get; }
        public string Content { get; }

        public ChecksumValidationException(string file, string content, string message) : base(message)
        {
            FileName = file;
            Content = content;
        }
    }
}
