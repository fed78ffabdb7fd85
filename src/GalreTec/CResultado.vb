' Builds a read-only record of one document from up to two XML nodes, and pairs it with a table of
' numbered status messages. The Friend constructor copies the issuer NIF, the number and the date
' from the document node and a NIF from the header node, then sets bResultadoObtenido only if
' every read succeeded. The two CasoExcepcion overloads convert between message text and numeric
' codes. Code 500 stands for any text not in the table. That text is kept in m_UltimaExcepcion
' until UltimaExcepcion is read once.
Imports System.Xml

Public Class CResultado
    'Private Variables del Resultado Obtenido
    Private m_NumeroDocumento As String
    Private m_Proveedor As String
    Private m_CExplotacion As String
    Private m_TipoDocumento As String
    Private m_Direccion As String
    Private m_Periodo As String
    Private m_sCerrado As String
    Private m_indx As String
    Private m_fcerrada As Boolean
    Private m_Fecha As String
    Private m_Verificada As Boolean
    Private m_CentroAdministrativo As String

    'Propiedades del Resultado Obtenido
    Public ReadOnly Property NumeroDocumento As String
        Get
            Return m_NumeroDocumento
        End Get
    End Property
    Public ReadOnly Property Proveedor As String
        Get
            Return m_Proveedor
        End Get
    End Property
    Public ReadOnly Property CuentaExplotacion As String
        Get
            Return m_CExplotacion
        End Get
    End Property
    Public ReadOnly Property TipoDocumento As String
        Get
            Return m_TipoDocumento
        End Get
    End Property
    Public ReadOnly Property RutaArchivo As String
        Get
            Return m_Direccion
        End Get
    End Property
    Public ReadOnly Property Periodo As String
        Get
            Return m_Periodo
        End Get
    End Property
    Friend ReadOnly Property sCerrado As String
        Get
            Return m_sCerrado
        End Get
    End Property
    Private ReadOnly Property indx As String
        Get
            Return m_indx
        End Get
    End Property
    Public ReadOnly Property FacturaCerrada As Boolean
        Get
            Return m_fcerrada
        End Get
    End Property
    Public ReadOnly Property Fecha As String
        Get
            Return m_Fecha
        End Get
    End Property
    Public ReadOnly Property Verificada As Boolean
        Get
            Return m_Verificada
        End Get
    End Property
    Public ReadOnly Property CentroAdministrativo As String
        Get
            Return m_CentroAdministrativo
        End Get
    End Property
    ''' <summary>
    ''' The Finally clears the stored text after the value is taken, so a second read returns an
    ''' empty string until CasoExcepcion(String) stores new unknown text.
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion As String
        Get
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Code 500 returns and clears the last unknown message; any other code indexes Excepciones
    ''' directly, so only 0 to 10 are valid and other codes throw IndexOutOfRangeException.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String
        If Codigo = 500 Then
            Return UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function
    ''' <summary>
    ''' Matching is exact and case-sensitive: the text of entry 9 returns 9, null or empty text
    ''' returns 0 (success), and text not found is stored and returns 500.
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
        If String.IsNullOrEmpty(strExcepcion) Then
            Return 0
        End If

        Dim nIdx As Integer = Array.IndexOf(Of String)(Excepciones, strExcepcion)
        If nIdx > -1 Then
            Return nIdx
        Else
            m_UltimaExcepcion = strExcepcion
            Return 500
        End If
    End Function

    Friend bHaModificado As Boolean
    Friend bResultadoObtenido As Boolean

    Private m_UltimaExcepcion As String

    ''' <summary>
    ''' A message's position is its code, from 0 for success to 10; inserting or reordering entries
    ''' changes the meaning of codes already handed out.
    ''' </summary>
    Private Excepciones As String() = {"Éxito", "Acción cancelada por el usuario", _
                                       "El documento que intenta eliminar, está siendo usado por otro usuario", _
                                       "No se puede eliminar una documento de un período tributario cerrado", _
                                       "El archivo indice ha sido eliminado", _
                                       "La factura que intenta modificar está firmada dentro de un período cerrado", _
                                       "No se han introducido los datos necesarios para la modificación de la factura", _
                                       "Ya existe el número de documento en la base de DigiFactIn", _
                                       "El Resultado aún no se ha cargado", _
                                       "El documento a cargar no existe", _
                                       "No se ha podido modificar la factura"}

    ''' <summary>
    ''' Any exception is swallowed, for example when a missing EMISOR makes the NIF lookup hit
    ''' Nothing; fields already set stay filled and bResultadoObtenido stays False.
    ''' </summary>
    Friend Sub New(ByVal nodFactura As XmlNode, ByVal nodCabecera As XmlNode, Optional ByVal tipoDocumento As String = Nothing)

        Try
            If Not IsNothing(nodFactura) Then
                m_Proveedor = nodFactura("EMISOR")("NIF").InnerText()
                m_NumeroDocumento = nodFactura("NUMEROFACTURA").InnerText()
                m_Fecha = nodFactura("FECHA").InnerText()

                If IsNothing(nodFactura("REGISTROSIVA")) Then
                    m_Verificada = False
                End If
            End If

            If Not IsNothing(nodCabecera) Then
                m_CExplotacion = nodCabecera("NIF").InnerText()
                ' A header node alone marks the document as closed; without one, FacturaCerrada
                ' keeps its default of False.
                m_fcerrada = True
            End If

            m_TipoDocumento = "Factura Certificada"

            If Not IsNothing(tipoDocumento) Then
                m_TipoDocumento = tipoDocumento
            End If

            ' This assignment decides Verificada: True when there is no document node or it has a
            ' REGISTROSIVA child, False only for a document node without one.
            m_Verificada = IsNothing(nodFactura) OrElse Not IsNothing(nodFactura("REGISTROSIVA"))
            bResultadoObtenido = True
        Catch ex As Exception

        End Try
    End Sub
End Class
