/*
 * Implements ISerializer: it writes objects to files, streams or byte arrays as XML through
 * XmlSerializer, or in binary through BinaryFormatter, and reads them back. The format-switching
 * Serialize and DeSerialize route to the XML or binary methods and reject SOAP with
 * NotSupportedException. Every binary read installs TiposPropiosBinder, which decides which types
 * the formatter may create. Files are opened per call, and no state is kept between calls.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;


namespace Lorvivex.DigiFactIn.HotFolder.Config.Utilidades
{
    internal class Serializer : ISerializer
    {
        public Serializer()
        {
        }

        public void Serialize<T>(string fileName, T obj, SerializeFormat format)
        {
            switch (format)
            {
                case SerializeFormat.XML:
                    XMLSerialize<T>(fileName, obj);
                    break;
                case SerializeFormat.SOAP:
                    throw new NotSupportedException();
                case SerializeFormat.Binary:
                    BinarySerialize(fileName, obj);
                    break;
                // Any other format value writes nothing and raises no error; DeSerialize likewise
                // returns default(T) for such a value.
                default:
                    break;
            }
        }

        public T DeSerialize<T>(string fileName, SerializeFormat format)
        {
            T result = default(T);
            switch (format)
            {
                case SerializeFormat.XML:
                    result = XMLDeSerialize<T>(fileName);
                    break;
                case SerializeFormat.SOAP:
                    throw new NotSupportedException();
                case SerializeFormat.Binary:
                    result = BinaryDeserialize<T>(fileName);
                    break;
            }
            return result;
        }

        public void XMLSerialize<T>(string fileName, T obj)
        {
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer((typeof(T)));
            // StreamWriter creates or truncates the file, so an existing configuration is replaced
            // entirely; a missing directory throws.
            using (System.IO.StreamWriter strmWriter = new System.IO.StreamWriter(fileName))
                xmlSerializer.Serialize(strmWriter, obj);
        }

        public T XMLDeSerialize<T>(string fileName)
        {
            T result;
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer((typeof(T)));
            using (System.IO.StreamReader strmReader = new System.IO.StreamReader(fileName))
                result = (T)xmlSerializer.Deserialize(strmReader);
            return result;
        }

        public System.IO.MemoryStream XMLSerializeToStream<T>(T obj)
        {
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer((typeof(T)));
            System.IO.MemoryStream myMemoryStream = new System.IO.MemoryStream();
            // The stream is returned with its position at the end, so a caller must set Position
            // to 0 before reading it. ToArray in XMLSerializeToByteArray ignores the position.
            xmlSerializer.Serialize(myMemoryStream, obj);
            return myMemoryStream;
        }

        public byte[] XMLSerializeToByteArray<T>(T obj)
        {
            return XMLSerializeToStream(obj).ToArray();
        }

        public T XMLDeSerializeFromBytes<T>(byte[] Data)
        {
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer((typeof(T)));
            // The stream wraps the caller's array without copying it and is closed after
            // deserializing.
            System.IO.MemoryStream myMemoryStream = new System.IO.MemoryStream(Data);
            T result = (T)xmlSerializer.Deserialize(myMemoryStream);
            myMemoryStream.Close();
            return result;
        }

        public void BinarySerialize(string fileName, object obj)
        {
            // FileMode.Create overwrites an existing file of the same name.
            System.IO.FileStream fs = new System.IO.FileStream(fileName, System.IO.FileMode.Create);
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            formatter.Serialize(fs, obj);
            fs.Close();
        }

        public System.IO.MemoryStream BinarySerializeToStream(object obj)
        {
            System.IO.MemoryStream Stream = new System.IO.MemoryStream();
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            formatter.Serialize(Stream, obj);
            // As with the XML stream, the position is left at the end.
            return Stream;
        }

        public byte[] BinarySerializeToByteArray(object obj)
        {
            return BinarySerializeToStream(obj).ToArray();
        }

        public T BinaryDeserialize<T>(string fileName)
        {
            System.IO.FileStream fs = new System.IO.FileStream(fileName, System.IO.FileMode.Open);
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            // Without this binder, the formatter would create whatever type the file names. With
            // it, a type outside the allowed set stops deserialization with a
            // SerializationException.
            formatter.Binder = new TiposPropiosBinder();
            // The cast to T throws InvalidCastException when the root object is of a different
            // allowed type.
            T result = (T)formatter.Deserialize(fs);
            fs.Close();
            return result;
        }

        public T BinaryDeserializeFromByteArray<T>(byte[] data)
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            formatter.Binder = new TiposPropiosBinder();
            System.IO.MemoryStream Stream = new System.IO.MemoryStream(data);
            T result = (T)formatter.Deserialize(Stream);
            Stream.Close();
            return result;
        }

        public T BinaryDeserializeFromStream<T>(System.IO.Stream fs)
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            formatter.Binder = new TiposPropiosBinder();
            // The caller's stream is read from its current position and left open.
            return Conversions.ToGenericParameter<T>(formatter.Deserialize(fs));
        }

        /// <summary>
        /// Lets the binary reader build only this assembly's own types, with the strings,
        /// primitives, lists and arrays their fields hold; any other type in the data throws.
        /// </summary>
        private sealed class TiposPropiosBinder : System.Runtime.Serialization.SerializationBinder
        {
            /// <summary>
            /// The assembly must be this one or the one that defines string; any other assembly
            /// gives null before Type.GetType is tried. A type that cannot be found, or that fails
            /// EsPropio, throws.
            /// </summary>
            public override Type BindToType(string assemblyName, string typeName)
            {
                string nombre = new System.Reflection.AssemblyName(assemblyName).Name;
                Type tipo = nombre == typeof(Serializer).Assembly.GetName().Name || nombre == typeof(string).Assembly.GetName().Name ? Type.GetType(typeName + ", " + assemblyName) : null;
                if (tipo == null || !EsPropio(tipo))
                    throw new System.Runtime.Serialization.SerializationException("Tipo no permitido: " + typeName);
                return tipo;
            }

            /// <summary>
            /// Arrays are judged by their element type, and generic types are accepted only as
            /// List&lt;T&gt; with allowed arguments. For example, List&lt;Dispositivo&gt; and
            /// string[] pass, while Dictionary&lt;string,int&gt; and DateTime fail, since DateTime
            /// is neither primitive nor defined in this assembly.
            /// </summary>
            private static bool EsPropio(Type tipo)
            {
                if (tipo.IsArray)
                    return EsPropio(tipo.GetElementType());
                if (tipo.IsGenericType)
                    return tipo.GetGenericTypeDefinition() == typeof(System.Collections.Generic.List<>) && Array.TrueForAll(tipo.GetGenericArguments(), EsPropio);
                return tipo.Assembly == typeof(Serializer).Assembly || tipo.IsPrimitive || tipo == typeof(string);
            }
        }
    }
}
