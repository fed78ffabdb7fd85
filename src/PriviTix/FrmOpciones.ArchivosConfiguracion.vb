' Points the shared configuration at its XML files and moves data in and out of them, all through
' static state on DLLCOM.CUserFact. Five text boxes accept a typed path only when the file exists,
' loads as XML and has the expected root element; otherwise they put back the configured path.
' Export buttons copy the configured file to a chosen place. Import buttons merge a chosen file,
' or pass it to CUserFact, and then reload the matching shared collection. The VAT-type button and
' combo keep m_Configuracion.TiposIVA tied to an entry of the reloaded collection, and every
' handler but that button does nothing until bInicializado is set, so events raised while the form
' fills its controls leave the configuration alone.
Partial Friend Class FrmOpciones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every change to the text, so the whole path must be valid at once: typing one
    ''' character that gives, say, "C:\datos\c.xm" fails File.Exists and the box snaps back to the
    ''' configured path.
    ''' </summary>
    Private Sub txtCuentaExplotacion_TextChanged(sender As Object, e As EventArgs) Handles txtCuentaExplotacion.TextChanged
        If bInicializado Then
            ' Putting the text back raises TextChanged again, but the new text then equals the
            ' configured path, so this test ends the second call straight away.
            If sender.Text <> DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion Then
                If System.IO.File.Exists(sender.Text) Then
                    Try
                        Dim xDoc As New System.Xml.XmlDocument
                        xDoc.Load(sender.Text)
                        ' The root element name is compared case-sensitively, so a file whose root
                        ' is "CuentasExplotacion" is refused.
                        If xDoc.DocumentElement.Name = "CUENTASEXPLOTACION" Then
                            DLLCOM.CUserFact.m_Configuracion.CambiarXMLConfigCuentasExplotacion(sender.Text)
                        Else
                            sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
                        End If
                    Catch ex As Exception
                        ' A file that exists but is not well-formed XML makes Load throw, and it
                        ' is refused the same way as a wrong root.
                        sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
                    End Try
                Else
                    sender.text = DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same accept-or-revert rule as the operating-accounts box, with PROVEEDORES as the required
    ''' root.
    ''' </summary>
    Private Sub txtProveedores_TextChanged(sender As Object, e As EventArgs) Handles txtProveedores.TextChanged
        If bInicializado Then
            If sender.Text <> DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores Then
                If System.IO.File.Exists(sender.Text) Then
                    Try
                        Dim xDoc As New System.Xml.XmlDocument
                        xDoc.Load(sender.Text)
                        If xDoc.DocumentElement.Name = "PROVEEDORES" Then
                            DLLCOM.CUserFact.m_Configuracion.CambiarXMLConfigProveedores(sender.Text)
                        Else
                            sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores
                        End If
                    Catch ex As Exception
                        sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores
                    End Try
                Else
                    sender.text = DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same accept-or-revert rule, with IMPUESTOS as the required root.
    ''' </summary>
    Private Sub txtImpuestos_TextChanged(sender As Object, e As EventArgs) Handles txtImpuestos.TextChanged
        If bInicializado Then
            If sender.Text <> DLLCOM.CUserFact.m_Configuracion.XMLConfigImpuestos Then
                If System.IO.File.Exists(sender.Text) Then
                    Try
                        Dim xDoc As New System.Xml.XmlDocument
                        xDoc.Load(sender.Text)
                        If xDoc.DocumentElement.Name = "IMPUESTOS" Then
                            DLLCOM.CUserFact.m_Configuracion.CambiarXMLConfigImpuestos(sender.Text)
                        Else
                            sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigImpuestos
                        End If
                    Catch ex As Exception
                        sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigImpuestos
                    End Try
                Else
                    sender.text = DLLCOM.CUserFact.m_Configuracion.XMLConfigImpuestos
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same accept-or-revert rule, with TIPOSTIPODATOS as the required root.
    ''' </summary>
    Private Sub txtTiposDatos_TextChanged(sender As Object, e As EventArgs) Handles TxtTiposDatos.TextChanged
        If bInicializado Then
            If sender.Text <> DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDatos Then
                If System.IO.File.Exists(sender.Text) Then
                    Try
                        Dim xDoc As New System.Xml.XmlDocument
                        xDoc.Load(sender.Text)
                        If xDoc.DocumentElement.Name = "TIPOSTIPODATOS" Then
                            DLLCOM.CUserFact.m_Configuracion.CambiarXMLConfigTiposDatos(sender.Text)
                        Else
                            sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDatos
                        End If
                    Catch ex As Exception
                        sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDatos
                    End Try
                Else
                    sender.text = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDatos
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same accept-or-revert rule, with TIPOSDOCUMENTOS as the required root.
    ''' </summary>
    Private Sub txtTipoDocumentos_TextChanged(sender As Object, e As EventArgs) Handles txtTipoDocumentos.TextChanged
        If bInicializado Then
            If sender.Text <> DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDocumentos Then
                If System.IO.File.Exists(sender.Text) Then
                    Try
                        Dim xDoc As New System.Xml.XmlDocument
                        xDoc.Load(sender.Text)
                        If xDoc.DocumentElement.Name = "TIPOSDOCUMENTOS" Then
                            DLLCOM.CUserFact.m_Configuracion.CambiarXMLConfigTiposDocumentos(sender.Text)
                        Else
                            sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDocumentos
                        End If
                    Catch ex As Exception
                        sender.Text = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDocumentos
                    End Try
                Else
                    sender.text = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDocumentos
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the VAT-types dialog modally and then rebinds the configured VAT type to an object in
    ''' the freshly loaded collection, whatever the dialog result.
    ''' </summary>
    Private Sub btnTipoImpuestos_Click(sender As Object, e As EventArgs) Handles btnTipoImpuestos.Click
        Dim frmTipos As New FrmTiposIVA
        Dim _Resultado As System.Windows.Forms.DialogResult
        _Resultado = frmTipos.ShowDialog

        ' The collection is reloaded before either branch, so the lookups below compare against
        ' the current data and not against objects held from before the dialog.
        DLLCOM.CUserFact.m_ColTiposIVA = M_Utilidades.ObtenerColTiposIVA
        If _Resultado = Windows.Forms.DialogResult.OK Then
            If IsNothing(frmTipos.ColeTiposIva) = False Then
                For Each TIVA As DLLCOM.ColTiposIVA In DLLCOM.CUserFact.m_ColTiposIVA
                    ' Matching is by Seleccion and not by reference. If no entry matches, TiposIVA
                    ' keeps its previous object.
                    If TIVA.Seleccion = frmTipos.ColeTiposIva.Seleccion Then
                        DLLCOM.CUserFact.m_Configuracion.TiposIVA = TIVA
                        Exit For
                    End If
                Next
                If IsNothing(DLLCOM.CUserFact.ColTiposIVA) = False Then
                    ' The combo is refilled from ColTiposIVA. Setting SelectedItem raises
                    ' cmbTipoImpuestos_SelectedIndexChanged, which writes the same selection back
                    ' into the configuration when the form is initialized.
                    cmbTipoImpuestos.Items.Clear()
                    For Each TIVA As DLLCOM.ColTiposIVA In DLLCOM.CUserFact.ColTiposIVA
                        cmbTipoImpuestos.Items.Add(TIVA)
                        If TIVA.Seleccion = DLLCOM.CUserFact.m_Configuracion.TiposIVA.Seleccion Then
                            cmbTipoImpuestos.SelectedItem = TIVA
                        End If
                    Next
                End If
            End If
        Else
            ' On cancel, the current selection is looked up again by its Seleccion, so TiposIVA
            ' points into the reloaded collection and not at an object from the old one.
            For Each TIVA As DLLCOM.ColTiposIVA In DLLCOM.CUserFact.m_ColTiposIVA
                If TIVA.Seleccion = DLLCOM.CUserFact.m_Configuracion.TiposIVA.Seleccion Then
                    DLLCOM.CUserFact.m_Configuracion.TiposIVA = TIVA
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four export buttons. It picks the label for the dialog title and the
    ''' configured file path by comparing the sender's Name with each button's Name.
    ''' </summary>
    Private Sub ExportarConfiguracionXML(sender As Object, e As EventArgs) Handles btnExportarTipoDocumentos.Click, btnExportarImpuestos.Click, btnExportarProveedores.Click, btnExportarCuentaExplotacion.Click
        If bInicializado Then
            Dim Nombre As String
            Dim NombreArchivo As String
            Select Case sender.name
                Case btnExportarCuentaExplotacion.Name
                    Nombre = "Cuentas de Explotación"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
                Case btnExportarImpuestos.Name
                    Nombre = "Impuestos"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigImpuestos
                Case btnExportarProveedores.Name
                    Nombre = "Proveedores"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores
                Case btnExportarTipoDocumentos.Name
                    Nombre = "Tipos de Documentos"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDocumentos
            End Select
            Dim Dialogo As New SaveFileDialog
            Dialogo.Filter = "Archivos XML (*.xml)|*.xml|" & _
                             "Todos los archivos (*.*)|*.*"
            Dialogo.Title = "Exportar archivo de configuración " & Nombre
            If Dialogo.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Try
                    ' The third argument allows overwriting an existing destination. Copy errors
                    ' are only logged, and the user sees no message.
                    System.IO.File.Copy(NombreArchivo, Dialogo.FileName, True)
                Catch ex As Exception
                    Log(ex)
                End Try
            End If
        End If
    End Sub

    Private Sub ImportarConfiguracionXML(sender As Object, e As EventArgs) Handles btnImportarTipoDocumentos.Click, btnImportarImpuestos.Click, btnImportarProveedores.Click, btnImportarCuentaExplotacion.Click
        If bInicializado Then
            Dim Nombre As String
            Dim NombreArchivo As String
            Dim TipoRaiz As String
            Dim Condicion As String
            Dim Atributo As String
            Select Case sender.name
                Case btnImportarCuentaExplotacion.Name
                    Nombre = "Cuentas de Explotación"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
                    TipoRaiz = "CUENTASEXPLOTACION"
                    Condicion = "CUENTAEXPLOTACION[@nif=" & """"
                    Atributo = "nif"
                Case btnImportarImpuestos.Name
                    Nombre = "Impuestos"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigImpuestos
                    TipoRaiz = "IMPUESTOS"
                    Condicion = "TIPOSIVA[@seleccion=" & """"
                    Atributo = "seleccion"
                Case btnImportarProveedores.Name
                    Nombre = "Proveedores"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigProveedores
                    TipoRaiz = "PROVEEDORES"
                    Condicion = "PROVEEDOR[@nif=" & """"
                    Atributo = "nif"
                Case btnImportarTipoDocumentos.Name
                    Nombre = "Tipos de Documentos"
                    NombreArchivo = DLLCOM.CUserFact.m_Configuracion.XMLConfigTiposDocumentos
                    TipoRaiz = "TIPOSDOCUMENTOS"
                    Condicion = "TIPODOCUMENTO[@id=" & """"
                    Atributo = "id"
            End Select
            Dim Dialogo As New OpenFileDialog
            Dialogo.Filter = "Archivos XML (*.xml)|*.xml|" & _
                             "Todos los archivos (*.*)|*.*"
            Dialogo.Title = "Importar archivo de configuración " & Nombre
            If Dialogo.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Picking the configured file itself does nothing. The comparison is a plain
                ' string match, so the same file reached by a differently written path is still
                ' processed.
                If Dialogo.FileName <> NombreArchivo Then
                    Dim xDoc = New Xml.XmlDocument
                    Try
                        xDoc.Load(Dialogo.FileName)
                        ' A file with the wrong root is skipped without logging. Load errors and
                        ' any later errors not caught inside fall to the outer Catch.
                        If xDoc.DocumentElement.Name = TipoRaiz Then
                            ' Suppliers and operating accounts are passed to a new CUserFact
                            ' instance to load. The other kinds are merged in this method.
                            If TipoRaiz = "PROVEEDORES" Then
                                Try
                                    Dim cFichero As New DLLCOM.CUserFact
                                    cFichero.RecuperarDatosProveedoresERP(Dialogo.FileName)
                                Catch ex As Exception
                                    Log(ex)

                                End Try
                            ElseIf TipoRaiz = "CUENTASEXPLOTACION" Then
                                Try
                                    Dim cFichero As New DLLCOM.CUserFact
                                    cFichero.RecuperarDatosCuentasExplotacionERP(Dialogo.FileName)
                                Catch ex As Exception
                                    Log(ex)

                                End Try
                            Else
                                ' Merges into the configured file: each child of the imported root
                                ' is deep-copied in only when no child with the same key value is
                                ' already there. Existing entries are kept unchanged.
                                Dim xDoc2 As New Xml.XmlDocument
                                xDoc2.Load(NombreArchivo)
                                For Each Node As Xml.XmlNode In xDoc.DocumentElement.ChildNodes
                                    ' The lookup runs against xDoc2 as it grows, so when the
                                    ' imported file repeats a key, only its first occurrence is
                                    ' added.
                                    If xDoc2.DocumentElement.SelectSingleNode(Condicion & Node.Attributes(Atributo).Value & """" & "]") Is Nothing Then
                                        xDoc2.DocumentElement.AppendChild(xDoc2.ImportNode(Node, True))
                                    End If
                                Next
                                ' Save rewrites the configured file in place with the merged
                                ' document.
                                xDoc2.Save(NombreArchivo)
                            End If
                            Try
                                ' Reloads the shared collection for the kind just imported.
                                ' Impuestos has no case, so a tax import updates only the file.
                                Select Case sender.name
                                    Case btnImportarCuentaExplotacion.Name
                                        DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                                    Case btnImportarProveedores.Name
                                        DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                                    Case btnImportarTipoDocumentos.Name
                                        DLLCOM.CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(False)
                                End Select
                            Catch ex As Exception
                                Log(ex)

                            End Try
                        End If
                    Catch ex As Exception
                        Log(ex)
                    End Try
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Writes both the Seleccion key and the object of the VAT-type combo's current item into the
    ''' configuration. It reads cmbTipoImpuestos and not its own sender.
    ''' </summary>
    Private Sub cmbTipoDocumento_SelectedIndexChanged(sender As Object, e As EventArgs)
        If bInicializado Then
            DLLCOM.CUserFact.m_Configuracion.SeleccionTipoImpuestos = CType(cmbTipoImpuestos.SelectedItem, DLLCOM.ColTiposIVA).Seleccion
            DLLCOM.CUserFact.m_Configuracion.TiposIVA = CType(cmbTipoImpuestos.SelectedItem, DLLCOM.ColTiposIVA)
        End If
    End Sub

    ''' <summary>
    ''' Keeps SeleccionTipoImpuestos and TiposIVA in step with the combo. It also runs when
    ''' btnTipoImpuestos_Click sets SelectedItem after refilling the list.
    ''' </summary>
    Private Sub cmbTipoImpuestos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoImpuestos.SelectedIndexChanged
        If bInicializado Then
            DLLCOM.CUserFact.m_Configuracion.SeleccionTipoImpuestos = CType(cmbTipoImpuestos.SelectedItem, DLLCOM.ColTiposIVA).Seleccion
            DLLCOM.CUserFact.m_Configuracion.TiposIVA = CType(cmbTipoImpuestos.SelectedItem, DLLCOM.ColTiposIVA)
        End If
    End Sub
End Class
