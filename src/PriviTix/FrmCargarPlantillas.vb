' Builds a dialog for picking a template file, either from a tree that the constructor fills or by
' browsing to a file. The constructor loads the provider and document-type lists into shared
' fields when they are empty. It then walks each configured template folder: provider subfolders
' named after a known provider NIF become top nodes, their document-type subfolders become child
' nodes, and each .pla4 file becomes a leaf whose Tag holds its full path. Accepting prefers a
' browsed path over the tree selection and exposes the choice through rutaPlantilla with
' DialogResult OK. Load applies the configured icon and background colour.
Imports System.IO
Imports GartaRia
Imports PriviTix.DLLCOM
Class FrmCargarPlantillas

    ''' <summary>
    ''' Set only when Aceptar accepts a path; otherwise it keeps whatever value it already had,
    ''' Nothing on a new form.
    ''' </summary>
    Public ReadOnly Property rutaPlantilla() As String
        Get
            Return m_rutaPlantilla
        End Get
    End Property

    Private m_rutaPlantilla As String


    Public Sub New()
        ' Passing Nothing means no provider is preselected, so the constructor expands the whole
        ' tree instead.
        Me.New(Nothing)
    End Sub

    Public Sub New(NombreProveedor As String)

        ' Llamada necesaria para el Diseñador.
        Me.InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        System.Windows.Forms.Application.EnableVisualStyles()

        Try
            ' Each list is fetched only while its shared field is Nothing, so later forms reuse
            ' the stored value.
            If CUserFact.m_Proveedores Is Nothing Then CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()

            If CUserFact.m_TiposDocumentos Is Nothing Then CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(False)

            Dim fProveedores As New Collection ' Se encargará de guardar los ficheros de proveedores que estén en la carpeta de proveedores

            Dim rutasPlantillas() As String

            For Each proveedor As DLLCOM.CProveedor In CUserFact.m_Proveedores
                ' The NIF is both item and key, so Contains checks the key; the check also avoids
                ' the error Add raises on a duplicate key.
                If Not fProveedores.Contains(proveedor.NIF) Then fProveedores.Add(proveedor.NIF, proveedor.NIF)
            Next

            ' Several folders are separated by ';', so "A;B" gives two entries, while a value
            ' without ';' becomes a one-element array.
            If CUserFact.m_Configuracion.RutasPlantillas.Contains(";") Then
                rutasPlantillas = CUserFact.m_Configuracion.RutasPlantillas.Split(";"c)
            Else
                ReDim Preserve rutasPlantillas(0)

                rutasPlantillas(0) = CUserFact.m_Configuracion.RutasPlantillas
            End If

            ' A missing or empty folder entry, such as one left by a trailing ';', is skipped so
            ' the remaining folders still load.
            For Each rutaPlantilla As String In rutasPlantillas
                If Not Directory.Exists(rutaPlantilla) Then Continue For

                For Each directorio As String In Directory.GetDirectories(rutaPlantilla)
                    ' Filtrar para coger los que existan como proveedores
                    Dim proveedor As String = directorio.Substring(directorio.LastIndexOf("\") + 1)

                    If fProveedores.Contains(proveedor) Then
                        Dim nodoProveedor As TreeNode
                        ' Nodes are looked up by display name, so a provider found under several
                        ' template folders shares one node; Tag keeps the NIF for the preselection
                        ' below.
                        If tvSelecPlantillas.Nodes.Item(sacarNombreProveedor(proveedor)) Is Nothing Then
                            nodoProveedor = New TreeNode(sacarNombreProveedor(proveedor)) ' Cargar los id de plantillas
                            nodoProveedor.Name = sacarNombreProveedor(proveedor)
                            nodoProveedor.Tag = proveedor

                            tvSelecPlantillas.Nodes.Add(nodoProveedor)
                        Else
                            nodoProveedor = tvSelecPlantillas.Nodes.Item(sacarNombreProveedor(proveedor))
                        End If

                        For Each tipoDocumento As String In Directory.GetDirectories(directorio)
                            Dim nombreTipoDocumento As String = tipoDocumento.Substring(tipoDocumento.LastIndexOf("\") + 1)

                            ' Only folders named in the document-type list, plus the fixed
                            ' "Factura Certificada" folder, appear under a provider.
                            If CUserFact.m_TiposDocumentos.Contains(nombreTipoDocumento) OrElse nombreTipoDocumento = "Factura Certificada" Then
                                Dim nodoTD As TreeNode = nodoProveedor.Nodes.Item(nombreTipoDocumento)
                                If nodoTD Is Nothing Then
                                    nodoTD = New TreeNode(nombreTipoDocumento)
                                    nodoTD.Name = nombreTipoDocumento
                                    nodoProveedor.Nodes.Add(nodoTD)
                                End If

                                For Each plantilla As String In Directory.GetFiles(tipoDocumento, "*.pla4")
                                    Dim nombreFichero As String = plantilla.Substring(plantilla.LastIndexOf("\") + 1)

                                    Dim nodo As New TreeNode(convNombreFicheroAStr(nombreFichero))
                                    ' Only leaves carry a file path in Tag; provider nodes hold a
                                    ' NIF and type nodes have no Tag, and btnAceptar rejects both
                                    ' through File.Exists.
                                    nodo.Tag = plantilla

                                    nodoTD.Nodes.Add(nodo)
                                Next
                            End If

                        Next
                    End If
                Next
            Next

            If Not String.IsNullOrEmpty(NombreProveedor) Then
                For Each nodo As TreeNode In tvSelecPlantillas.Nodes
                    ' Compares the Tag, which holds the NIF, not the displayed provider name.
                    If nodo.Tag = NombreProveedor Then
                        tvSelecPlantillas.SelectedNode = nodo
                        nodo.ExpandAll()
                        Exit For
                    End If
                Next
            Else
                tvSelecPlantillas.ExpandAll()
            End If
        Catch ex As Exception
            ' Errors are logged and the dialog still opens with whatever nodes were added before
            ' the failure.
            Log(ex)
        End Try

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            ' A path chosen with the browse button takes priority over any tree selection.
            If Not String.IsNullOrEmpty(Me.txtRutaConfiguracionEx.Text) Then
                m_rutaPlantilla = Me.txtRutaConfiguracionEx.Text
                DialogResult = DialogResult.OK
                Close()
            ElseIf Me.tvSelecPlantillas IsNot Nothing AndAlso Me.tvSelecPlantillas.SelectedNode IsNot Nothing _
                    AndAlso Not String.IsNullOrEmpty(Me.tvSelecPlantillas.SelectedNode.Tag) _
                    AndAlso File.Exists(Me.tvSelecPlantillas.SelectedNode.Tag) Then
                m_rutaPlantilla = Me.tvSelecPlantillas.SelectedNode.Tag
                DialogResult = DialogResult.OK
                Close()
            Else
                ' Without a usable choice the form closes with its default DialogResult, leaving
                ' rutaPlantilla unchanged.
                Close()
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    Private Sub btnCargarPlantilla_Click(sender As Object, e As EventArgs) Handles btnCargarPlantilla.Click
        Try
            Dim ofile As New OpenFileDialog()
            ofile.Filter = "Plantilla DigiFactIn *.pla4|*.pla4"
            ofile.Title = "Seleccionar Plantilla para cargar"

            Try
                ' When several ';'-separated folders are configured the string is not one
                ' directory, so no initial folder is set; the inner Try keeps a bad path from
                ' stopping the browse dialog.
                If Directory.Exists(CUserFact.m_Configuracion.RutasPlantillas) Then
                    ofile.InitialDirectory = CUserFact.m_Configuracion.RutasPlantillas
                End If
            Catch
            End Try

            If ofile.ShowDialog() = DialogResult.OK Then
                Me.txtRutaConfiguracionEx.Text = ofile.FileName
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Escape closes the form here before the base class would handle the key.
        If keyData = Keys.Escape Then
            Close()
            Return True
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If

    End Function

    Private Sub FrmCargarPlantillas_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim pathDFI As String = M_Utilidades.PathDigiFactIn()

        Try
            ' The icon file name is resolved against the path from PathDigiFactIn, and the colour
            ' text must be one ColorConverter can parse, such as a named colour like "White".
            Dim pathIcono As String = IO.Path.Combine(pathDFI, CUserFact.m_Configuracion.Icono)
            Dim ico As New Icon(pathIcono)
            Me.Icon = ico

            Dim convertor As New ColorConverter()
            Me.BackColor = CType(convertor.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

End Class
