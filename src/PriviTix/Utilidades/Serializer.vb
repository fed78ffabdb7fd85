' Reads and writes objects to files, streams and byte arrays with either XmlSerializer or
' BinaryFormatter. Serialize and DeSerialize pick a method by SerializeFormat, and callers may
' also use the specific methods directly. Every binary read path installs TiposPropiosBinder,
' which decides which types may be built from the data before BinaryFormatter creates them.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

Namespace Utilidades
Friend Class Serializer
    Implements ISerializer

    ' Serializa un objeto a un archivo
    Public Sub Serialize(Of T)(ByVal fileName As String, ByVal obj As T, ByVal format As SerializeFormat) Implements ISerializer.Serialize
        Select Case format
            Case SerializeFormat.XML
                XMLSerialize(Of T)(fileName, obj)
            Case SerializeFormat.SOAP
                Throw New NotImplementedException
            Case SerializeFormat.Binary
                BinarySerialize(fileName, obj)
        End Select
    End Sub

    ''' <summary>
    ''' For a value that no Case matches, the function ends without a Return and so gives Nothing,
    ''' the default of T.
    ''' </summary>
    Public Function DeSerialize(Of T)(ByVal fileName As String, ByVal format As SerializeFormat) As T Implements ISerializer.DeSerialize
        Select Case format
            Case SerializeFormat.XML
                Return XMLDeSerialize(Of T)(fileName)
            Case SerializeFormat.SOAP
                Throw New NotImplementedException
            Case SerializeFormat.Binary
                Return BinaryDeserialize(Of T)(fileName)
        End Select

    End Function

#Region "XML Serialization"

    ''' <summary>
    ''' StreamWriter creates or overwrites the file, and Using closes it even when serializing
    ''' throws.
    ''' </summary>
    Public Sub XMLSerialize(Of T)(ByVal fileName As String, ByVal obj As T) Implements ISerializer.XMLSerialize
        Dim serializer As New XmlSerializer(GetType(T))

        Using sw As New StreamWriter(fileName)
            serializer.Serialize(sw, obj)
        End Using

    End Sub

    Public Function XMLDeSerialize(Of T)(ByVal fileName As String) As T Implements ISerializer.XMLDeSerialize
        Dim ser As New XmlSerializer(GetType(T))

        Using sr As New StreamReader(fileName)
            Return CType(ser.Deserialize(sr), T)
        End Using

    End Function

    ''' <summary>
    ''' The stream is returned open and positioned at its end; a caller that reads it must set
    ''' Position to 0 first, while ToArray ignores the position.
    ''' </summary>
    Public Function XMLSerializeToStream(Of T)(ByVal obj As T) As MemoryStream Implements ISerializer.XMLSerializeToStream
        Dim serializer As New XmlSerializer(GetType(T))
        Dim stream As New MemoryStream

        serializer.Serialize(stream, obj)

        Return stream
    End Function

    Public Function XMLSerializeToByteArray(Of T)(ByVal obj As T) As Byte() Implements ISerializer.XMLSerializeToByteArray

        Return XMLSerializeToStream(Of T)(obj).ToArray
    End Function

    Public Function XMLDeSerializeFromBytes(Of T)(ByVal Data As Byte()) As T Implements ISerializer.XMLDeSerializeFromBytes

        Dim serializer As New XmlSerializer(GetType(T))
        Dim mstream As New MemoryStream(Data)
        Dim ReturnedObj As Object = CType(serializer.Deserialize(mstream), T)
        mstream.Close()
        Return ReturnedObj
    End Function

#End Region

