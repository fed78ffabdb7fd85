Imports System.Runtime.InteropServices

Namespace DLLCOM

<ComClass(CProveedor.ClassId, CProveedor.InterfaceId, CProveedor.EventsId)>
Public Class CProveedor
    Implements CEmpresa

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the class, its interface and its events to COM clients. Changing them
    ''' breaks clients registered against the current values.
    ''' </summary>
    Friend Const ClassId As String = "B6AF1306-C829-4455-B184-17008C83EEC0"
    Friend Const InterfaceId As String = "9353AC1F-A22A-452a-A941-011656916F10"
    Friend Const EventsId As String = "D03BCFAA-A124-4ab0-A63A-F7E88BEA5215"
#End Region

    ''' <summary>
    ''' The Friend fields are written directly by the loading constructors, which bypasses the Pais
    ''' normalization and the NIF change logic in the setters.
    ''' </summary>
    Friend m_Tipo As CEmpresa.Persona = CEmpresa.Persona.Juridica
    Friend m_NIF As String
    Friend m_Nombre As String
    Friend m_Direccion As String
    Friend m_codPostal As String
    Friend m_Ciudad As String
    Friend m_Provincia As String
    Friend m_Pais As String = "ESP - España"

#Region "Implementación de Empresa"
    ''' <summary>
    ''' Determina si el conjunto de datos se refieren a una persona fisica o jurídica
    ''' </summary>
    ''' <remarks>Utiliz el enumerado Persona. Establece los datos requeridos o no dependiendo de esta propiedad.</remarks>
    Property Tipo() As CEmpresa.Persona Implements CEmpresa.Tipo
        Get
            Return m_Tipo
        End Get
        Set(ByVal value As CEmpresa.Persona)
            m_Tipo = value
        End Set
    End Property


    ''' <summary>
    ''' Tributary Identification Number / Número fiscal. Obligatorio
    ''' </summary>
    ''' 
    Property NIF() As String Implements CEmpresa.NIF
        Get
            Return m_NIF
        End Get
        Set(ByVal value As String)
            ' The first value is stored as given. Once a NIF exists, a new value goes through
            ' CambiarNIF with bForzar, so no CIF/NIF check is made but the database, supplier
            ' lists and dictionary are updated. The outcome is visible only through the NIF itself
            ' and UltimaExcepcion; an empty value leaves the NIF unchanged.
            If String.IsNullOrEmpty(m_NIF) Then
                m_NIF = value
            Else
                CambiarNIF(value, True)
            End If
        End Set
    End Property

    Property Nombre() As String Implements CEmpresa.Nombre
        Get
            Return m_Nombre
        End Get
        Set(ByVal value As String)
            m_Nombre = value
        End Set
    End Property

    Property Direccion() As String Implements CEmpresa.Direccion
        Get
            Return m_Direccion
        End Get
        Set(ByVal value As String)
            m_Direccion = value
        End Set
    End Property

    Property codPostal() As String Implements CEmpresa.codPostal
        Get
            Return m_codPostal
        End Get
        Set(ByVal value As String)
            m_codPostal = value
        End Set
    End Property

    Property Ciudad() As String Implements CEmpresa.Ciudad
        Get
            Return m_Ciudad
        End Get
        Set(ByVal value As String)
            m_Ciudad = value
        End Set
    End Property

    Property Provincia() As String Implements CEmpresa.Provincia
        Get
            Return m_Provincia
        End Get
        Set(ByVal value As String)
            m_Provincia = value
        End Set
    End Property

    Property Pais() As String Implements CEmpresa.Pais
        Get
            Return m_Pais
        End Get
        Set(ByVal value As String)
            ' The setter normalizes the value through ObtenerPais. The XML and database loaders
            ' write m_Pais directly and keep the text as stored.
            m_Pais = M_Utilidades.ObtenerPais(value)
        End Set
    End Property
