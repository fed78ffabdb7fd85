' Releases the form's PowerPacks shape container and its shapes, then the designer components,
' when the form is disposed explicitly; the base form's disposal still runs if either step throws.
Partial Class FrmOpciones
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    'Form invalida a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                ' Runs only on explicit disposal, like the components check below, and before the
                ' base form is disposed.
                DisposeShapeContainer(Me.ShapeContainer1)
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)
        Dim tlstShapesToDispose As List(Of Microsoft.VisualBasic.PowerPacks.Shape)
        Dim tShape As Microsoft.VisualBasic.PowerPacks.Shape
        If Not AShapeContainer Is Nothing Then
            If Not AShapeContainer.Shapes Is Nothing Then
                ' The shapes are copied out first because Clear empties the collection, which
                ' would leave nothing to dispose afterwards.
                tlstShapesToDispose = New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                For Each tShape In AShapeContainer.Shapes
                    tlstShapesToDispose.Add(tShape)
                Next
                AShapeContainer.Shapes.Clear()
                AShapeContainer.Shapes.Dispose()
                For Each tShape In tlstShapesToDispose
                    tShape.Dispose()
                Next
            End If
            ' The container is disposed even when its Shapes collection is Nothing.
            AShapeContainer.Dispose()
        End If
    End Sub

End Class
