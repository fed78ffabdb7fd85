using System.IO;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    /// <summary>
	///     Enumeración de los tipos de serialización soportadas.
	/// </summary>
	enum SerializeFormat
    {
        XML,
        SOAP,
        Binary
    }

    /// <summary>
    /// Contract for the helpers that write and read objects; an implementation may throw for
    /// formats it does not support.
    /// </summary>
    interface ISerializer
    {
        /// <summary>
        ///     Serializa un objeto en un fichero usado el formato de serialización indicado.
        /// </summary>
        void Serialize<T>(string fileName, T obj, SerializeFormat format);

        /// <summary>
        ///     Deserializa la información contenida en un objeto, usado el formato de serialización indicado.
        /// </summary>
        T DeSerialize<T>(string fileName, SerializeFormat format);

        /// <summary>
        ///     Serializa un objeto en un fichero usado serialización tipo XML.
        /// </summary>
        void XMLSerialize<T>(string fileName, T obj);

        /// <summary>
        ///     Deserializa la información contenida en un objeto, serializado mediante serialización tipo XML.
        /// </summary>
        T XMLDeSerialize<T>(string fileName);

        /// <summary>
        ///     Devuelve lacorrespondente a la serialización en formato XML del objeto indicado.
        /// </summary>
        System.IO.MemoryStream XMLSerializeToStream<T>(T obj);

        /// <summary>
        ///     Devuelve el array de bytes correspondente a la serialización en formato XML del objeto indicado.
        /// </summary>
        byte[] XMLSerializeToByteArray<T>(T obj);

        /// <summary>
        ///     Deserializa la información contenida en un array de bytes, serializado mediante serialización tipo XML.
        /// </summary>
        T XMLDeSerializeFromBytes<T>(byte[] Data);
        
        /// <summary>
        ///     Serializa un objeto en un fichero usado serialización tipo Binary.
        /// </summary>
        void BinarySerialize(string fileName, object obj);

        /// <summary>
        ///     Devuelve lacorrespondente a la serialización tipo Binary del objeto indicado.
        /// </summary>
        System.IO.MemoryStream BinarySerializeToStream(object obj);

        /// <summary>
        ///     Devuelve el array de bytes correspondente a la serialización tipo Binary del objeto indicado.
        /// </summary>
        byte[] BinarySerializeToByteArray(object obj);

        /// <summary>
        ///     Deserializa la información contenida en un objeto, serializado mediante serialización tipo Binary.
        /// </summary>
        T BinaryDeserialize<T>(string fileName);

        /// <summary>
        ///     Deserializa la información contenida en un array de bytes, serializado mediante serialización tipo Binary.
        /// </summary>
        T BinaryDeserializeFromByteArray<T>(byte[] data);
        /// <summary>
        /// Deserializes binary data read from the stream's current position, leaving the stream
        /// open for the caller.
        /// </summary>
        T BinaryDeserializeFromStream<T>(System.IO.Stream fs);
    }
}
