''' <summary>
''' Con este enumerado se parametriza la serialización de clases, DataContainer...
''' </summary>
''' <remarks></remarks>
Friend Enum SerializeFormat
    ''' <summary>
    ''' Se serializa la clase en formato XML de Microsoft según la XML specification 1.0
    ''' </summary>
    ''' <remarks></remarks>
    XML
    ''' <summary>
    ''' Se serializa en formato Soap 1.1
    ''' </summary>
    ''' <remarks></remarks>
    SOAP
    ''' <summary>
    ''' Se serializa en formato binario según la clase formatter utilizada, binaryformatter o soapformatter.
    ''' </summary>
    ''' <remarks></remarks>
    Binary
End Enum
