using System;
using System.IO;

namespace FENRIZA.Imaging
{
    /// <summary>
    /// A generic interface for image factories
    /// </summary>
    public interface IImageFactory<T> : IDisposable 
    {
        /// <summary>
        /// The result of this implementation of IImageFactory
        /// </summary>
        T ImageResult { get; }
        /// <summary>
        /// To append a file onto this images result
        /// </summary>
        /// <param name="fileName"></param>
        void AppendFromFile(string fileName);
        /// <summary>
        /// To append a byte array onto this images result
        /// </summary>
        /// <param name="image"></param>
        /// <param name="ext"></param>
        /// <param name="numOfPages"></param>
        void AppendFromByteArray(byte[] image, string ext, int? numOfPages = null);
        /// <summary>
        /// To append a file stream onto this images result
        /// </summary>
        /// <param name="image"></param>
        /// <param name="ext"></param>
        /// <param name="numOfPages"></param>
        void AppendFromStream(Stream image, string ext, int? numOfPages = null);
    }
}
