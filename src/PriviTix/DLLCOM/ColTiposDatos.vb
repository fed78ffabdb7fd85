' Keeps the catalogue of data types as a COM-visible collection. The constructor fills one array
' from an embedded XML resource and then appends the entries of a user XML file, which also go
' into a second array of added types. Added types are the same CTipoDato objects in both arrays,
' so Add and Remove update the two together, and lookups search the main array first and then the
' added one. The Item overloads find a type by id, invoice data kind, text or XML name, and return
' Nothing when nothing matches. GuardarTiposDatos writes the added list back to the user file, and
' the nested enumerator walks the main array.
Imports System.Xml
Imports DigiFactIn.DatosAInterpretar

Namespace DLLCOM
<ComClass("D2B23227-93EA-480d-96C4-6AAEE199DB9D", "AB9649E8-C449-452a-8FE5-5A5B2853FDC7", "AD12008C-0E72-4bf1-892D-59606D7B02BB")>
Partial Public Class ColTiposDatos
    Implements ICollection(Of CTipoDato)

    Private m_ArrayTiposDatos() As CTipoDato
    ''' <summary>
    ''' The types the user file adds to the built-in ones.
    ''' </summary>
    Private m_ArrayTDatosAgregados() As CTipoDato

    Friend Sub New()
        ' Changes the culture of the whole application, not just this object, so every later
        ' culture-sensitive call runs under es-ES, including the ToLower and ToUpper comparisons
        ' in this class.
        My.Application.ChangeCulture("es-ES")

        Dim DocCarga As New XmlDocument
        ' The built-in types come from an embedded resource decoded as UTF-8. A malformed resource
        ' throws here, outside the Try below, so construction fails.
        DocCarga.LoadXml(System.Text.Encoding.UTF8.GetString(My.Resources.tiposdatos))

        Dim Contador As Integer = 0
        Dim NodoDatos As XmlNode
        ' Each TIPODATO child becomes one CTipoDato and grows the array by one. Contador ends as
        ' the count of built-in types, and the user-file loop continues from that count.
        For Each NodoDatos In DocCarga.DocumentElement.SelectNodes("TIPODATO")
            ReDim Preserve m_ArrayTiposDatos(Contador)
            m_ArrayTiposDatos(Contador) = New CTipoDato(NodoDatos) : Contador += 1
        Next

        ' The user file is read only when configuration exists and the file is present. Otherwise
        ' the collection holds just the built-in types and the added list stays Nothing.
        If CUserFact.m_Configuracion IsNot Nothing Then
            If IO.File.Exists(CUserFact.m_Configuracion.XMLConfigTiposDatos) = True Then

                Try
                    ' DocCarga is reused for the user file. When loading fails the constructor
                    ' returns with the built-in types already in place.
                    If Not M_Global.CargarXML(DocCarga, CUserFact.m_Configuracion.XMLConfigTiposDatos, "archivo de configuración de tipos de datos") Then
                        Return
                    Else
                        Dim ContadorAux As Integer = 0
                        Dim NodoMesa As XmlNode
                        ' The XPath keeps only the first TIPODATO for each texto value, so nodes
                        ' with texto A, B, A yield A and B. Duplicates are checked only within the
                        ' file, not against the built-in types.
                        For Each NodoMesa In DocCarga.DocumentElement.SelectNodes("TIPODATO[not(@texto = preceding-sibling::TIPODATO/@texto)]")
                            ' The object is built before either array grows, so a node whose
                            ' constructor throws leaves both arrays consistent. Types read before
                            ' it stay loaded, because the Catch only logs.
                            Dim TipoDatoAux As New CTipoDato(NodoMesa)
                            ReDim Preserve m_ArrayTDatosAgregados(ContadorAux)
                            ' The same object goes into both arrays: into the main array after the
                            ' built-in types, and into the added list counting from zero. With 20
                            ' built-in types, the third user type sits at index 22 in the main
                            ' array and at index 2 in the added list.
                            ReDim Preserve m_ArrayTiposDatos(Contador)
                            m_ArrayTDatosAgregados(ContadorAux) = TipoDatoAux
                            m_ArrayTiposDatos(Contador) = TipoDatoAux
                            Contador += 1
                            ContadorAux += 1
                        Next
                    End If
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the live array, not a copy. The setter replaces only the main array and leaves the
    ''' added list as it was, so lookups that fall back to the added list can still find types that
    ''' are no longer in the main array.
    ''' </summary>
    Friend Property ArrayDatosFactura() As CTipoDato()
        Get
            Return m_ArrayTiposDatos
        End Get
        Set(ByVal value As ctipodato())
            m_ArrayTiposDatos = value
        End Set
    End Property

    ''' <summary>
    ''' Every item is appended to the main array, and only items whose DatoCreado is True also go to
    ''' the added list, which is the list GuardarTiposDatos persists. ReDim Preserve allocates a new
    ''' array each time, so an enumerator obtained earlier keeps walking the old one.
    ''' </summary>
    Friend Sub Add(ByVal item As CTipoDato) Implements ICollection(Of CTipoDato).Add
        Dim dim_idx As Integer
        If m_ArrayTiposDatos Is Nothing Then
            dim_idx = 0
        Else
            dim_idx = m_ArrayTiposDatos.Length()
        End If

        ReDim Preserve m_ArrayTiposDatos(dim_idx)
        m_ArrayTiposDatos(dim_idx) = item

        If item.DatoCreado Then
            Dim dim_idxAux As Integer
            If m_ArrayTDatosAgregados Is Nothing Then
                dim_idxAux = 0
            Else
                dim_idxAux = m_ArrayTDatosAgregados.Length()
            End If

            ReDim Preserve m_ArrayTDatosAgregados(dim_idxAux)
            m_ArrayTDatosAgregados(dim_idxAux) = item
        End If
    End Sub

    ''' <summary>
    ''' The public overloads only build a CTipoDato from their arguments and pass it to the Add
    ''' above. Whether the new type is also saved depends on the DatoCreado value the new object
    ''' reports.
    ''' </summary>
    Public Sub Add(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As CTipoDato.ETipoValor, ByVal tipoComprobacion As CTipoDato.ETipoComprobacion)
        Dim NuevoTipoDato As New CTipoDato(Nombre, Abreviatura, tipoValor, tipoComprobacion)
        Add(NuevoTipoDato)
    End Sub

    Public Sub Add(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As CTipoDato.ETipoValor, ByVal tipoComprobacion As CTipoDato.ETipoComprobacion, ByVal tipoDatoRef As CTipoDato)
        Dim NuevoTipoDato As New CTipoDato(Nombre, Abreviatura, tipoValor, tipoComprobacion, tipoDatoRef, Nothing)
        Add(NuevoTipoDato)
    End Sub

    Public Sub Add(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As CTipoDato.ETipoValor, ByVal tipoComprobacion As CTipoDato.ETipoComprobacion, ByVal tipoDatoRef As CTipoDato, ByVal Porcentaje As Double)
        Dim NuevoTipoDato As New CTipoDato(Nombre, Abreviatura, tipoValor, tipoComprobacion, tipoDatoRef, Porcentaje)
        Add(NuevoTipoDato)
    End Sub

    Public Sub Add(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As CTipoDato.ETipoValor, ByVal tipoComprobacion As CTipoDato.ETipoComprobacion, ByVal tipoDatoRef As CTipoDato, ByVal tipoDatoPorcentaje As CTipoDato)
        Dim NuevoTipoDato As New CTipoDato(Nombre, Abreviatura, tipoValor, tipoComprobacion, tipoDatoRef, tipoDatoPorcentaje)
        Add(NuevoTipoDato)
    End Sub

    Public Sub Clear() Implements ICollection(Of CTipoDato).Clear
        If m_ArrayTiposDatos IsNot Nothing Then
            ' The main array is emptied, and the added list below as well, so
            ' GuardarTiposDatos no longer writes those entries.
            Array.Clear(m_ArrayTiposDatos, 0, m_ArrayTiposDatos.Length)
            m_ArrayTiposDatos = Nothing
        End If
        If m_ArrayTDatosAgregados IsNot Nothing Then
            ' ReDim with upper bound -1 leaves a zero-length array rather than Nothing.
            ' GuardarTiposDatos treats that zero length as a reason to rewrite the user file with
            ' no entries.
            ReDim m_ArrayTDatosAgregados(-1)
        End If
    End Sub

    ''' <summary>
    ''' Only the main array is counted. Added types are already in it, so adding the added list's
    ''' length would count them twice.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements ICollection(Of CTipoDato).Count
        Get
            If m_ArrayTiposDatos IsNot Nothing Then
                Return m_ArrayTiposDatos.Length()
            Else
                Return 0
            End If
        End Get
    End Property

    Public Function Remove(ByVal item As CTipoDato) As Boolean Implements ICollection(Of CTipoDato).Remove
        ' Remove takes the item out of both the added list and the main array.
        Try
            ' Both arrays are searched even when the first search finds the item, so an added type
            ' leaves the main array and the added list together.
            Dim EnAgregados As Boolean = QuitarDeArray(m_ArrayTDatosAgregados, item)
            Dim EnPrincipal As Boolean = QuitarDeArray(m_ArrayTiposDatos, item)
            ' Returns True only when the item was found.
            Return EnAgregados OrElse EnPrincipal
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shifts every element after the first match one place left and trims the last slot, so only
    ''' the first occurrence is removed. Removing B from [A, B, C] gives [A, C], and a one-element
    ''' array becomes zero-length rather than Nothing. ByRef is needed because ReDim Preserve
    ''' replaces the array that the caller's field refers to.
    ''' </summary>
    Private Shared Function QuitarDeArray(ByRef lista() As CTipoDato, ByVal item As CTipoDato) As Boolean
        If lista Is Nothing Then Return False
        Dim Indice As Integer = Array.IndexOf(lista, item)
        If Indice = -1 Then Return False
        Dim n As Integer
        For n = Indice To lista.Length() - 2
            lista(n) = lista(n + 1)
        Next
        ReDim Preserve lista(lista.Length() - 2)
        Return True
    End Function

    ''' <summary>
    ''' With no main array the function ends without a Return, so VB yields False.
    ''' </summary>
    Public Function Contains(ByVal item As CTipoDato) As Boolean Implements ICollection(Of CTipoDato).Contains
        If m_ArrayTiposDatos IsNot Nothing Then
            Return Array.IndexOf(m_ArrayTiposDatos, item) > -1
        End If
    End Function

    Friend Function Contains(ByVal tipoDato As CDatoFactura.ETipoDato) As Boolean
        If m_ArrayTiposDatos IsNot Nothing Then
            ' Values 5 to 10 are reported as present without looking at the array, while other
            ' values must match an idTipoDato. Reaching the end without a match returns False.
            Select Case CInt(tipoDato)
                Case 5 To 10
                    Return True
                Case Else
                    For Each TipoDatoAux As CTipoDato In m_ArrayTiposDatos
                        If TipoDatoAux.idTipoDato = tipoDato Then
                            Return True
                        End If
                    Next
            End Select
        End If
    End Function

    ''' <summary>
    ''' Matching ignores case and trims the argument but not the stored Texto. So " Total " matches
    ''' a stored "TOTAL", while a stored "Total " matches nothing. Empty or Nothing text returns
    ''' False.
    ''' </summary>
    Public Function Contains(ByVal Texto As String) As Boolean
        If m_ArrayTiposDatos IsNot Nothing Then
            If Not String.IsNullOrEmpty(Texto) Then
                For Each TipoDato As CTipoDato In m_ArrayTiposDatos
                    If TipoDato.Texto.ToLower() = Texto.Trim().ToLower() Then
                        Return True
                    End If
                Next
            End If
        End If
        If m_ArrayTDatosAgregados IsNot Nothing Then
            If Not String.IsNullOrEmpty(Texto) Then
                For Each TipoDato As CTipoDato In m_ArrayTDatosAgregados
                    If TipoDato.Texto.ToLower() = Texto.Trim().ToLower() Then
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Both arguments must be non-empty and must match TextoExtendido and enXML exactly, case
    ''' included. The first match in the main array wins, and Nothing is returned otherwise.
    ''' </summary>
    Friend Function Item(ByVal TextoExt As String, ByVal En_XML As String) As CTipoDato
        If m_ArrayTiposDatos IsNot Nothing Then
            If Not String.IsNullOrEmpty(TextoExt) AndAlso Not String.IsNullOrEmpty(En_XML) Then
                For Each TipoDato As CTipoDato In m_ArrayTiposDatos
                    If TipoDato.TextoExtendido = TextoExt AndAlso TipoDato.enXML = En_XML Then
                        Return TipoDato
                    End If
                Next
            End If
        End If

        If m_ArrayTDatosAgregados IsNot Nothing Then
            If Not String.IsNullOrEmpty(TextoExt) AndAlso Not String.IsNullOrEmpty(En_XML) Then
                For Each TipoDato As CTipoDato In m_ArrayTDatosAgregados
                    If TipoDato.TextoExtendido = TextoExt AndAlso TipoDato.enXML = En_XML Then
                        Return TipoDato
                    End If
                Next
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Indice is compared with idTipoDato; it is not used as a position in the array.
    ''' </summary>
    Friend Function Item(ByVal Indice As Integer) As CTipoDato
        If m_ArrayTiposDatos IsNot Nothing Then
            For Each TipoDato As CTipoDato In m_ArrayTiposDatos
                If TipoDato.idTipoDato = Indice Then
                    Return TipoDato
                End If
            Next
        End If

        If m_ArrayTDatosAgregados IsNot Nothing Then
            For Each TipoDato As CTipoDato In m_ArrayTDatosAgregados
                If TipoDato.idTipoDato = Indice Then
                    Return TipoDato
                End If
            Next
        End If
        Return Nothing
    End Function

    Friend Function Item(tipoDato As CDatoFactura.ETipoDato) As CTipoDato
        Dim IdBuscado As Integer
        ' The general, reduced and super-reduced variants of Base_Imponible and IVA are each
        ' folded onto one id. For example, IVA_Reducido returns the type whose idTipoDato is
        ' Impuesto. Any other value is searched as it is.
        Select Case tipoDato
            Case CDatoFactura.ETipoDato.Base_Imponible_General, CDatoFactura.ETipoDato.Base_Imponible_Reducido, CDatoFactura.ETipoDato.Base_Imponible_SuperReducido
                IdBuscado = CDatoFactura.ETipoDato.Base_Imponible
            Case CDatoFactura.ETipoDato.IVA_General, CDatoFactura.ETipoDato.IVA_Reducido, CDatoFactura.ETipoDato.IVA_SuperReducido
                IdBuscado = CDatoFactura.ETipoDato.Impuesto
            Case Else
                IdBuscado = tipoDato
        End Select

        If m_ArrayTiposDatos IsNot Nothing Then
            For Each TipoDatoAux As CTipoDato In m_ArrayTiposDatos
                If TipoDatoAux.idTipoDato = IdBuscado Then
                    Return TipoDatoAux
                End If
            Next
        End If

        If m_ArrayTDatosAgregados IsNot Nothing Then
            For Each TipoDatoAux As CTipoDato In m_ArrayTDatosAgregados
                If TipoDatoAux.idTipoDato = IdBuscado Then
                    Return TipoDatoAux
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A type matches when any one of Texto, TextoExtendido or enXML equals the argument after both
    ''' sides are trimmed and upper-cased. Array order decides, so a type whose Texto matches beats
    ''' a later type whose enXML matches.
    ''' </summary>
    Friend Function Item(DatoXML As String) As CTipoDato
        If m_ArrayTiposDatos IsNot Nothing Then
            For Each TipoDato As CTipoDato In m_ArrayTiposDatos
                If TipoDato.Texto.Trim().ToUpper() = DatoXML.ToUpper().Trim() OrElse
                   TipoDato.TextoExtendido.Trim().ToUpper() = DatoXML.Trim().ToUpper() OrElse
                   TipoDato.enXML.ToUpper().Trim() = DatoXML.ToUpper().Trim() Then
                    Return TipoDato
                End If
            Next
        End If

        If m_ArrayTDatosAgregados IsNot Nothing Then
            For Each TipoDato As CTipoDato In m_ArrayTDatosAgregados
                If TipoDato.Texto.Trim().ToUpper() = DatoXML.ToUpper().Trim() OrElse
                   TipoDato.TextoExtendido.Trim().ToUpper() = DatoXML.Trim().ToUpper() OrElse
                   TipoDato.enXML.ToUpper().Trim() = DatoXML.ToUpper().Trim() Then
                    Return TipoDato
                End If
            Next
        End If

        Return Nothing
    End Function

    Public Sub CopyTo(ByVal array() As CTipoDato, ByVal arrayIndex As Integer) Implements ICollection(Of CTipoDato).CopyTo
        ' CopyTo writes this collection's items into the given array, starting at arrayIndex.
        If m_ArrayTiposDatos IsNot Nothing Then
            ' Array.CopyTo throws when the destination is too small from arrayIndex on, and an
            ' empty collection copies nothing.
            m_ArrayTiposDatos.CopyTo(array, arrayIndex)
        End If
    End Sub

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of CTipoDato).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Both enumerators wrap the main array as it is at the time of the call. Added types are
    ''' therefore enumerated once, through the main array.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of CTipoDato) Implements IEnumerable(Of CTipoDato).GetEnumerator
        Return New CEnumerador_TipoDato(m_ArrayTiposDatos)
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_TipoDato(m_ArrayTiposDatos)
    End Function

    Friend Sub GuardarTiposDatos()
        If m_ArrayTDatosAgregados IsNot Nothing Then
            ' Without configuration there is no file path, so nothing is written.
            If CUserFact.m_Configuracion Is Nothing Then Exit Sub

            Dim DocGuardadoTiposDatos As New XmlDocument
            ' The saved document always gets a fresh TIPOSTIPODATOS root. The constructor reads
            ' the TIPODATO children of whatever root it finds, so the saved file loads back.
            DocGuardadoTiposDatos.LoadXml("<TIPOSTIPODATOS/>")

            Dim DatoAgregado As Boolean = False
            For Each TipoDatoNuevo As CTipoDato In m_ArrayTDatosAgregados
                ' An added type is written only when opcGetConceptosFormRecognition is True and
                ' its TextoExtendido is none of the five listed names. With the option off, no
                ' type is written.
                If CUserFact.opcGetConceptosFormRecognition AndAlso TipoDatoNuevo.TextoExtendido<>"CODIGOPRODUCTO" AndAlso TipoDatoNuevo.TextoExtendido<>"DESCRIPCION" AndAlso
                        TipoDatoNuevo.TextoExtendido<>"CANTIDAD" AndAlso TipoDatoNuevo.TextoExtendido<>"UNIDADES" AndAlso TipoDatoNuevo.TextoExtendido<> "IMPORTEUNITARIO" Then
                    DocGuardadoTiposDatos.DocumentElement.AppendChild(TipoDatoNuevo.crearNodo(DocGuardadoTiposDatos))
                    DatoAgregado = True
                End If
            Next

            ' If no type qualifies while added types remain, the existing file is left untouched.
            If DatoAgregado OrElse m_ArrayTDatosAgregados.Length() = 0 Then
                ' An empty added list still writes a document with only the root. This removes
                ' every added type from the file, for example after Clear or after Remove has
                ' taken out the last one.
                If Not M_Global.GuardarXML(DocGuardadoTiposDatos, CUserFact.m_Configuracion.XMLConfigTiposDatos, "archivo de configuración de tipos de datos") Then
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enumerates the array it was given. The position starts at -1 so that the first MoveNext
    ''' moves to index 0, as the IEnumerator contract expects.
    ''' </summary>
    <ComClass("0C88E032-294A-4aea-A022-1D29DE967A52", "FB9EFED8-390F-44d0-A872-46346FBCA8C8", "6D75ACF4-3FD8-457f-A2FC-D61B920144F2")>
    Public Class CEnumerador_TipoDato
        Implements IEnumerator(Of CTipoDato)

        Public ReadOnly Property Current() As CTipoDato Implements IEnumerator(Of CTipoDato).Current
            Get
                ' A Nothing array yields Nothing instead of an exception, matching MoveNext, which
                ' returns False in that case.
                If m_TodosTiposDatos Is Nothing Then
                    Return Nothing
                End If
                ' Past the last element a general Exception is thrown, not an
                ' InvalidOperationException.
                If m_nActual >= m_TodosTiposDatos.Length() Then
                    Throw New Exception("Indice fuera de los límites de la matriz")
                Else
                    Return m_TodosTiposDatos(m_nActual)
                End If
            End Get
        End Property

        ''' <summary>
        ''' The non-generic twin of Current, with the same checks, used by For Each over the untyped
        ''' IEnumerable.
        ''' </summary>
        Public ReadOnly Property Current1() As Object Implements IEnumerator.Current
            Get
                If m_TodosTiposDatos Is Nothing Then
                    Return Nothing
                End If
                If m_nActual >= m_TodosTiposDatos.Length() Then
                    Throw New Exception("Indice fuera de los límites de la matriz")
                Else
                    Return m_TodosTiposDatos(m_nActual)
                End If
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The index is advanced before the checks, so once past the last element every further
            ' call keeps returning False.
            m_nActual += 1
            If m_TodosTiposDatos Is Nothing Then
                Return False
            End If
            If m_nActual >= m_TodosTiposDatos.Length() Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            ' Puts the enumerator back in its state before the first MoveNext.
            m_nActual = -1
        End Sub

        Private disposedValue As Boolean = False        ' Para detectar llamadas redundantes

        'This code added by Visual Basic to correctly implement the disposable pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The enumerator owns no resources, so Dispose only records that it ran.
            If Me.disposedValue = False Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Visual Basic agrega este código para implementar un buen modelo Desechable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código. Coloque el código de limpieza arriba en Función Dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Friend Sub New(ByVal datos As CTipoDato())
            ' Keeps a reference to the caller's array, not a copy. Writes to that array's elements
            ' are seen, but a ReDim in the collection replaces the array and is not seen.
            m_TodosTiposDatos = datos
        End Sub
        Dim m_TodosTiposDatos() As CTipoDato = Nothing
        Dim m_nActual As Integer = -1

    End Class

End Class
End Namespace
