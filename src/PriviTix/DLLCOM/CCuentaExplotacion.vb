' Models an operating account (tax ID, name, address, tax period) with a list of centres, each
' carrying synonyms used for text matching. Instances are built from arguments, from an XML node
' or from a SQLite row. Changing the tax ID goes through CambiarNIF, which normalises and
' validates the ID, calls M_Utilidades.CambiarNIFCuenta for three document categories, and then
' merges the shared CUserFact.m_CuentasExplotacion list with stored accounts before saving it.
' Errors are reported as integer codes, and the matching message is left in a field that
' UltimaExcepcion returns once and then clears.
Imports System.Data.SQLite
Imports System.Xml
Imports GartaRia

Namespace DLLCOM
    <ComClass(CCuentaExplotacion.ClassId, CCuentaExplotacion.InterfaceId, CCuentaExplotacion.EventsId)> _
    Public Class CCuentaExplotacion
        Implements CEmpresa

#Region "Campos de CEmpresa"
        ''' <summary>
        ''' Defaults to Juridica. The XML and database constructors overwrite it with CInt of the
        ''' stored value, so stored numbers must match CEmpresa.Persona members.
        ''' </summary>
        Friend m_Tipo As CEmpresa.Persona = CEmpresa.Persona.Juridica
        Public Property Tipo As CEmpresa.Persona Implements CEmpresa.Tipo
            Get
                Return m_Tipo
            End Get
            Set(value As CEmpresa.Persona)
                m_Tipo = value
            End Set
        End Property

        Friend m_NIF As String
        Public Property NIF As String Implements CEmpresa.NIF
            Get
                Return m_NIF
            End Get
            Set(ByVal Value As String)
                ' Only the first non-empty assignment is stored directly. Every later assignment
                ' goes through CambiarNIF with bForzar True, which skips format validation but
                ' still runs the folder changes. The return code is discarded, so on code 1 or 3
                ' m_NIF keeps its old value.
                If String.IsNullOrEmpty(m_NIF) Then
                    m_NIF = Value
                Else
                    CambiarNIF(Value, True)
                End If
            End Set
        End Property

        Friend m_Nombre As String
        Public Property Nombre As String Implements CEmpresa.Nombre
            Get
                Return m_Nombre

            End Get
            Set(ByVal Value As String)
                m_Nombre = Value
            End Set
        End Property

        Friend m_Direccion As String
        Public Property Direccion As String Implements CEmpresa.Direccion
            Get
                Return m_Direccion
            End Get
            Set(ByVal Value As String)
                m_Direccion = Value
            End Set
        End Property

        Friend m_codPostal As String
        Public Property codPostal As String Implements CEmpresa.codPostal
            Get
                Return m_codPostal
            End Get
            Set(ByVal Value As String)
                m_codPostal = Value
            End Set
        End Property

        Friend m_Ciudad As String
        Public Property Ciudad As String Implements CEmpresa.Ciudad
            Get
                Return m_Ciudad
            End Get
            Set(ByVal Value As String)
                m_Ciudad = Value
            End Set
        End Property

        Friend m_Provincia As String
        Public Property Provincia As String Implements CEmpresa.Provincia
            Get
                Return m_Provincia
            End Get
            Set(ByVal Value As String)
                m_Provincia = Value
            End Set
        End Property

        ''' <summary>
        ''' The XML and database constructors assign this field raw. Only the Pais setter passes the
        ''' value through M_Utilidades.ObtenerPais.
        ''' </summary>
        Friend m_Pais As String = "ESP - España"
        Public Property Pais As String Implements CEmpresa.Pais
            Get
                Return m_Pais
            End Get
            Set(ByVal Value As String)
                m_Pais = M_Utilidades.ObtenerPais(Value)
            End Set
        End Property

        Private m_UltimaExcepcion As String
        ''' <summary>
        ''' The array index is the code CambiarNIF returns: 0 success, 1 empty tax ID, 2 tax ID that
        ''' fails both CIF and NIF checks. CasoExcepcion relies on these exact strings to map
        ''' messages back to codes.
        ''' </summary>
        Private Excepciones() As String = {"Éxito", "No se ha introducidp Número de Identificación Fiscal", "Número de Identificación Fiscal nó válido"}

        ''' <summary>
        ''' These GUIDs feed the ComClass attribute above and fix the class, interface and events
        ''' identities seen by COM clients. Changing them means those clients must be registered
        ''' again.
        ''' </summary>
        Friend Const ClassId As String = "32F722E0-7AAA-40cd-909C-2828690E80B3"
        Friend Const InterfaceId As String = "83BE828D-7571-4d0a-AA75-F2EFA27C7757"
        Friend Const EventsId As String = "0ED04D9C-4BD9-4bb8-A519-034AA93871E4"

        ''' <summary>
        ''' The read clears the message: Finally runs after the return value has been taken, so the
        ''' caller gets the stored text and the field becomes "". A second read with no new error
        ''' returns "".
        ''' </summary>
        Public ReadOnly Property UltimaExcepcion As String
            Get
                Try
                    Return Me.m_UltimaExcepcion
                Finally
                    Me.m_UltimaExcepcion = ""
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Codigo must be 0 to 2, which index Excepciones, or 500, which returns and clears the
        ''' text stored by the string overload below.
        ''' </summary>
        Public Function CasoExcepcion(Codigo As Integer) As String
            If Codigo = 500 Then
                Return UltimaExcepcion
            Else
                Return Excepciones(Codigo)
            End If
        End Function

        ''' <summary>
        ''' Inverse of the overload above. Null or empty maps to 0, and a message found in
        ''' Excepciones maps to its index (the third message gives 2). Any other text is kept in
        ''' m_UltimaExcepcion and 500 is returned, so CasoExcepcion(500) can read it back once.
        ''' </summary>
        Public Function CasoExcepcion(strExcepcion As String) As Integer
            If String.IsNullOrEmpty(strExcepcion) Then
                Return 0
            Else
                Dim i As Integer
                i = Array.IndexOf(Of String)(Excepciones, strExcepcion)
                If i > -1 Then
                    Return i
                Else
                    Me.m_UltimaExcepcion = strExcepcion
                    Return 500
                End If
            End If
        End Function

        ''' <summary>
        ''' Two accounts are equal when both exist and both tax IDs are non-Nothing and match after
        ''' ToUpper and Trim, so " b123 " equals "B123". If either side or either NIF is Nothing the
        ''' result is False, so two Nothing references are unequal and &lt;&gt; gives True.
        ''' </summary>
        Public Shared Operator =(emp As CCuentaExplotacion, emp2 As CCuentaExplotacion) As Boolean
            If (emp IsNot Nothing AndAlso emp2 IsNot Nothing AndAlso emp.NIF IsNot Nothing AndAlso emp2.NIF IsNot Nothing) Then
                Return emp.NIF.ToUpper.Trim = emp2.NIF.ToUpper.Trim
            End If
            Return False
        End Operator
        Public Shared Operator <>(ByVal emp As CCuentaExplotacion, emp2 As CCuentaExplotacion) As Boolean
            Return Not emp = emp2
        End Operator

        Public Overrides Function ToString() As String
            If m_NIF Is Nothing Then
                Return ""
            Else
                Return m_NIF
            End If
        End Function
#End Region

#Region " Campos de la cuenta explotacion"

        ''' <summary>
        ''' Result codes of CambiarNIF.
        ''' </summary>
        Public Enum ECodigoCambioNif
            ''' <summary>
            ''' These values match the integers returned by CambiarNIF, including 3 when no document
            ''' folder could be switched to the new tax ID.
            ''' </summary>
            OK = 0
            NifVacio = 1
            InvalidoPorFormato = 2
            SinCambioDeCarpeta = 3
        End Enum

        Public Enum EPeriodoTributario
            Mensual = 0
            Trismestral = 1
        End Enum

        Private m_PeriodoTributario As EPeriodoTributario
        Public Property PeriodoTributario As EPeriodoTributario
            Get
                Return m_PeriodoTributario
            End Get
            Set(ByVal value As EPeriodoTributario)
                m_PeriodoTributario = value
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing until the first AddCentro or an XML load with CENTROS children. Callers
        ''' must handle Nothing as well as an empty array.
        ''' </summary>
        Private m_Centros() As CCentro
        Public Property Centros As CCentro()
            Get
                Return m_Centros
            End Get
            Set(ByVal value As CCentro())
                m_Centros = value
            End Set
        End Property

        ''' <summary>
        ''' Grows the array by one slot per call: from Nothing to length 1 with the centre at index
        ''' 0, or from length 3 via ReDim Preserve m_Centros(3) to length 4 with the centre at index
        ''' 3. Duplicates are not checked.
        ''' </summary>
        Public Sub AddCentro(ByVal centro As CCentro)
            Dim i As Integer = 0
            If Not m_Centros Is Nothing Then
                i = m_Centros.Length
            End If
            ReDim Preserve m_Centros(i)
            m_Centros(i) = centro
        End Sub

        ''' <summary>
        ''' Array.IndexOf uses CCentro's default equality. CCentro does not override Equals, so only
        ''' the same instance is found, and only its first occurrence is removed.
        ''' </summary>
        Public Function EliminarCentro(ByVal centro As CCentro) As Boolean
            If Not m_Centros Is Nothing Then
                Dim i As Integer = Array.IndexOf(Of CCentro)(m_Centros, centro)
                If i > -1 Then
                    Return EliminarCentro(i)
                End If
            End If
            Return False
        End Function

        Public Function EliminarCentro(ByVal ind As Integer) As Boolean
            If (If(Me.m_Centros IsNot Nothing, Me.m_Centros.Length > ind, False)) Then
                ' The slot is cleared before calling EliminarNulos, and the number it returns
                ' becomes the new upper bound for ReDim Preserve, which keeps the leading
                ' elements.
                Me.m_Centros(ind) = Nothing
                ReDim Preserve m_Centros(EliminarNulos(m_Centros))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Finds the first centre whose NombreCentro equals the argument exactly, case-sensitively.
        ''' It returns Nothing when there is no list or no match. Synonyms are not consulted here.
        ''' </summary>
        Public Function obtenCentro(centro As String) As CCentro
            If Not m_Centros Is Nothing Then
                If m_Centros.Length > 0 Then
                    For Each cen In m_Centros
                        If cen.NombreCentro = centro Then
                            Return cen
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Propiedad de uso interno que indica el identificador de la cuenta explotacion en la base datos El valor es 0, indica que no ha sido registrado en bbdd.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_idbbdd As Integer
        ''' <summary>
        ''' Filled only by the SQLite constructor from the ID column. Other constructors leave it at
        ''' 0.
        ''' </summary>
        Public Property idBBDD As Integer
            Get
                Return m_idbbdd
            End Get
            Set(ByVal value As Integer)
                m_idbbdd = value
            End Set
        End Property

        ''' <summary>
        ''' Propiedad de uso interno que indica si s ha modificado la cuenta explotacion desde que se recuperó de la base datos.
        ''' </summary>
        ''' <remarks>Se utilza para controlar las modificaciones de la cuenta explotacion en bbdd.
        ''' Un cero indica que no ha habido modificaciones. Un valor distinto de cero indica que se ha modificado desde que se cagó</remarks>
        Private m_modificado As Integer
        ''' <summary>
        ''' No code in this class sets Modificado, Eliminado or Annadido. They change only when
        ''' external code assigns them.
        ''' </summary>
        Public Property Modificado As Integer
            Get
                Return m_modificado
            End Get
            Set(ByVal value As Integer)
                m_modificado = value
            End Set
        End Property

        ''' <summary>
        ''' Propiedad de uoso interno que indica si la cuenta explotacion se ha marcada para su eliminación de la base datos.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_eliminado As Integer
        Public Property Eliminado As Integer
            Get
                Return m_eliminado
            End Get
            Set(ByVal value As Integer)
                m_eliminado = value
            End Set
        End Property

        ''' <summary>
        ''' Propiedad de uso interno que indica si la cuenta explotacion ha sido annadida desde que se cargó de la base de datos
        ''' </summary>
        ''' <remarks></remarks>
        Private m_annadido As Integer
        Public Property Annadido As Integer
            Get
                Return m_annadido
            End Get
            Set(ByVal value As Integer)
                m_annadido = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' A named centre with a code and a synonym list. ContieneSinonimo lets free text be
        ''' matched to it.
        ''' </summary>
        Public Class CCentro
            Private m_NombreCentro As String
            Public Property NombreCentro As String
                Get
                    Return m_NombreCentro
                End Get
                Set(ByVal value As String)
                    m_NombreCentro = value
                End Set
            End Property

            Private m_Codigo As String
            Public Property Codigo As String
                Get
                    Return m_Codigo
                End Get
                Set(ByVal value As String)
                    m_Codigo = value
                End Set
            End Property

            Private m_Sinonimo() As String
            Public Property Sinonimos As String()
                Get
                    Return m_Sinonimo
                End Get
                Set(ByVal value As String())
                    m_Sinonimo = value
                End Set
            End Property
            ''' <summary>
            ''' Same one-slot growth as AddCentro, with no duplicate check.
            ''' </summary>
            Public Sub AddSinonimo(ByVal sinonimo As String)
                Dim i As Integer = 0
                If Not m_Sinonimo Is Nothing Then
                    i = m_Sinonimo.Length
                End If
                ReDim Preserve m_Sinonimo(i)
                m_Sinonimo(i) = sinonimo
            End Sub

            ''' <summary>
            ''' Looks up the first exact, case-sensitive occurrence and removes it through the index
            ''' overload.
            ''' </summary>
            Public Function EliminarSinonimo(ByVal sinonimo As String) As Boolean
                If Not m_Sinonimo Is Nothing Then
                    Dim i As Integer = Array.IndexOf(Of String)(m_Sinonimo, sinonimo)
                    If i > -1 Then
                        Return EliminarSinonimo(i)
                    End If
                End If
                Return False
            End Function

            ''' <summary>
            ''' Removes by shifting later items left and dropping the last slot. With {"A","B","C"}
            ''' and ind 1 it becomes {"A","C","C"}, then ReDim to upper bound 1 leaves {"A","C"}.
            ''' Removing the only item resizes to upper bound -1, which leaves an empty array, not
            ''' Nothing.
            ''' </summary>
            Public Function EliminarSinonimo(ByVal ind As Integer) As Boolean
                If Not m_Sinonimo Is Nothing Then
                    If m_Sinonimo.Length > ind Then
                        For i = ind To m_Sinonimo.Length - 2
                            m_Sinonimo(i) = m_Sinonimo(i + 1)
                        Next
                        ReDim Preserve m_Sinonimo(m_Sinonimo.Length - 2)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Function

            ''' <summary>
            ''' Both texts are upper-cased, trimmed and stripped of all spaces. The result is True
            ''' when the given text contains any synonym, so synonym "Sede Central" matches "factura
            ''' SEDECENTRAL norte". A synonym that becomes empty after stripping matches every text.
            ''' </summary>
            Public Function ContieneSinonimo(ByVal sinonim As String) As Boolean
                If Me.Sinonimos IsNot Nothing Then
                    For Each sin In Me.Sinonimos
                        If sinonim.ToUpper.Trim.Replace(" ", "").Contains(sin.ToUpper.Trim.Replace(" ", "")) Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End Function

            Public Sub New(ByVal Nombre As String, ByVal Codigo As String)
                Me.NombreCentro = Nombre
                Me.Codigo = Codigo
                ' Changing the culture to es-ES affects the current thread, so every later
                ' culture-dependent formatting or parsing is affected, not just this object.
                My.Application.ChangeCulture("es-ES")
            End Sub

            ''' <summary>
            ''' Each XML attribute is set by name through late-bound CallByName, so attribute names
            ''' must match property names such as NombreCentro or Codigo. Attributes that match no
            ''' property, or that fail, are ignored by the inner Try.
            ''' </summary>
            Friend Sub New(ByVal nod As XmlNode)
                Try
                    For Each att As XmlAttribute In nod.Attributes
                        Try
                            CallByName(Me, att.Name, CallType.Set, att.Value)
                        Catch
                        End Try
                    Next

                    If nod.Item("SINONIMOS") IsNot Nothing Then
                        If nod.Item("SINONIMOS").HasChildNodes Then
                            For Each nd As XmlNode In nod.SelectNodes("SINONIMOS/SINONIMO")
                                ' The first attribute of each SINONIMO element is used whatever
                                ' its name. Empty values are skipped, and synonyms keep document
                                ' order.
                                If nd.Attributes.ItemOf(0) IsNot Nothing AndAlso Not String.IsNullOrEmpty(nd.Attributes.ItemOf(0).Value) Then
                                    Dim i As Integer = 0
                                    If Not m_Sinonimo Is Nothing Then
                                        i = m_Sinonimo.Length
                                    End If
                                    ReDim Preserve m_Sinonimo(i)
                                    m_Sinonimo(i) = nd.Attributes.ItemOf(0).Value
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' Any other failure is logged and the centre is kept with whatever was loaded
                    ' before the error.
                    M_Global.Log(ex)
                End Try
            End Sub

            Public Overrides Function ToString() As String
                Return NombreCentro
            End Function

        End Class

#Region "Constructores"

        ''' <summary>
        ''' This constructor, like CCentro's public one, changes the thread culture to es-ES. The
        ''' XML and database constructors do not.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            My.Application.ChangeCulture("es-ES")
        End Sub

        ''' <summary>
        ''' Attribute names are matched case-insensitively and written straight to the fields. This
        ''' skips the NIF setter (so no CambiarNIF runs) and the country normalisation. A
        ''' non-numeric TIPO or PERIODOTRIBUTARIO makes CInt throw out of the constructor.
        ''' </summary>
        Friend Sub New(ByVal nod As XmlNode)

            For Each att As XmlAttribute In nod.Attributes
                Select Case att.Name.ToUpper
                    Case "TIPO"
                        m_Tipo = CInt(att.Value)
                    Case "PERIODOTRIBUTARIO"
                        m_PeriodoTributario = CInt(att.Value)
                    Case "NOMBRE"
                        m_Nombre = att.Value
                    Case "NIF"
                        m_NIF = att.Value
                    Case "DIRECCION"
                        m_Direccion = att.Value
                    Case "CODPOSTAL"
                        m_codPostal = att.Value
                    Case "CIUDAD"
                        m_Ciudad = att.Value
                    Case "PROVINCIA"
                        m_Provincia = att.Value
                    Case "PAIS"
                        m_Pais = att.Value
                End Select
            Next

            ' Each CENTROS/CENTRO child becomes a CCentro, appended in document order.
            If nod.Item("CENTROS") IsNot Nothing Then
                If nod.Item("CENTROS").HasChildNodes Then
                    For Each nd As XmlNode In nod.SelectNodes("CENTROS/CENTRO")
                        Dim i As Integer = 0
                        If Not m_Centros Is Nothing Then
                            i = m_Centros.Length
                        End If
                        ReDim Preserve m_Centros(i)
                        m_Centros(i) = New CCentro(nd)
                    Next
                End If
            End If

        End Sub


        ''' <summary>
        ''' The tax ID goes straight into m_NIF because the setter would treat a non-empty value as
        ''' a change and run CambiarNIF.
        ''' </summary>
        Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal PeriodoImpositivo As EPeriodoTributario, ByVal NIF As String, ByVal Nombre As String)
            MyBase.New()
            Me.Tipo = Tipo
            Me.PeriodoTributario = PeriodoImpositivo
            m_NIF = NIF
            Me.Nombre = Nombre
        End Sub


        ''' <summary>
        ''' Pais is assigned through the property, so the fixed default still passes through
        ''' ObtenerPais.
        ''' </summary>
        Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal PeriodoImpositivo As EPeriodoTributario, ByVal Nif As String, ByVal Nombre As String, ByVal Direccion As String, ByVal CodPostal As String, ByVal Ciudad As String, ByVal Provincia As String)
            Me.New(Tipo, PeriodoImpositivo, Nif, Nombre)
            Me.Direccion = Direccion
            Me.codPostal = CodPostal
            Me.Ciudad = Ciudad
            Me.Provincia = Provincia
            Me.Pais = "ESP - España"
        End Sub

        Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal PeriodoImpositivo As EPeriodoTributario, ByVal Nif As String, ByVal Nombre As String, ByVal Direccion As String, ByVal CodPostal As String, ByVal Ciudad As String, ByVal Provincia As String, ByVal Pais As String)
            Me.New(Tipo, PeriodoImpositivo, Nif, Nombre)
            Me.Direccion = Direccion
            Me.codPostal = CodPostal
            Me.Ciudad = Ciudad
            Me.Provincia = Provincia
            Me.Pais = Pais
        End Sub
#End Region

        ''' <summary>
        ''' Calls the overload with validation on, so an ID that is neither a valid CIF nor a valid
        ''' NIF returns 2.
        ''' </summary>
        Public Function CambiarNIF(ByRef sNIF As String) As Integer
            Return CambiarNIF(sNIF, False)
        End Function

        Public Function CambiarNIF(ByRef sNif As String, bForzar As Boolean) As Integer
            Dim iRet As Integer = 0
            Dim nifAnt As String = NIF
            If String.IsNullOrEmpty(sNif) Then
                Me.m_UltimaExcepcion = Me.Excepciones(1)
                Return 1
            End If
            ' sNif is ByRef, so the caller's variable receives the normalised form from
            ' M_Arrays.NIFCIF even when a later step fails.
            sNif = M_Arrays.NIFCIF(sNif)
            ' Without forcing, an ID is accepted if it passes either the CIF check or the NIF
            ' check.
            If Not bForzar Then
                If Not M_Utilidades.Verificar_CIF(sNif) Then
                    If Not M_Utilidades.Verificar_NIF(sNif) Then
                        Me.m_UltimaExcepcion = Me.Excepciones(2)
                        Return 2
                    End If
                End If
            End If
            Dim bMoverFacturaProcesada As Boolean
            ' Or evaluates all three operands, so CambiarNIFCuenta runs for every document
            ' category even after one returns True. Any True is enough to switch m_NIF. The same
            ' bMoverFacturaProcesada variable is passed to all three calls and chooses the branch
            ' below.
            If M_Utilidades.CambiarNIFCuenta(Me.m_NIF, sNif, bMoverFacturaProcesada, "Factura Certificada") Or M_Utilidades.CambiarNIFCuenta(Me.m_NIF, sNif, bMoverFacturaProcesada, "Nota de Gasto Certificada") Or M_Utilidades.CambiarNIFCuenta(Me.m_NIF, sNif, bMoverFacturaProcesada, "Factura Electrónica") Then
                Dim sNifAnterior As String = Me.m_NIF
                Me.m_NIF = sNif
                ' When the processed folder for the old tax ID exists, an account for that ID is
                ' rebuilt. It is read from that folder's datoscuentaexplotacion.xml when present.
                ' Otherwise it copies this account's data under the old ID with "(Anterior)"
                ' appended to the name.
                If bMoverFacturaProcesada AndAlso System.IO.Directory.Exists(System.IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, sNifAnterior)) Then
                    Dim cuentaAnterior As CCuentaExplotacion
                    If Not System.IO.File.Exists(System.IO.Path.Combine(System.IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, sNifAnterior), "datoscuentaexplotacion.xml")) Then
                        cuentaAnterior = New CCuentaExplotacion(Me.Tipo, Me.PeriodoTributario, sNifAnterior, Me.m_Nombre & "(Anterior)", Me.Direccion, Me.codPostal, Me.Ciudad, Me.Provincia)
                    Else
                        Try
                            Dim docXML As New XmlDocument
                            docXML.Load(System.IO.Path.Combine(System.IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, sNifAnterior), "datoscuentaexplotacion.xml"))

                            ' The XML constructor receives the first child of the root element.
                            ' Any load or parse error falls back to the copied account.
                            cuentaAnterior = New CCuentaExplotacion(docXML.DocumentElement.FirstChild)
                        Catch
                            cuentaAnterior = New CCuentaExplotacion(Me.Tipo, Me.PeriodoTributario, sNifAnterior, Me.m_Nombre & "(Anterior)", Me.Direccion, Me.codPostal, Me.Ciudad, Me.Provincia)
                        End Try
                    End If

                    ' Merges the shared list with stored accounts. With no list in memory, the
                    ' stored set is used as is. Otherwise stored accounts are appended only when
                    ' neither their NIF nor their name is already present. The old-ID account is
                    ' then added and the list saved.
                    Dim cuentasExp As ColCuentasExplotacion
                    If CUserFact.m_CuentasExplotacion Is Nothing Then
                        CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion
                    Else
                        cuentasExp = M_Utilidades.ObtenerCuentasExplotacion
                        For Each cta In cuentasExp
                            If Not CUserFact.m_CuentasExplotacion.Contains(cta.NIF) AndAlso Not M_Utilidades.ColeccionContieneCuentaExplotacionConNombre(CUserFact.m_CuentasExplotacion, cta.Nombre) Then
                                CUserFact.m_CuentasExplotacion.Add(cta)
                            End If
                        Next
                    End If

                    CUserFact.m_CuentasExplotacion.Add(cuentaAnterior)
                    M_Utilidades.GuardarCuentasExplotacion(CUserFact.m_CuentasExplotacion)
                Else
                    ' Same merge as above, but in place: when a list is already in memory,
                    ' nuevasCuentas is that same object, so added entries appear in
                    ' CUserFact.m_CuentasExplotacion as well.
                    Dim nuevasCuentas As ColCuentasExplotacion
                    If CUserFact.m_CuentasExplotacion IsNot Nothing Then
                        nuevasCuentas = CUserFact.m_CuentasExplotacion
                        Dim cuentasGuardadas = M_Utilidades.ObtenerCuentasExplotacion
                        For Each cuentaGuardada In cuentasGuardadas
                            If Not nuevasCuentas.Contains(cuentaGuardada.NIF) AndAlso Not M_Utilidades.ColeccionContieneCuentaExplotacionConNombre(nuevasCuentas, cuentaGuardada.Nombre) Then
                                nuevasCuentas.Add(cuentaGuardada)
                            End If
                        Next
                    Else
                        nuevasCuentas = M_Utilidades.ObtenerCuentasExplotacion
                    End If

                    ' Drops other accounts that already carry the new tax ID under a different
                    ' name, so the saved set keeps only entries named like this account for that
                    ' ID.
                    For Each cta As CCuentaExplotacion In nuevasCuentas
                        If cta.NIF = Me.m_NIF AndAlso cta.Nombre <> Me.Nombre Then
                            nuevasCuentas.Remove(cta)
                        End If
                    Next
                    M_Utilidades.GuardarCuentasExplotacion(nuevasCuentas)

                    ' When a list was already in memory, nuevasCuentas is that same object. It is
                    ' reloaded from storage after saving so it matches what was written.
                    If CUserFact.m_CuentasExplotacion IsNot Nothing Then
                        CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion
                    End If
                End If

            Else
                ' No category could be switched: m_NIF is unchanged, and m_UltimaExcepcion is not
                ' set for this code.
                Return 3
            End If
            Return iRet
        End Function

#Region "Constructurires de carga de datos de la bbdd de trabajo"
        ''' <summary>
        ''' Column names are matched case-insensitively, and unknown columns are ignored. Each
        ''' column is assigned in its own Try, so a value that fails conversion leaves that field at
        ''' its default and loading continues with the next column. Like the XML constructor, this
        ''' bypasses the property setters.
        ''' </summary>
        Friend Sub New(datareader As SQLiteDataReader)

            For i As Integer = 0 To datareader.FieldCount - 1
                Dim name As String = datareader.GetName(i)
                Dim value As Object = datareader.GetValue(i)
                Try
                    Select Case name.ToUpper
                        Case "ID"
                            Me.m_idbbdd = CInt(value)
                        Case "TIPO"
                            Me.m_Tipo = CInt(value)
                        Case "PERIODOTRIBUTARIO"
                            Me.m_PeriodoTributario = CInt(value)
                        Case "NOMBRE"
                            Me.m_Nombre = value
                        Case "NIF"
                            Me.m_NIF = value
                        Case "DIRECCION"
                            Me.m_Direccion = value
                        Case "CODPOSTAL"
                            Me.m_codPostal = value
                        Case "CIUDAD"
                            Me.m_Ciudad = value
                        Case "PROVINCIA"
                            Me.m_Provincia = value
                        Case "PAIS"
                            Me.m_Pais = value
                    End Select
                Catch ex As Exception

                End Try
            Next

        End Sub
#End Region


    End Class
End Namespace
