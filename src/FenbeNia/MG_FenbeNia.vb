' Builds two module-level tables of function signatures, a basic one and an advanced one, each
' entry pairing a name with an ordered list of parameter types. CargarFunciones must run before
' the arrays are read, since they stay Nothing until then. The same name can appear several times
' with different type lists, so entries are told apart by name together with parameter types.
' Besides String and Int32, the types used are PririLia.ColItem and its by-reference form.
Imports Microsoft.VisualBasic

Module MG_FenbeNia

    Public Const C_LOGIN_USUARIO As String = "LoginUsuario"
    Public Const C_LOGOUT As String = "LogOut"
    Public Const C_CARGAR_DOCUMENTO As String = "CargarDocumento"
    Public Const C_CARGAR_CARPETA_DOCUMENTOS As String = "CargarCarpetaDocumentos"
    Public Const C_BUSCAR_DOCUMENTO As String = "BuscarDocumento"
    Public Const C_OPCIONES_BUSQUEDA As String = "OpcionesBusqueda"
    Public Const C_OBTENER_DOCUMENTO As String = "ObtenerDocumento"
    Public Const C_MENSAJE_EXCEPCION As String = "MensajeExcepcion"

    ''' <summary>
    ''' Because this is a Structure, a statement such as m_Funciones_Basicas(nitem).Nombre = ...
    ''' changes the array element itself, since an array element is a variable and not a copy.
    ''' TiposParametros keeps whatever array reference it is given.
    ''' </summary>
    Friend Structure S_Funciones
        Private m_Nombre As String
        Private m_TiposParametros() As Type

        Public Sub New(ByVal nombre As String, ByVal tipos() As Type)
            m_Nombre = nombre
            m_TiposParametros = tipos
        End Sub

        Public Property Nombre() As String
            Get
                Return (m_Nombre)
            End Get
            Set(ByVal Value As String)
                m_Nombre = Value
            End Set
        End Property

        Public Property TiposParametros() As Type()
            Get
                Return (m_TiposParametros)
            End Get
            Set(ByVal Value As Type())
                m_TiposParametros = Value
            End Set
        End Property

    End Structure

    ''' <summary>
    ''' Each call to CargarFunciones rebuilds this table with eight entries, indices 0 to 7. A
    ''' repeat call first trims it back to one element with ReDim Preserve and then grows it again,
    ''' so the contents come out the same.
    ''' </summary>
    Public m_Funciones_Basicas() As S_Funciones

    ''' <summary>
    ''' Filled by CargarFunciones with five entries, indices 0 to 4, using the same scheme as the
    ''' basic table.
    ''' </summary>
    Public m_Funciones_Avanzadas() As S_Funciones

    Public Sub CargarFunciones()
        Dim nitem As Integer = 0
        Dim tiposParam() As Type
        ' This instance is created only so that its runtime type can be read with GetType.
        Dim itm As New PririLia.ColItem
        Dim citm As New PririLia.CItem

        ' Each entry grows the array by one with ReDim Preserve, which keeps the entries already
        ' stored.
        ReDim Preserve m_Funciones_Basicas(nitem)

        m_Funciones_Basicas(nitem) = New S_Funciones
        m_Funciones_Basicas(nitem).Nombre = C_LOGIN_USUARIO
        ' ReDim without Preserve allocates a fresh array instead of reusing the old one. An
        ' earlier entry that holds the previous array therefore keeps its own type list when
        ' tiposParam is refilled for the next entry.
        ReDim tiposParam(3)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = System.Type.GetType("System.String")
        tiposParam(2) = System.Type.GetType("System.String")
        tiposParam(3) = System.Type.GetType("System.String")
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        ' LogOut gets no type list, so its TiposParametros stays Nothing rather than an empty
        ' array.
        m_Funciones_Basicas(nitem).Nombre = C_LOGOUT

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        m_Funciones_Basicas(nitem).Nombre = C_CARGAR_DOCUMENTO
        ReDim tiposParam(0)
        tiposParam(0) = System.Type.GetType("System.String")
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        ' This is a second CargarDocumento signature. It takes a String and then a ColItem passed
        ' by value, while the one above takes only a String.
        m_Funciones_Basicas(nitem).Nombre = C_CARGAR_DOCUMENTO
        ReDim tiposParam(1)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = itm.GetType()
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        m_Funciones_Basicas(nitem).Nombre = C_CARGAR_CARPETA_DOCUMENTOS
        ReDim tiposParam(1)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = System.Type.GetType("System.String")
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        m_Funciones_Basicas(nitem).Nombre = C_BUSCAR_DOCUMENTO
        ReDim tiposParam(1)
        tiposParam(0) = System.Type.GetType("System.String")
        ' Appending "&" to the type name gives the by-reference form of ColItem. For example,
        ' "PririLia.ColItem, PririLia, ..." becomes "PririLia.ColItem&, PririLia, ...". If
        ' Type.GetType cannot resolve the name, it returns Nothing, and that Nothing is stored in
        ' the list.
        tiposParam(1) = System.Type.GetType(itm.GetType.AssemblyQualifiedName.Replace(".ColItem", ".ColItem&"))
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        m_Funciones_Basicas(nitem).Nombre = C_BUSCAR_DOCUMENTO
        ReDim tiposParam(3)
        ' This BuscarDocumento overload takes three Int32 values, followed by the by-reference
        ' ColItem in the last position.
        tiposParam(0) = System.Type.GetType("System.Int32")
        tiposParam(1) = System.Type.GetType("System.Int32")
        tiposParam(2) = System.Type.GetType("System.Int32")
        tiposParam(3) = System.Type.GetType(itm.GetType.AssemblyQualifiedName.Replace(".ColItem", ".ColItem&"))
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Basicas(nitem)
        m_Funciones_Basicas(nitem) = New S_Funciones
        m_Funciones_Basicas(nitem).Nombre = C_MENSAJE_EXCEPCION
        ReDim tiposParam(0)
        tiposParam(0) = System.Type.GetType("System.Int32")
        m_Funciones_Basicas(nitem).TiposParametros = tiposParam

        ' The counter is reset so that the advanced table starts at index 0.
        nitem = 0

        ReDim Preserve m_Funciones_Avanzadas(nitem)
        m_Funciones_Avanzadas(nitem) = New S_Funciones
        m_Funciones_Avanzadas(nitem).Nombre = C_CARGAR_DOCUMENTO
        ReDim tiposParam(1)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = System.Type.GetType("System.Int32")
        m_Funciones_Avanzadas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Avanzadas(nitem)
        m_Funciones_Avanzadas(nitem) = New S_Funciones
        m_Funciones_Avanzadas(nitem).Nombre = C_CARGAR_DOCUMENTO
        ReDim tiposParam(2)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = System.Type.GetType("System.Int32")
        ' Here ColItem is stored by value, as in the basic CargarDocumento entry with two
        ' parameters, and not in its by-reference form.
        tiposParam(2) = itm.GetType()
        m_Funciones_Avanzadas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Avanzadas(nitem)
        m_Funciones_Avanzadas(nitem) = New S_Funciones
        m_Funciones_Avanzadas(nitem).Nombre = C_CARGAR_CARPETA_DOCUMENTOS
        ReDim tiposParam(2)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = System.Type.GetType("System.String")
        tiposParam(2) = System.Type.GetType("System.Int32")
        m_Funciones_Avanzadas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Avanzadas(nitem)
        m_Funciones_Avanzadas(nitem) = New S_Funciones
        m_Funciones_Avanzadas(nitem).Nombre = C_OPCIONES_BUSQUEDA
        ReDim tiposParam(0)
        tiposParam(0) = System.Type.GetType(itm.GetType.AssemblyQualifiedName.Replace(".ColItem", ".ColItem&"))
        m_Funciones_Avanzadas(nitem).TiposParametros = tiposParam

        nitem = nitem + 1
        ReDim Preserve m_Funciones_Avanzadas(nitem)
        m_Funciones_Avanzadas(nitem) = New S_Funciones
        m_Funciones_Avanzadas(nitem).Nombre = C_BUSCAR_DOCUMENTO
        ReDim tiposParam(2)
        tiposParam(0) = System.Type.GetType("System.String")
        tiposParam(1) = System.Type.GetType("System.String")
        tiposParam(2) = System.Type.GetType(itm.GetType.AssemblyQualifiedName.Replace(".ColItem", ".ColItem&"))
        m_Funciones_Avanzadas(nitem).TiposParametros = tiposParam

    End Sub


End Module
