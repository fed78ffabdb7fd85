'Tenemos que procesar los siguientes nombres de archivo que nos dice los datos del documento

'Quedan fuera de esta clase los posible caracteres del separador

'Fact_29032019.pdf
'Fact_CY7382739828917389-29032019.pdf
'Fact_CY7382739828917389-29032019-0001.pdf
'Fact_29032019-0001.pdf

'Fact_29032019_contador1.pdf
'Fact_CY7382739828917389-29032019_contador1.pdf
'Fact_CY7382739828917389-29032019-0001_contador1.pdf
'Fact_29032019-0001_contador.pdf

Public Class CanalHotFolderParametrosNombreArchivo


    ''' <summary>
    ''' Every string starts empty rather than Nothing, because ObtenerParametros tests them with
    ''' IsNullOrEmpty and calls Separador.ToLower, which would fail on Nothing when no separator
    ''' part was found.
    ''' </summary>
    Public Sub New()
        _TipoDocumento = String.Empty
        _Separador = String.Empty
        _FechaDoc = String.Empty
        _Contador = String.Empty
        _EniOrgano = String.Empty
        _EniTipoDocumental = String.Empty
        _AddColetillaPdfCertificado = False

    End Sub

    Private _TipoDocumento As String
    Private _Separador As String
    Private _FechaDoc As String
    Private _Contador As String
    Private _EniOrgano As String
    Private _EniTipoDocumental As String
    Private _AddColetillaPdfCertificado As Boolean


    Public Property TipoDocumento() As String
        Get
            Return _TipoDocumento
        End Get
        Set(ByVal Value As String)
            _TipoDocumento = Value
        End Set
    End Property

    Public Property Separador() As String
        Get
            Return _Separador
        End Get
        Set(ByVal Value As String)
            _Separador = Value
        End Set
    End Property
    Public Property FechaDoc() As String
        Get
            Return _FechaDoc
        End Get
        Set(ByVal Value As String)
            _FechaDoc = Value
        End Set
    End Property

    Public Property Contador() As String
        Get
            Return _Contador
        End Get
        Set(ByVal Value As String)
            _Contador = Value
        End Set
    End Property

    Public Property EniOrgano() As String
        Get
            Return _EniOrgano
        End Get
        Set(ByVal Value As String)
            _EniOrgano = Value
        End Set
    End Property

    Public Property EniTipoDocumental() As String
        Get
            Return _EniTipoDocumental
        End Get
        Set(ByVal Value As String)
            _EniTipoDocumental = Value
        End Set
    End Property

    Public Property AddColetillaPdfCertificado() As Boolean
        Get
            Return _AddColetillaPdfCertificado
        End Get
        Set(ByVal Value As Boolean)
            _AddColetillaPdfCertificado = Value
        End Set
    End Property

    ''' <summary>
    ''' Splits the file name on underscores into two to five parts, the first being the document
    ''' type, and fills the properties from the rest. Values left by an earlier call on the same
    ''' instance are not cleared here.
    ''' </summary>
    Public Sub ObtenerParametros(ByVal NomArch As String)
        Dim i As Integer
        Dim Lista_nom() As String
        Dim cont As Integer

        ' This runs on the full path, before GetFileName. For example, "C:\in_dir\FC.pdf" passes
        ' this check, but "FC.pdf" splits into one part and is rejected below.
        If Not NomArch.Contains("_") Then
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(3))
        End If
        NomArch = System.IO.Path.GetFileName(NomArch)
        ' 1) Separar los diferentes elementos
        Lista_nom = NomArch.Split(CChar("_"))
        ' The extension stays on the last part. "FC_29032019.pdf" gives "FC" and "29032019.pdf",
        ' and the latter is not numeric, so it is stored as Contador.
        cont = Lista_nom.Length

        If cont = 1 Then
            'No podria ser porque siempre tiene Tipo de Documento_
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(3))
        ElseIf cont = 2 Then
            'Los elementos que Puede tener son El Tipo de Documento y la fecha o el separador.
            TipoDocumento = Lista_nom(0)
            ' Only FC, FSC and CA are accepted as document types.
            If Not ValidarTipoDocumento() Then
                Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(3))
            End If
            If EsfechaDoc(Lista_nom(1)) Then
                FechaDoc = Lista_nom(1)
            Else
                Contador = Lista_nom(1)
            End If

        ElseIf cont = 3 OrElse cont = 4 OrElse cont = 5 Then
            TipoDocumento = Lista_nom(0)
            If Not ValidarTipoDocumento() Then
                Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(3))
            End If
            Dim pos As Integer = 1
            ' Only CA names may carry ENI data in the second part, recognised by a hyphen. When it
            ' is there, the following parts are read one position later.
            If TipoDocumento = "CA" Then
                'Vemos si viene el documento con los datos del ENI
                If TieneDatosEni(Lista_nom(1)) Then
                    AsignarDatosEni(Lista_nom(1))
                    pos += 1
                End If
            End If
            If EsSeparador(Lista_nom(pos)) Then
                Separador = Lista_nom(pos)
                pos += 1
            End If
            Dim des As Integer = pos
            ' Each remaining part is stored as either a date or a counter, and later parts
            ' overwrite earlier ones. For "FC_contador_29032019", Separador is "contador" and
            ' FechaDoc is "29032019".
            For i = des To Lista_nom.GetUpperBound(0)
                If EsfechaDoc(Lista_nom(i)) Then
                    FechaDoc = Lista_nom(i)
                Else
                    Contador = Lista_nom(i)
                End If
            Next
            ' Reached when no part was left to read. For example, "CA_x-y_contador" leaves pos at
            ' 3, past the last index 2. It is also reached when the only leftover part is an empty
            ' string, as in "FC_contador_".
            If String.IsNullOrEmpty(FechaDoc) AndAlso String.IsNullOrEmpty(Contador) Then
                Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(3))
            End If
        ElseIf cont > 5 Then
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(3))
        End If
        ' The flag is set when no date was found and the separator is not a counter or barcode. In
        ' two-part names Separador stays empty, so it then depends on the date alone. For example,
        ' "FC_paginaseparadora_0001" sets it to True.
        If String.IsNullOrEmpty(FechaDoc) AndAlso Not Separador.ToLower.Contains("contador") AndAlso Not Separador.ToLower.Contains("codigobarras") Then
            AddColetillaPdfCertificado = True
        Else
            AddColetillaPdfCertificado = False
        End If

    End Sub

    Private Function ValidarTipoDocumento() As Boolean
        If TipoDocumento = "FC" OrElse TipoDocumento = "FSC" OrElse TipoDocumento = "CA" Then
            Return True
        End If
        Return False
    End Function

    Private Function EsSeparador(ByVal Sep As String) As Boolean
        Sep = Sep.ToLower
        ' Codigobarras must match exactly, while the other separators match by prefix, so
        ' "contador1" also counts.
        If Sep.StartsWith("paginaseparadora") OrElse Sep = "codigobarras" OrElse Sep.StartsWith("contador") OrElse Sep.StartsWith("numeropagina") Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' A date part must have at least 8 characters and be numeric.
    ''' </summary>
    Private Function EsfechaDoc(ByVal Scad As String) As Boolean
        ' Only length and numeric form are checked. Whether the digits make a real day, month and
        ' year is not, so "99999999" counts as a date.
        If Scad.Length >= 8 AndAlso IsNumeric(Scad) Then
            Return True
        End If
        Return False
    End Function
    Private Function TieneDatosEni(ByVal scad As String) As Boolean
        If scad.Contains("-") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Splits the ENI part on hyphens. The first piece is the organ, which must be at least nine
    ''' characters when it is not empty; the second is the document type, and any further pieces are
    ''' ignored. "-TD01" gives an empty organ and the type "TD01".
    ''' </summary>
    Private Sub AsignarDatosEni(ByVal scad As String)
        Dim Li() As String
        Dim ini As Integer
        Li = scad.Split(CChar("-"))
        ini = 0
        EniOrgano = Li(ini)
        If Not String.IsNullOrEmpty(EniOrgano) Then
            If EniOrgano.Length < 9 Then
                Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(4))
            End If
        End If
        EniTipoDocumental = Li(ini + 1)
    End Sub
End Class
