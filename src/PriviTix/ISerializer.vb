Imports System.IO

#Region "Interfaz Iserializer publica"
''' <summary>
''' Friend contract. Serialize and DeSerialize pick the format per call; the other members are fixed
''' to XML or binary.
''' </summary>
Friend Interface ISerializer
    ''' <summary>
    ''' The same SerializeFormat must be used to read the file back, because each format writes a
    ''' different layout.
    ''' </summary>
    Sub Serialize(Of T)(ByVal fileName As String, ByVal obj As T, ByVal format As SerializeFormat)
    Function DeSerialize(Of T)(ByVal fileName As String, ByVal format As SerializeFormat) As T
 
    ''' <summary>
    ''' Permite serializar o reconstruir el contenido de una clase a un archivo que sigue estrictamente las normas de la XML especificación.
    ''' </summary>
    ''' <typeparam name="T">Cualquier clase, Serializable o no</typeparam>
    ''' <param name="fileName">El archivo de disco donde se va a guardar o de donde se va a reconstruir la clase</param>
    ''' <param name="obj">La variable que contiene el objeto a serializar o el objeto deserializado</param>
    ''' <remarks></remarks>
    Sub XMLSerialize(Of T)(ByVal fileName As String, ByVal obj As T)
    ''' <summary>
    ''' T must be the type that was written to the file, or reading it back fails.
    ''' </summary>
    Function XMLDeSerialize(Of T)(ByVal fileName As String) As T

    ''' <summary>
    ''' Serializa la clase en formato XML sobre un flujo en memoria.
    ''' </summary>
    ''' <typeparam name="T">Cualquier clase, Serializable o no.</typeparam>
    ''' <param name="obj">La variable que se desea serializar.</param>
    ''' <remarks></remarks>
    Function XMLSerializeToStream(Of T)(ByVal obj As T) As MemoryStream

    ''' <summary>
    ''' Serializa la clase que se recibe en formato XML a un array de bytes.
    ''' </summary>
    ''' <param name="obj">La variable que se desea serializar.</param>
    ''' <returns>El array de bytes que contiene la imagen de la variable serializada.</returns>
    ''' <remarks></remarks>
    Function XMLSerializeToByteArray(Of T)(ByVal obj As T) As Byte()

    ''' <summary>
    ''' Deserializa una variable que contiene la imagen de un objeto en XML.
    ''' </summary>
    ''' <param name="Data">Array de bytes que contiene el objeto serializado en XML.</param>
    ''' <returns>El objeto deserializado del L Array de bytes</returns>
    ''' <remarks></remarks>
    Function XMLDeSerializeFromBytes(Of T)(ByVal Data As Byte()) As T

    ''' <summary>
    ''' The binary writers take Object because no type argument is needed to write. The type is
    ''' supplied as T when reading.
    ''' </summary>
    Sub BinarySerialize(ByVal fileName As String, ByVal obj As Object)
    Function BinarySerializeToStream(ByVal obj As Object) As MemoryStream
    Function BinarySerializeToByteArray(ByVal obj As Object) As Byte()
    ''' <summary>
    ''' T must be the stored object's type or a type it can be cast to.
    ''' </summary>
    Function BinaryDeserialize(Of T)(ByVal fileName As String) As T

    ''' <summary>
    ''' Deserializa una variable que contiene la imagen de una clase serializada en binario o SOAP.
    ''' </summary>
    ''' <typeparam name="T">Cualquier clase, Serializable o no.</typeparam>
    ''' <param name="data">Un Array de bytes</param>
    ''' <returns>la clase deserializada cuyo contenido se ha recibido como un Array de bytes</returns>
    ''' <remarks></remarks>
    Function BinaryDeserializeFromByteArray(Of T)(ByVal data As Byte()) As T

    Function BinaryDeserializeFromStream(Of T)(ByVal fs As Stream) As T
End Interface
#End Region
