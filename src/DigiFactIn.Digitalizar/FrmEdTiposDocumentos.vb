''' <summary>
''' Edits a caller-supplied collection of document-type objects through a list box. The constructor
''' keeps the collection and copies each element into the list. Adding asks for text with
''' FrmInputBox and rejects any text already in the list or equal to an element's Tipo. Otherwise it
''' adds the string to the list and a new COM CTipoDocumento with that Tipo to the collection.
''' Guardar only closes the form with OK.
''' </summary>
Public Class FrmEdTiposDocumentos
    ''' <summary>
    ''' Late-bound. Types added or deleted here change this collection at once; Cancelar does not undo them.
    ''' </summary>
    Public TiposDocumentos

    Public Sub New(tiposDocumentos)
        InitializeComponent()
        Me.TiposDocumentos = tiposDocumentos
        For Each tipoDocumento In tiposDocumentos
            lstBTiposDocumentos.Items.Add(tipoDocumento)
        Next
    End Sub


    Private Sub btnAnnadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnadir.Click
        ' FrmInputBox sets OK only when its text box is not empty, so an OK result here always
        ' comes with non-empty text.
        Dim nuevoTipoDocumento As New FrmInputBox("Introduzca el tipo de documento que desea añadir", "Añadir Tipos de Documentos")
        Dim result As DialogResult = nuevoTipoDocumento.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            ' Duplicates are checked against list box items and the collection's types, by exact equality.
            If lstBTiposDocumentos.Items.Contains(nuevoTipoDocumento.txtEntrada.Text) = True OrElse TipoExiste(nuevoTipoDocumento.txtEntrada.Text) Then
                MessageBox.Show("El Tipo de Documento que intenta añadir ya está en la lista", "Intento de Duplicidad de Tipo de Documento", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Else
                lstBTiposDocumentos.Items.Add(nuevoTipoDocumento.txtEntrada.Text)

                ' CreateObject needs this ProgID registered and throws if it cannot create the
                ' object, before the collection is changed.
                Dim tipoDocumento = CreateObject("PriviTix.DLLCOM.CTipoDocumento")
                tipoDocumento.Tipo = nuevoTipoDocumento.txtEntrada.Text

                TiposDocumentos.Add(tipoDocumento)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Scans linearly and returns True at the first element whose Tipo, as a string, equals tipo;
    ''' returns False on an empty collection.
    ''' </summary>
    Private Function TipoExiste(ByVal tipo As String) As Boolean
        For Each tipoExistente In TiposDocumentos
            If CStr(tipoExistente.Tipo) = tipo Then Return True
        Next
        Return False
    End Function

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lstBTiposDocumentos.SelectedItem IsNot Nothing Then
            If MessageBox.Show("Se va a eliminar un tipo de documento" & vbNewLine & "¿Está seguro que desea eliminar """ & lstBTiposDocumentos.SelectedItem.ToString & """?", "Eliminar Tipo de Documento", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK Then
                ' SelectedItem is read before the list item is removed, because removing the item
                ' clears the selection.
                TiposDocumentos.Remove(lstBTiposDocumentos.SelectedItem)
                lstBTiposDocumentos.Items.Remove(lstBTiposDocumentos.SelectedItem)
            End If
        End If
    End Sub
End Class
