/*
 * Converts objects to and from bytes in two formats: XmlSerializer over memory streams, and
 * BinaryFormatter. The file variants only write or read the whole byte array that the in-memory
 * methods build or consume. Each call builds a new serializer, and deserialization casts the
 * result to T.
 */
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml.Serialization;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    public interface ISerializer
    {
        T XMLDeSerializeFromBytes<T>(byte[] Data);
        byte[] XMLSerializeToByteArray<T>(T obj);
        void BinarySerialize(string fileName, object obj);
        T BinaryDeserialize<T>(string fileName);
        byte[] BinarySerializeToByteArray(object obj);
        T BinaryDeserializeFromByteArray<T>(byte[] data);
    }

    public class Serializer : ISerializer
    {
        public T XMLDeSerializeFromBytes<T>(byte[] Data)
        {
            // XmlSerializer reports malformed or unexpected content as InvalidOperationException.
            using (MemoryStream ms = new MemoryStream(Data))
                return (T)new XmlSerializer(typeof(T)).Deserialize(ms);
        }

        public byte[] XMLSerializeToByteArray<T>(T obj)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                new XmlSerializer(typeof(T)).Serialize(ms, obj);
                // ToArray returns only the bytes written, not the stream's whole internal buffer.
                return ms.ToArray();
            }
        }

        public void BinarySerialize(string fileName, object obj)
        {
            // WriteAllBytes creates the file or overwrites an existing one.
            File.WriteAllBytes(fileName, BinarySerializeToByteArray(obj));
        }

        public T BinaryDeserialize<T>(string fileName)
        {
            return BinaryDeserializeFromByteArray<T>(File.ReadAllBytes(fileName));
        }

        public byte[] BinarySerializeToByteArray(object obj)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                new BinaryFormatter().Serialize(ms, obj);
                return ms.ToArray();
            }
        }

        public T BinaryDeserializeFromByteArray<T>(byte[] data)
        {
            // The cast throws InvalidCastException if the payload holds an object of a different
            // type than T.
            using (MemoryStream ms = new MemoryStream(data))
                return (T)new BinaryFormatter().Deserialize(ms);
        }
    }
}