#End Region


    ''' <summary>
    ''' These names are matched as XML attribute names, XML element names and database column names
    ''' by the three loading constructors, so renaming one changes all three formats.
    ''' </summary>
    Friend Const C_TIENEFACTREG As String = "TIENEFACTREG"

    Public Property TieneFactReg() As Boolean
        Get
            Return m_TieneFactReg
        End Get
        Set(ByVal value As Boolean)
            m_TieneFactReg = value
        End Set
    End Property
    Private m_TieneFactReg As Boolean = False


    Friend Const C_FACT_IVA_GENERAL As String = "FACTIVAGENERAL"

    ''' <summary>
    ''' Determina el número de columna que tiene los valores de iva general, cuando se obtienen con OCR
    ''' </summary>
    Public Property FactIvaGeneral() As Integer
        Get
            Return m_FactIvaGeneral
        End Get
        Set(ByVal value As Integer)
            m_FactIvaGeneral = value
        End Set
    End Property
    ''' <summary>
    ''' Column numbers default to 1 for the three IVA rates and to 0 for exempt base, retention and
    ''' retention percentage. Loaders overwrite only the values they find.
    ''' </summary>
    Private m_FactIvaGeneral As Integer = 1

    Friend Const C_FACT_IVA_REDUCIDO As String = "FACTIVAREDUCIDO"
    ''' <summary>
    ''' Determina el número de columna que tiene los valores de iva redcucido, cuando se obtienen con OCR
    ''' </summary>
    Public Property FactIvaReducido() As Integer
        Get
            Return m_FactIvaReducido
        End Get
        Set(ByVal value As Integer)
            m_FactIvaReducido = value
        End Set
    End Property
    Private m_FactIvaReducido As Integer = 1

    Friend Const C_FACT_IVA_SUPERREDUCIDO As String = "FACTIVASUPERREDUCIDO"
    ''' <summary>
    ''' Determina el número de columna que tiene los valores de iva super redcucido, cuando se obtienen con OCR
    ''' </summary>
    Public Property FactIvaSuperReducido() As Integer
        Get
            Return m_FactIvaSuperReducido
        End Get
        Set(ByVal value As Integer)
            m_FactIvaSuperReducido = value
        End Set
    End Property
    Private m_FactIvaSuperReducido As Integer = 1

    Friend Const C_FACT_PORCENTAJE_RETENCION As String = "FACTPORCENTAJERETENCION"
    ''' <summary>
    ''' Determina el número de columna que tiene los valores de retencion que realiza el cliente (si son porcentajes) cuando se obtienen con OCR
    ''' </summary>
    Public Property FactPorcentajeRetencion() As Integer
        Get
            Return m_FactPorcentajeRetencion
        End Get
        Set(ByVal value As Integer)
            m_FactPorcentajeRetencion = value
        End Set
    End Property
    Private m_FactPorcentajeRetencion As Integer = 0


    Friend Const C_FACT_RETENCION As String = "FACTRETENCION"
    ''' <summary>
    ''' Determina el número de columna que tiene los valores de retencion que realiza el cliente cuando se obtienen con OCR
    ''' </summary>
    Public Property FactRetencion() As Integer
        Get
            Return m_FactRetencion
        End Get
        Set(ByVal value As Integer)
            m_FactRetencion = value
        End Set
    End Property
    Private m_FactRetencion As Integer = 0

    Friend Const C_FACT_BASE_EXENTA As String = "FACTBASEEXENTA"
    ''' <summary>
    ''' Determina el número de columna que tiene los valores de base exenta cuando se obtienen con OCR
    ''' </summary>
    Public Property FactBaseExenta() As Integer
        Get
            Return m_FactBaseExenta
        End Get
        Set(ByVal value As Integer)
            m_FactBaseExenta = value
        End Set
    End Property
    Private m_FactBaseExenta As Integer = 0

    Friend Const C_FACT_FORMATO_NUMERO As String = "FACTFORMATONUMERO"
    ''' <summary>
    ''' Determina el formato de los numeros (, o . según se usen en el país que emita las facturas del proveedor)
    ''' </summary>
    Public Property FactFormatoNumero() As String
        Get
            Return m_FactFormatoNumero
        End Get
        Set(ByVal value As String)
            m_FactFormatoNumero = value
        End Set
    End Property
    Private m_FactFormatoNumero As String = ""

    Friend Const C_FACT_FORMATO_FECHA As String = "FACTFORMATOFECHA"
    ''' <summary>
    ''' Determina el formato de las fechas o . según se usen en el país que emita las facturas del proveedor)
    ''' </summary>
    Public Property FactFormatoFecha() As String
        Get
            Return m_FactFormatoFecha
        End Get
        Set(ByVal value As String)
            m_FactFormatoFecha = value
        End Set
    End Property
    Private m_FactFormatoFecha As String = ""

    Friend Const C_FACT_PAG_TOTAL As String = "FACTPAGTOTAL"
    ''' <summary>
    ''' Determina el total que hay que pagar con esa factura obtenida por OCR
    ''' </summary>
    Public Property FactPagTotal() As String
        Get
            Return m_FactPagTotal
        End Get
        Set(ByVal value As String)
            m_FactPagTotal = value
        End Set
    End Property
    Private m_FactPagTotal As String = ""


    Friend Const C_FILTRO_OCR As String = "FILTROOCR"
    ''' <summary>
    ''' Si tiene filtro se usa para saber si es de ese proveedor. Es el porcentaje de conicidencia para considerar una factura de este proveedor
    ''' </summary>
    Public Property FiltroOCR As Integer
        Get
            Return m_FiltroOCR
        End Get
        Set(value As Integer)
            m_FiltroOCR = value
        End Set
    End Property
    ''' <summary>
    ''' The default match threshold is 10 percent.
    ''' </summary>
    Private m_FiltroOCR As Integer = 10

    ''' <summary>
    ''' Identificador del cliente en la base de datos.
    ''' </summary>
    ''' <remarks>Este valor no se utiliza hasta que no se carga el elemento de la base de datos. Durante ella se asigna.</remarks>
    Public Property idBBDD() As Integer
        Get
            Return m_idbbdd
        End Get
        Set(ByVal value As Integer)
            m_idbbdd = value
        End Set
    End Property
    Private m_idbbdd As Integer

    ''' <summary>
    ''' Ha sido modificado en la base de datos. Se utiliza cuando el control remoto está activado
    ''' </summary>
    ''' <remarks>Este valor no se utiliza hasta que no se carga el elemento de la base de datos. Durante ella se asigna.</remarks>
    Public Property Modificado() As Integer
        Get
            Return m_modificado
        End Get
        Set(ByVal value As Integer)
            m_modificado = value
        End Set
    End Property
    Private m_modificado As Integer

    ''' <summary>
    ''' Si tiene valor, ha sido eliminado en la base de datos remota. Solo se utiliza si el control remoto está activado
    ''' </summary>
    ''' <remarks>Este valor no se utiliza hasta que no se carga el elemento de la base de datos. Durante ella se asigna.</remarks>
    Public Property Eliminado() As Integer
        Get
            Return m_eliminado
        End Get
        Set(ByVal value As Integer)
            m_eliminado = value
        End Set
    End Property
    Private m_eliminado As Integer

    ''' <summary>
    ''' Ha sido añadido en la base de datos remota. 
    ''' </summary>
    ''' <remarks>Solo se utiliza si el control remoto esta activado</remarks>
    Public Property Annadido() As Integer
        Get
            Return m_annadido
        End Get
        Set(ByVal value As Integer)
            m_annadido = value
        End Set
    End Property
    Private m_annadido As Integer

    Private m_UltimaExcepcion As String
    ''' <summary>
    ''' Obtiene el último error producido al Cambiar el Nif.
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion() As String
        Get
            ' Reading returns the stored message and clears it in the Finally block, so a second
            ' read gives an empty string.
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property

    Private Excepciones As String() = New String() {"Éxito", "No se ha introducidp Número de Identificación Fiscal", _
                                                    "Número de Identificación Fiscal nó válido", "Excepción al cambiar el Nif, no se ha podido llevar a cabo la operación"}
    ''' <summary>
    ''' Obtiene la descripción de la excepción.
    ''' </summary>
    ''' <param name="Codigo">Número de código de la excepción</param>
    ''' <returns>Descripción de la excepción</returns>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String
        ' Code 500 stands for a message not in Excepciones and returns it through UltimaExcepcion,
        ' which clears it. Any other code indexes Excepciones directly, so only 0 to 3 are valid
        ' and other codes throw IndexOutOfRangeException.
        If Codigo = 500 Then
            Return UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function

    ''' <summary>
    ''' Obtiene la convenciona numérica de una excepción
    ''' </summary>
    ''' <param name="strExcepcion">Texto descriptivo de la excepción que desea consultarse</param>
    ''' <returns>un Integer con el código.</returns>
    ''' <remarks></remarks>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
        ' Inverse of the other overload. Nothing or empty gives 0, a known message gives its
        ' index, and any other text is stored and mapped to 500. For example, CasoExcepcion("x")
        ' returns 500, and then CasoExcepcion(500) returns "x" once.
        If String.IsNullOrEmpty(strExcepcion) Then
            Return 0
        Else
            Dim pos As Integer = Array.IndexOf(Excepciones, strExcepcion)
            If pos > -1 Then
                Return pos
            Else
                m_UltimaExcepcion = strExcepcion
                Return 500
            End If
        End If
    End Function


    ''' <summary>
    ''' Compara dos proveedores. Solo se tiene en cuenta el id fiscal
    ''' </summary>
    ''' <param name="emp">Una instancia</param>
    ''' <param name="emp2">La otra instancia</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Shared Overloads Operator =(ByVal emp As CProveedor, ByVal emp2 As CProveedor) As Boolean
        ' Equality uses only the NIF, trimmed and case-insensitive, so entries with different
        ' names but the same NIF are equal. If either side is Nothing the result is False, so even
        ' Nothing = Nothing is False and Nothing <> Nothing is True. When neither side is Nothing,
        ' both NIFs must be set.
        If emp IsNot Nothing AndAlso emp2 IsNot Nothing Then Return (emp.NIF.ToUpper.Trim = emp2.NIF.ToUpper.Trim)
        Return False
    End Operator

    ''' <summary>
    ''' Compara dos proveedores. Solo se tiene en cuenta el id fiscal
    ''' </summary>
    ''' <param name="emp">Una instancia</param>
    ''' <param name="emp2">La otra instancia</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Shared Overloads Operator <>(ByVal emp As CProveedor, ByVal emp2 As CProveedor) As Boolean
        Return Not emp = emp2
    End Operator


    ''' <summary>
    ''' Devuelve el NIF / CIF
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' Returns "" rather than Nothing while no NIF is set.
        If m_NIF Is Nothing Then Return "" Else Return m_NIF
    End Function

    ''' <summary>
    ''' Writes the emitter form read by New(nod, True). Type and residence are written as integers.
    ''' Only type, residence, NIF, name and address fields are written; Pais, the OCR settings and
    ''' the accounts are not, so an element written here and read back gets their defaults. Any
    ''' exception is logged and Nothing is returned.
    ''' </summary>
    Friend Function GetXML(ByVal documentoXML As System.Xml.XmlDocument) As System.Xml.XmlElement
        Try
            Dim nod As System.Xml.XmlNode = documentoXML.CreateElement("EMISOR")
            nod.AppendChild(documentoXML.CreateElement("TIPOPERSONA"))
            nod("TIPOPERSONA").InnerText = CInt(Me.Tipo)

            nod.AppendChild(documentoXML.CreateElement("TIPORESIDENCIA"))
            nod("TIPORESIDENCIA").InnerText = CInt(Me.TipoResidencia)

            nod.AppendChild(documentoXML.CreateElement("NIF"))
            nod("NIF").InnerText = Me.NIF

            nod.AppendChild(documentoXML.CreateElement("NOMBRE"))
            nod("NOMBRE").InnerText = Me.Nombre

            nod.AppendChild(documentoXML.CreateElement("DIRECCION"))
            nod("DIRECCION").InnerText = Me.Direccion

            nod.AppendChild(documentoXML.CreateElement("CODPOSTAL"))
            nod("CODPOSTAL").InnerText = Me.codPostal

            nod.AppendChild(documentoXML.CreateElement("CIUDAD"))
            nod("CIUDAD").InnerText = Me.Ciudad

            nod.AppendChild(documentoXML.CreateElement("PROVINCIA"))
            nod("PROVINCIA").InnerText = Me.Provincia

            Return nod
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
        Return Nothing
    End Function

    Public Sub New()
        ' ChangeCulture sets the current thread's culture to es-ES, so later culture-dependent
        ' conversions and formatting on that thread follow Spanish rules. The other supplier
        ' constructors do not call it.
        My.Application.ChangeCulture("es-ES")
    End Sub

    ''' <summary>
    ''' Construye un elemento a partir de un nodo del XML
    ''' </summary>
    ''' <param name="nod">Nodo </param>
    ''' <remarks>El elemento se construye asumiendo que se ha validado el XML
    ''' Si se desconoce alguna propiedad la omite.</remarks>
    Friend Sub New(ByVal nod As System.Xml.XmlNode)
        ' Reads the attribute form, the only one that carries accounts.
        Me.New(nod, False)
    End Sub

    ''' <summary>
    ''' Construye un elemento a partir de un nodo del XML
    ''' </summary>
    ''' <param name="nod">Nodo </param>
    ''' <param name="bEsEmisor">Indica si se está tratando con el nodo que representa al emisor o receptor</param>
    ''' <remarks>El elemento se construye asumiendo que se ha validado el XML
    ''' Si se desconoce alguna propiedad la omite.</remarks>
    Friend Sub New(ByVal nod As System.Xml.XmlNode, ByVal bEsEmisor As Boolean)
        ' Two XML shapes are read. The default form (bEsEmisor False) holds every value as an
        ' attribute, matched case-insensitively, plus a CUENTAS child with the accounts. Any
        ' failure there is swallowed: the values read so far are kept and the rest are skipped,
        ' accounts included.
        If Not bEsEmisor Then
            Try
                For Each attr As System.Xml.XmlAttribute In nod.Attributes
                    Select Case attr.Name.ToUpper
                        Case "TIPO"
                            m_Tipo = CInt(attr.Value)
                        Case "TIPORESIDENCIA"
                            m_TipoResidencia = CInt(attr.Value)
                        Case "NOMBRE"
                            m_Nombre = attr.Value
                        Case "NIF"
                            m_NIF = attr.Value
                        Case "DIRECCION"
                            m_Direccion = attr.Value
                        Case "CODPOSTAL"
                            m_codPostal = attr.Value
                        Case "CIUDAD"
                            m_Ciudad = attr.Value
                        Case "PROVINCIA"
                            m_Provincia = attr.Value
                        Case "PAIS"
                            m_Pais = attr.Value
                        Case C_TIENEFACTREG
                            m_TieneFactReg = attr.Value
                        Case C_FACT_IVA_GENERAL
                            m_FactIvaGeneral = attr.Value
                        Case C_FACT_IVA_REDUCIDO
                            m_FactIvaReducido = attr.Value
                        Case C_FACT_IVA_SUPERREDUCIDO
                            m_FactIvaSuperReducido = attr.Value
                        Case C_FACT_FORMATO_NUMERO
                            m_FactFormatoNumero = attr.Value
                        Case C_FACT_FORMATO_FECHA
                            m_FactFormatoFecha = attr.Value
                        Case C_FACT_PAG_TOTAL
                            m_FactPagTotal = attr.Value
                        Case C_FILTRO_OCR
                            m_FiltroOCR = attr.Value
                        Case C_FACT_BASE_EXENTA
                            m_FactBaseExenta = attr.Value
                        Case C_FACT_RETENCION
                            m_FactRetencion = attr.Value
                        Case C_FACT_PORCENTAJE_RETENCION
                            m_FactPorcentajeRetencion = attr.Value

                    End Select
                Next

                'Cuentas:
                If nod("CUENTAS") IsNot Nothing AndAlso nod("CUENTAS").HasChildNodes Then
                    Dim numCuentas As Integer = 0
                    For Each nod2 As System.Xml.XmlNode In nod("CUENTAS").ChildNodes
                        If nod2.Attributes("ccc") IsNot Nothing Then
                            ' The array grows by one for each child with a ccc attribute. Children
                            ' without it are skipped and leave no gaps.
                            ReDim Preserve m_Cuentas(numCuentas)
                            Dim bFact As Boolean
                            ' A missing factoring attribute means False. Text that Boolean.Parse
                            ' rejects throws, and through the outer Catch this ends the account
                            ' loading.
                            If nod2.Attributes("factoring") IsNot Nothing Then bFact = Boolean.Parse(nod2.Attributes("factoring").Value)
                            m_Cuentas(numCuentas) = New CCodigoCuentaCliente(nod2.Attributes("ccc").Value, bFact)
                            numCuentas += 1
                        End If
                    Next
                End If
            Catch
            End Try

        Else
            ' The emitter form, which matches GetXML, holds values as child elements matched by
            ' exact, case-sensitive local name. Accounts are not read here. This branch has no
            ' Try, so text that fails CInt or CBool throws out of the constructor.
            For Each nod2 As System.Xml.XmlNode In nod.ChildNodes
                Dim strnodoName As String = nod2.LocalName
                Select Case strnodoName
                    Case "TIPOPERSONA"
                        m_Tipo = CInt(nod2.InnerText)
                    Case "TIPORESIDENCIA"
                        m_TipoResidencia = CInt(nod2.InnerText)
                    Case "NOMBRE"
                        m_Nombre = nod2.InnerText
                    Case "NIF"
                        m_NIF = nod2.InnerText
                    Case "DIRECCION"
                        m_Direccion = nod2.InnerText
                    Case "CODPOSTAL"
                        m_codPostal = nod2.InnerText
                    Case "CIUDAD"
                        m_Ciudad = nod2.InnerText
                    Case "PROVINCIA"
                        m_Provincia = nod2.InnerText
                    Case "PAIS"
                        m_Pais = nod2.InnerText
                    Case C_TIENEFACTREG
                        m_TieneFactReg = CBool(nod2.InnerText)
                    Case C_FACT_IVA_GENERAL
                        m_FactIvaGeneral = CInt(nod2.InnerText)
                    Case C_FACT_IVA_REDUCIDO
                        m_FactIvaReducido = CInt(nod2.InnerText)
                    Case C_FACT_IVA_SUPERREDUCIDO
                        m_FactIvaSuperReducido = CInt(nod2.InnerText)
                    Case C_FACT_FORMATO_NUMERO
                        m_FactFormatoNumero = nod2.InnerText
                    Case C_FACT_FORMATO_FECHA
                        m_FactFormatoFecha = nod2.InnerText
                    Case C_FACT_PAG_TOTAL
                        m_FactPagTotal = nod2.InnerText
                    Case C_FILTRO_OCR
                        m_FiltroOCR = CInt(nod2.InnerText)
                    Case C_FACT_BASE_EXENTA
                        m_FactBaseExenta = CInt(nod2.InnerText)
                    Case C_FACT_RETENCION
                        m_FactRetencion = CInt(nod2.InnerText)
                    Case C_FACT_PORCENTAJE_RETENCION
                        m_FactPorcentajeRetencion = CInt(nod2.InnerText)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Crea una instancia del proveedor asignándole solo los valores requeridos.
    ''' </summary>
    ''' <param name="Tipo">Si se asigna NonType asume que es una persona Física</param>
    ''' <param name="TipoResidencia">El tipo de envio se calculará en el momento de serialización según las validaciones establecidas por l'VAT o wrapper.</param>
    ''' <param name="NIF">Formato exigido dependiendo del país. NATIONALTAXIDENTIFIER.</param>
    ''' <param name="Nombre">Son necesarios name y surname (firstname en V3.2) para persona física y name (FirstName en V3.2) para jurídica</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal TipoResidencia As Residencia, ByVal NIF As String, ByVal Nombre As String)
        'Todos los requeridos
        Me.Tipo = Tipo
        Me.TipoResidencia = TipoResidencia
        ' Assigned to the field so that building an instance never goes through the NIF setter and
        ' CambiarNIF.
        m_NIF = NIF
        Me.Nombre = Nombre
    End Sub
    ''' <summary>
    ''' Crea una instancia del proveedor asignándole valores requeridos y alguna información adicional.
    ''' </summary>
    ''' <param name="Tipo">Si se asigna NonType asume que es una persona Física</param>
    ''' <param name="TipoResidencia">El tipo de envio se calculará en el momento de serialización según las validaciones establecidas por l'VAT o wrapper.</param>
    ''' <param name="Nif">Formato exigido dependiendo del país. NATIONALTAXIDENTIFIER.</param>
    ''' <param name="Nombre">Son necesarios name y surname (firstname en V3.2) para persona física y name (FirstName en V3.2) para jurídica</param>
    ''' <param name="Direccion">Dirección addressInSpain address</param> 
    ''' <param name="CodPostal">postCode postCodeInSpain</param>
    ''' <param name="Ciudad">town townInSpain</param> 
    ''' <param name="Provincia">province provinceInSpain</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal TipoResidencia As Residencia, ByVal Nif As String, ByVal Nombre As String, ByVal Direccion As String, ByVal CodPostal As String, ByVal Ciudad As String, ByVal Provincia As String)
        Me.New(Tipo, TipoResidencia, Nif, Nombre)
        Me.Direccion = Direccion
        Me.codPostal = CodPostal
        Me.Ciudad = Ciudad
        Me.Provincia = Provincia
        ' This overload always sets the country to "ESP - España" through the Pais setter, so the
        ' value passes through ObtenerPais.
        Me.Pais = "ESP - España"
    End Sub
    ''' <summary>
    ''' Crea una instancia del proveedor asignándole valores requeridos y alguna información adicional.
    ''' </summary>
    ''' <param name="Tipo">Si se asigna NonType asume que es una persona Física</param>
    ''' <param name="TipoResidencia">El tipo de envio se calculará en el momento de serialización según las validaciones establecidas por l'VAT o wrapper.</param>
    ''' <param name="Nif">Formato exigido dependiendo del país. NATIONALTAXIDENTIFIER.</param>
    ''' <param name="Nombre">Son necesarios name y surname (firstname en V3.2) para persona física y name (FirstName en V3.2) para jurídica</param>
    ''' <param name="Direccion">Dirección addressInSpain address</param> 
    ''' <param name="CodPostal">postCode postCodeInSpain</param>
    ''' <param name="Ciudad">town townInSpain</param> 
    ''' <param name="Provincia">province provinceInSpain</param>
    ''' <param name="Pais">country</param> 
    ''' <remarks></remarks>
    Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal TipoResidencia As Residencia, ByVal Nif As String, ByVal Nombre As String, ByVal Direccion As String, ByVal CodPostal As String, ByVal Ciudad As String, ByVal Provincia As String, ByVal Pais As String)
        Me.New(Tipo, TipoResidencia, Nif, Nombre)
        Me.Direccion = Direccion
        Me.codPostal = CodPostal
        Me.Ciudad = Ciudad
        Me.Provincia = Provincia
        Me.Pais = Pais
    End Sub

    ''' <summary>
    ''' FactBaseExenta, FactRetencion, FactPorcentajeRetencion and TieneFactReg are not parameters
    ''' here and keep their defaults.
    ''' </summary>
    Public Sub New(ByVal Tipo As CEmpresa.Persona, ByVal TipoResidencia As Residencia, ByVal Nif As String, ByVal Nombre As String, ByVal Direccion As String, ByVal CodPostal As String, ByVal Ciudad As String, ByVal Provincia As String, ByVal Pais As String, ByVal FactIvaGeneral As Integer, ByVal FactIvaReducido As Integer, ByVal FactIvaSuperReducido As Integer, ByVal FactFormatoNumero As String, ByVal FactFormatoFecha As String, ByVal FactPagTotal As String, ByVal FiltroOCR As Integer)
        Me.New(Tipo, TipoResidencia, Nif, Nombre)
        Me.Direccion = Direccion
        Me.codPostal = CodPostal
        Me.Ciudad = Ciudad
        Me.Provincia = Provincia
        Me.Pais = Pais
        Me.FactIvaGeneral = FactIvaGeneral
        Me.FactIvaReducido = FactIvaReducido
        Me.FactIvaSuperReducido = FactIvaSuperReducido
        Me.FactFormatoNumero = FactFormatoNumero
        Me.FactFormatoFecha = FactFormatoFecha
        Me.FactPagTotal = FactPagTotal
        Me.FiltroOCR = FiltroOCR
    End Sub

    Public Class CCodigoCuentaCliente
        Private m_Cuenta As String
        Public Property Cuenta() As String
            Get
                Return m_Cuenta
            End Get
            Set(ByVal value As String)
                m_Cuenta = value
            End Set
        End Property
        Private m_factoring As Boolean
        Public Property factoring() As Boolean
            Get
                Return m_factoring
            End Get
            Set(ByVal value As Boolean)
                m_factoring = value
            End Set
        End Property

        Public Sub New(ByVal sCuenta As String, ByVal bFactoring As Boolean)
            Me.Cuenta = sCuenta
            Me.factoring = bFactoring
            ' Creating an account also resets the thread culture to es-ES.
            My.Application.ChangeCulture("es-ES")
        End Sub

        ''' <summary>
        ''' Compara dos cuentas
        ''' </summary>
        ''' <param name="cuenta">Una instancia</param>
        ''' <param name="cuenta2">La otra instancia</param>
        ''' <returns>True o False</returns>
        ''' <remarks></remarks>
        Public Shared Overloads Operator =(ByVal cuenta As CCodigoCuentaCliente, ByVal cuenta2 As CCodigoCuentaCliente) As Boolean
            ' Compares only the account text, trimmed and case-insensitive; factoring is not
            ' compared. Neither operand nor its Cuenta may be Nothing.
            Return cuenta.Cuenta.Trim.ToUpper = cuenta2.Cuenta.Trim.ToUpper
        End Operator

        ''' <summary>
        ''' Compara dos cuentas
        ''' </summary>
        ''' <param name="cuenta">Una instancia</param>
        ''' <param name="cuenta2">La otra instancia</param>
        ''' <returns>True o False</returns>
        ''' <remarks></remarks>
        Public Shared Overloads Operator <>(ByVal cuenta As CCodigoCuentaCliente, ByVal cuenta2 As CCodigoCuentaCliente) As Boolean
            Return Not cuenta = cuenta2
        End Operator

        Public Overrides Function ToString() As String
            ' A 20-character account is shown in groups of 4, 4, 2 and 10 characters, with "F- "
            ' in front when it is factoring. For example, "12345678901234567890" becomes
            ' "1234-5678-90-1234567890". Any other length is returned unchanged.
            If Cuenta.Length = 20 Then
                If factoring Then
                    Return "F- " + Me.Cuenta.Substring(0, 4) + "-" + Me.Cuenta.Substring(4, 4) + "-" + Me.Cuenta.Substring(8, 2) + "-" + Me.Cuenta.Substring(10)
                Else
                    Return Me.Cuenta.Substring(0, 4) + "-" + Me.Cuenta.Substring(4, 4) + "-" + Me.Cuenta.Substring(8, 2) + "-" + Me.Cuenta.Substring(10)
                End If
            End If
            Return Cuenta
        End Function
    End Class

    ''' <summary>
    ''' Values are 0, 1 and 2 in this order and are written and read as integers in XML and the
    ''' database. Reordering or inserting members changes what stored records mean.
    ''' </summary>
    Enum Residencia
        Extranjero
        UnionEuropea
        Residente
    End Enum

    ''' <summary>
    ''' Determina si el proveedor es extranjero (TRUE) o residente / UE
    ''' </summary>
    Property TipoResidencia() As Residencia
        Get
            Return m_TipoResidencia
        End Get
        Set(ByVal value As Residencia)
            m_TipoResidencia = value
        End Set
    End Property
    Private m_TipoResidencia As Residencia = Residencia.Residente

    ''' <summary>
    ''' Cuentas que tiene asignado el cliente
    ''' </summary>
    Property Cuentas() As CCodigoCuentaCliente()
        Get
            ' Returns the internal array itself, or Nothing while no account has been added.
            ' Changes the caller makes to its elements change this supplier.
            Return m_Cuentas
        End Get
        Set(ByVal value As CCodigoCuentaCliente())
            m_Cuentas = value
        End Set
    End Property
    Private m_Cuentas() As CCodigoCuentaCliente

    ''' <summary>
    ''' Añade una nueva cuenta al cliente
    ''' </summary>
    ''' <param name="ccCuenta">Cuenta que se añade</param>
    ''' <remarks></remarks>
    Public Sub AddCuenta(ByVal ccCuenta As CCodigoCuentaCliente)
        ' Grows the array by one on each call without checking for duplicates, so the same account
        ' can be added twice.
        Dim num_cuentas As Integer = 0
        If m_Cuentas IsNot Nothing Then num_cuentas = m_Cuentas.Length
        ReDim Preserve m_Cuentas(num_cuentas)
        m_Cuentas(num_cuentas) = ccCuenta
    End Sub

    ''' <summary>
    ''' Permite eliminar una cuenta del cliente.
    ''' </summary>
    ''' <param name="sCuenta">Código de la cuenta</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Function EliminarCuenta(ByVal sCuenta As String) As Boolean
        ' Removes only the first account whose text matches after trimming and ignoring case.
        ' Inner spaces count here, unlike in ContieneCuenta(String). The match is set to Nothing,
        ' and the array is then resized to the bound EliminarNulos returns.
        If If(m_Cuentas Is Nothing, False, m_Cuentas.Length > 0) Then
            Dim i As Integer = 0
            For Each ccdat As CCodigoCuentaCliente In m_Cuentas
                If ccdat.Cuenta.Trim.ToUpper = sCuenta.Trim.ToUpper Then
                    m_Cuentas(i) = Nothing
                    ReDim Preserve m_Cuentas(GartaRia.M_Arrays.EliminarNulos(m_Cuentas))
                    Return True
                End If
                i += 1
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Permite eliminar una cuenta del cliente.
    ''' </summary>
    ''' <param name="ind">Indice del elemento</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Function EliminarCuenta(ByVal ind As Integer) As Boolean
        ' ind is zero-based. An index at or past the end, or a supplier with no accounts, returns
        ' False with nothing changed.
        If If(m_Cuentas Is Nothing, False, m_Cuentas.Length > ind) Then
            m_Cuentas(ind) = Nothing
            ReDim Preserve m_Cuentas(GartaRia.M_Arrays.EliminarNulos(m_Cuentas))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Indica si el cliente contiene una cuenta
    ''' </summary>
    ''' <param name="sCuenta">Cuenta que se desea buscar</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Function ContieneCuenta(ByVal sCuenta As CCodigoCuentaCliente) As Boolean
        ' Compares through the CCodigoCuentaCliente = operator, so only the account text counts,
        ' trimmed and case-insensitive, and the factoring flag is ignored. Neither sCuenta nor any
        ' stored slot may be Nothing.
        If m_Cuentas IsNot Nothing AndAlso m_Cuentas.Length > 0 Then
            Dim i As Integer = 0
            For Each ccCuenta As CCodigoCuentaCliente In m_Cuentas
                If ccCuenta = sCuenta Then Return True
                i += 1
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Indica si el cliente contiene una cuenta
    ''' </summary>
    ''' <param name="sCuenta">Cuenta que se desea buscar</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Function ContieneCuenta(ByVal sCuenta As String) As Boolean
        ' Spaces anywhere and case are ignored, so "1234 5678" matches a stored "12345678". Empty
        ' slots and accounts with no text are skipped. sCuenta must not be Nothing.
        If m_Cuentas IsNot Nothing AndAlso m_Cuentas.Length > 0 Then
            For Each ccCuenta As CCodigoCuentaCliente In m_Cuentas
                If ccCuenta IsNot Nothing Then
                    If ccCuenta.Cuenta IsNot Nothing Then
                        If ccCuenta.Cuenta.Trim.ToUpper.Replace(" ", "") = sCuenta.Trim.ToUpper.Replace(" ", "") Then Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Obtiene una cuenta en particular
    ''' </summary>
    ''' <param name="sCuenta">Cuenta que se desea obtener. Completa</param>
    ''' <returns>Un ccCuenta</returns>
    ''' <remarks></remarks>
    Public Function ObtenCuenta(ByVal sCuenta As String) As CCodigoCuentaCliente
        If m_Cuentas IsNot Nothing AndAlso m_Cuentas.Length > 0 Then
            Dim i As Integer = 0
            For Each ccCuenta As CCodigoCuentaCliente In m_Cuentas
                If ccCuenta.Cuenta.Trim.ToUpper = sCuenta.Trim.ToUpper Then Return ccCuenta
                i += 1
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Obtiene una cuenta en particular
    ''' </summary>
    ''' <param name="empieza">Texto por el que empieza</param>
    ''' <param name="cuent">Ccuenta devuelta, en su caso.</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Function ObtenCuentaEmpezandoPor(ByVal empieza As String, ByRef cuent As CCodigoCuentaCliente) As Boolean
        ' Only the first four characters of each account are compared, so every stored account
        ' needs at least four characters. An empieza longer than four characters after trimming
        ' never matches; "1234" matches "12345678901234567890".
        If m_Cuentas IsNot Nothing AndAlso m_Cuentas.Length > 0 AndAlso Not String.IsNullOrEmpty(empieza) AndAlso empieza.Length > 3 Then
            Dim i As Integer = 0
            For Each ccCuenta As CCodigoCuentaCliente In m_Cuentas
                If ccCuenta.Cuenta.Substring(0, 4).Trim.ToUpper = empieza.Trim.ToUpper Then
                    cuent = ccCuenta
                    Return True
                End If
                i += 1
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Obtiene una cuenta en particular
    ''' </summary>
    ''' <param name="acaba">Texto por el que acaba</param>
    ''' <param name="cuent">Ccuenta devuelta, en su caso.</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Public Function ObtenCuentaAcabandoPor(ByVal acaba As String, ByRef cuent As CCodigoCuentaCliente) As Boolean
        ' The text from index 13 onward is compared, so every stored account must be at least 13
        ' characters long. For a 20-character account this is the last 7 characters:
        ' "12345678901234567890" is matched by "4567890". acaba must be at least 7 characters and
        ' is compared whole.
        If m_Cuentas IsNot Nothing AndAlso m_Cuentas.Length > 0 AndAlso Not String.IsNullOrEmpty(acaba) AndAlso acaba.Length > 6 Then
            Dim i As Integer = 0
            For Each ccCuenta As CCodigoCuentaCliente In m_Cuentas
                If ccCuenta.Cuenta.Substring(13).Trim.ToUpper = acaba.Trim.ToUpper Then
                    cuent = ccCuenta
                    Return True
                End If
                i += 1
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when any invoice in a closed settlement period of any operating account has the current
    ''' NIF as its supplier. Every period and invoice is scanned. With no operating accounts loaded,
    ''' the result is False.
    ''' </summary>
    Private Function TienePeriodosCerrados() As Boolean
        If Not IsNothing(CUserFact.m_CuentasExplotacion) Then
            For Each CuentaExpl As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                Dim col As ColPeriodosLiquidacion = CUserFact.ObtenerPeriodosCerrados(CuentaExpl)
                For Each Periodo As CPeriodoLiquidacion In col
                    Dim colResultado As ColResultados = Periodo.ObtenerFacturas
                    For Each result As CResultado In colResultado
                        If result.Proveedor = Me.NIF Then
                            Return True
                        End If
                    Next
                Next
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Cambiamos el nif al proveedor a través de la base de datos
    ''' </summary>
    ''' <param name="sNIF">Nif que se cambia (pasado por referencia). Normalizado</param>
    ''' <returns>Constante numérica. 0 si todo ha ido bien; 1 si no se ha introducido Nif;2 si el Nif no es válido; 3 si algo ha salido mal en la modificación</returns>
    ''' <remarks>Se actualizan las facturas que tiene este proveedor asignado. Se actualizan los diccionarios. S actulaizan las rutas del OCR</remarks>
    Public Function CambiarNIF(ByRef sNIF As String) As Integer
        Return CambiarNIF(sNIF, False)
    End Function
    ''' <summary>
    ''' Changes the supplier's NIF and carries the change to stored invoices, the supplier lists and
    ''' the dictionary. Returns 0 on success, 1 for an empty NIF, 2 for a NIF that fails both the
    ''' CIF and NIF checks, and 3 when neither database update succeeds. Only codes 1 and 2 leave a
    ''' message in UltimaExcepcion. With bForzar the CIF/NIF checks are skipped. On 1, 2 and 3 m_NIF
    ''' keeps its old value.
    ''' </summary>
    Public Function CambiarNIF(ByRef sNif As String, ByVal bForzar As Boolean) As Integer
        Dim Devuelto As Integer = 0
        Dim NifOriginal As String = Me.NIF
        Dim bSoloAñadirNeuvoONoTokens As Boolean

        If String.IsNullOrEmpty(sNif) Then
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        Else
            ' sNif is passed by reference, so the caller's variable receives the normalized form
            ' from NIFCIF even when validation then fails.
            sNif = GartaRia.M_Arrays.NIFCIF(sNif)
            If Not bForzar AndAlso Not M_Utilidades.Verificar_CIF(sNif) AndAlso Not M_Utilidades.Verificar_NIF(sNif) Then
                m_UltimaExcepcion = Excepciones(2)
                Return 2
            Else

                'Realizamos los cambios en la base de datos
                If M_Utilidades.CambiarNIFProveedor(m_NIF, sNif, bSoloAñadirNeuvoONoTokens, "Factura Certificada") _
                Or M_Utilidades.CambiarNIFProveedor(m_NIF, sNif, bSoloAñadirNeuvoONoTokens, "Nota de Gasto Certificada") Then

                    'Tratamos la lista de proveedores. Si hay errores en la BBDD, los errores deberían ser graves.
                    'Lista de proveedores

                    If TienePeriodosCerrados() Then
                        ' If an invoice in a closed settlement period still carries this
                        ' supplier's NIF, the old NIF is kept as a separate supplier entry rather
                        ' than replaced. This instance loses its TieneFactReg mark, and the copy
                        ' created below takes it.
                        bSoloAñadirNeuvoONoTokens = True
                        TieneFactReg = False
                    End If
                    Dim emisor As CProveedor = Nothing

                    ' TienePeriodosCerrados and the CambiarNIFProveedor calls above both use m_NIF
                    ' as the old NIF, so they must run before this assignment. sNifAntes keeps the
                    ' old value for the "(Anterior)" copy and for the dictionary update.
                    Dim sNifAntes As String = m_NIF
                    m_NIF = sNif
                    If bSoloAñadirNeuvoONoTokens Then
                        ' The copy holds the old NIF and the same identity and address data, with
                        ' " (Anterior)" appended to the name. Its OCR column and format settings
                        ' are not copied and keep the class defaults.
                        emisor = New CProveedor(Me.Tipo, Me.TipoResidencia, sNifAntes, Nombre & " (Anterior)", Me.Direccion, Me.codPostal, Me.Ciudad, Me.Provincia, Me.Pais)
                        emisor.TieneFactReg = True

                        If CUserFact.m_Proveedores Is Nothing Then
                            CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores
                        Else
                            ' The in-memory list is merged with the database. A stored supplier is
                            ' added only when neither its NIF nor its name is already present.
                            ' Here it must also differ from the new copy in both NIF and name, so
                            ' the copy added below is not also pulled in from the database.
                            Dim cProvBAse As ColProveedores = M_Utilidades.ObtenerProveedores
                            For Each prov As CProveedor In cProvBAse
                                If Not CUserFact.m_Proveedores.Contains(prov.NIF) AndAlso Not M_Utilidades.ColeccionContieneProveedorConNombre(CUserFact.m_Proveedores, prov.Nombre) Then

                                    If Not String.Equals(prov.NIF, emisor.NIF) AndAlso Not String.Equals(prov.Nombre, emisor.Nombre) Then
                                        CUserFact.m_Proveedores.Add(prov)
                                    End If
                                End If
                            Next
                        End If
                        CUserFact.m_Proveedores.Add(emisor)
                        If CUserFact.ProveedoresSesion IsNot Nothing Then CUserFact.ProveedoresSesion.Add(emisor)
                        ' The whole list is saved, not only the changed entries.
                        M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
                    Else
                        If CUserFact.m_Proveedores Is Nothing Then
                            CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores
                        Else
                            Dim cProvBAse As ColProveedores = M_Utilidades.ObtenerProveedores
                            For Each prov As CProveedor In cProvBAse
                                If Not CUserFact.m_Proveedores.Contains(prov.NIF) AndAlso Not M_Utilidades.ColeccionContieneProveedorConNombre(CUserFact.m_Proveedores, prov.Nombre) Then
                                    CUserFact.m_Proveedores.Add(prov)
                                End If
                            Next
                        End If

                        '«Modificamos el proveedor anterior.»
                        For Each prv As CProveedor In CUserFact.m_Proveedores
                            ' Entries that already carry the new NIF under a different name are
                            ' dropped here and, below, from the session list. The entry with this
                            ' supplier's name stays.
                            If prv.NIF = m_NIF AndAlso prv.Nombre <> Me.Nombre Then
                                CUserFact.m_Proveedores.Remove(prv)
                            End If
                        Next
                        If CUserFact.ProveedoresSesion IsNot Nothing Then
                            For Each prov As CProveedor In CUserFact.ProveedoresSesion
                                If prov.NIF = m_NIF AndAlso prov.Nombre <> Me.Nombre Then
                                    CUserFact.ProveedoresSesion.Remove(prov)
                                End If
                            Next
                        End If

                        M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
                    End If

                    'Actualizamos el Diccionario:
                    M_Utilidades.CambiarNIFEnDiccionario(sNifAntes, (m_NIF.ToUpper))
                Else
                    ' Both CambiarNIFProveedor calls always run because they are joined with Or,
                    ' not OrElse, so invoices of both document types are updated. This code is
                    ' returned only when neither call reports success, and the in-memory NIF then
                    ' stays as it was.
                    Return 3
                End If

                ' Reached after the dictionary has been re-keyed from the old NIF to the
                ' upper-cased new one, in both branches.
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Constructor de proveedores
    ''' </summary>
    ''' <param name="dataReader">datos de conexión</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal dataReader As System.Data.SQLite.SQLiteDataReader)
        ' Builds a supplier from one row, matching column names case-insensitively and ignoring
        ' unknown ones. Each column has its own Try, so a value that fails its cast, such as a
        ' NULL read as DBNull, leaves that field at its default while loading continues. Values go
        ' straight into the fields, so Pais is not normalized.
        Dim total As Integer = dataReader.FieldCount - 1

        For i = 0 To total
            Dim nombcampo As String = dataReader.GetName(i)
            Dim valor As Object = dataReader.GetValue(i)
            Try

                Select Case nombcampo.ToUpper
                    Case "ID"
                        ' Among the constructors, only this one assigns idBBDD.
                        Me.m_idbbdd = CType(valor, Integer)
                    Case "TIPOPERSONA"
                        Me.m_Tipo = CType(valor, CEmpresa.Persona)
                    Case "TIPORESIDENCIA"
                        Me.m_TipoResidencia = CType(valor, CProveedor.Residencia)
                    Case "NOMBRE"
                        Me.m_Nombre = CType(valor, String)
                    Case "NIF"
                        Me.m_NIF = CType(valor, String)
                    Case "DIRECCION"
                        Me.m_Direccion = CType(valor, String)
                    Case "CODPOSTAL"
                        Me.m_codPostal = CType(valor, String)
                    Case "CIUDAD"
                        Me.m_Ciudad = CType(valor, String)
                    Case "PROVINCIA"
                        Me.m_Provincia = CType(valor, String)
                    Case "PAIS"
                        Me.m_Pais = CType(valor, String)
                    Case C_TIENEFACTREG
                        Me.m_TieneFactReg = CType(valor, Boolean)
                    Case C_FACT_IVA_GENERAL
                        Me.m_FactIvaGeneral = CType(valor, Integer)
                    Case C_FACT_IVA_REDUCIDO
                        Me.m_FactIvaReducido = CType(valor, Integer)
                    Case C_FACT_IVA_SUPERREDUCIDO
                        Me.m_FactIvaSuperReducido = CType(valor, Integer)
                    Case C_FACT_FORMATO_NUMERO
                        Me.m_FactFormatoNumero = CType(valor, String)
                    Case C_FACT_FORMATO_FECHA
                        Me.m_FactFormatoFecha = CType(valor, String)
                    Case C_FACT_PAG_TOTAL
                        Me.m_FactPagTotal = CType(valor, String)
                    Case C_FILTRO_OCR
                        Me.m_FiltroOCR = CType(valor, Integer)

                    Case C_FACT_BASE_EXENTA
                        Me.m_FactBaseExenta = CType(valor, Integer)
                    Case C_FACT_RETENCION
                        Me.m_FactRetencion = CType(valor, Integer)
                    Case C_FACT_PORCENTAJE_RETENCION
                        Me.m_FactPorcentajeRetencion = CType(valor, Integer)
                End Select
            Catch ex As Exception

            End Try
        Next
    End Sub
End Class

End Namespace