#Region "Binary Serialization"

    ''' <summary>
    ''' FileMode.Create truncates an existing file; Finally closes the stream whether or not writing
    ''' fails.
    ''' </summary>
    Public Sub BinarySerialize(ByVal fileName As String, ByVal obj As Object) Implements ISerializer.BinarySerialize
        Dim fs As Object = New FileStream(fileName, FileMode.Create)
        Dim bf As Object = New BinaryFormatter

        Try
            bf.Serialize(fs, obj)
        Finally
            fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' As in XMLSerializeToStream, the stream comes back open and positioned at its end.
    ''' </summary>
    Public Function BinarySerializeToStream(ByVal obj As Object) As MemoryStream Implements ISerializer.BinarySerializeToStream
        Dim ms As New MemoryStream
        Dim bf As Object = New BinaryFormatter

        bf.Serialize(ms, obj)
        Return ms
    End Function

    Public Function BinarySerializeToByteArray(ByVal obj As Object) As Byte() Implements ISerializer.BinarySerializeToByteArray
        Return BinarySerializeToStream(obj).ToArray
    End Function

    ''' <summary>
    ''' FileMode.Open throws if the file is missing; the binder runs before any object is built, so
    ''' a disallowed type stops the read with SerializationException.
    ''' </summary>
    Public Function BinaryDeserialize(Of T)(ByVal fileName As String) As T Implements ISerializer.BinaryDeserialize
        Dim fs As Object = New FileStream(fileName, FileMode.Open)
        Dim bf As Object = New BinaryFormatter
        Dim ret As Object
        bf.Binder = New TiposPropiosBinder()

        Try
            ret = CType(bf.Deserialize(fs), T)
        Finally
            fs.Close()
        End Try

        Return ret
    End Function

    Public Function BinaryDeserializeFromByteArray(Of T)(ByVal data As Byte()) As T Implements ISerializer.BinaryDeserializeFromByteArray

        Dim ms As Object
        Dim ret As Object
        Dim bf As Object

        bf = New BinaryFormatter
        bf.Binder = New TiposPropiosBinder()
        ms = New MemoryStream(data)
        ret = CType(bf.Deserialize(ms), T)

        ms.Close()

        Return ret
    End Function

    ''' <summary>
    ''' Reads from the caller's stream at its current position and leaves it open; the caller owns
    ''' and closes it.
    ''' </summary>
    Public Function BinaryDeserializeFromStream(Of T)(ByVal fs As Stream) As T Implements ISerializer.BinaryDeserializeFromStream

        Dim bf As Object = New BinaryFormatter
        bf.Binder = New TiposPropiosBinder()
        Return bf.Deserialize(fs)
    End Function

    ''' <summary>
    ''' Lets the binary reader build only this assembly's own types, with the strings, primitives,
    ''' lists and arrays their fields hold; any other type in the data throws.
    ''' </summary>
    Private NotInheritable Class TiposPropiosBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Only names from this assembly or the assembly that defines String are resolved at all;
        ''' anything else gives Nothing and is rejected. E.g. a System.Drawing Rectangle is refused
        ''' here, while System.Int32 resolves and then passes EsPropio.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim nombre As String = New System.Reflection.AssemblyName(assemblyName).Name
            Dim tipo As Type = If(nombre = GetType(Serializer).Assembly.GetName().Name OrElse nombre = GetType(String).Assembly.GetName().Name, Type.GetType(typeName & ", " & assemblyName), Nothing)
            If tipo Is Nothing OrElse Not EsPropio(tipo) Then
                Throw New System.Runtime.Serialization.SerializationException("Tipo no permitido: " & typeName)
            End If
            Return tipo
        End Function

        ''' <summary>
        ''' Arrays are judged by element type, and generics must be List(Of ...) with every argument
        ''' allowed; e.g. List(Of String) and Integer() pass, but Dictionary(Of String, Integer) and
        ''' DateTime, which is not primitive, fail.
        ''' </summary>
        Private Shared Function EsPropio(ByVal tipo As Type) As Boolean
            If tipo.IsArray Then Return EsPropio(tipo.GetElementType())
            If tipo.IsGenericType Then Return tipo.GetGenericTypeDefinition() Is GetType(List(Of )) AndAlso Array.TrueForAll(tipo.GetGenericArguments(), AddressOf EsPropio)
            Return tipo.Assembly Is GetType(Serializer).Assembly OrElse tipo.IsPrimitive OrElse tipo Is GetType(String)
        End Function
    End Class
#End Region

End Class
End Namespace
