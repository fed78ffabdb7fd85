' Creates WPF ink strokes that trace rectangular zones on an image, colored by whether an
' automatic zone was found, not found or not read.
Imports System.Windows
Imports System.Windows.Ink

Friend Class UserControlEditImageHelper

    ''' <summary>
    ''' Traces a closed rectangle from ptenter to pointClicked and widens the far edges by one unit.
    ''' For example, ptenter (10,20) and pointClicked (50,60) give the points (10,20), (10,61),
    ''' (51,61), (51,20), (10,20).
    ''' </summary>
    Public Function CrearZona(ptenter As Windows.Point, pointClicked As Windows.Point, FormatRect As Boolean, Optional TipoZona As EnumTipoZonaAutomatica = EnumTipoZonaAutomatica.Encontrada) As Stroke
        Dim NuevoTrazo As Stroke = Nothing

        Try
            Dim drawingAttributes As New DrawingAttributes()

            ' Zone formatting uses a 4x4 pen and a color for each zone type, and found zones are
            ' drawn as a translucent highlighter. Plain selections keep the default size and are
            ' drawn in blue.
            If (FormatRect = True) Then
                Select Case TipoZona
                    Case EnumTipoZonaAutomatica.Encontrada
                        drawingAttributes.Color = System.Windows.Media.Colors.Turquoise
                        drawingAttributes.IsHighlighter = True
                    Case EnumTipoZonaAutomatica.NoEncontrada
                        drawingAttributes.Color = System.Windows.Media.Colors.Tomato
                    Case EnumTipoZonaAutomatica.NoLeida
                        drawingAttributes.Color = System.Windows.Media.Colors.Brown
                End Select

                drawingAttributes.Width = 4
                drawingAttributes.Height = 4
            Else
                drawingAttributes.Color = Windows.Media.Colors.Blue
            End If

            Dim point2 As New System.Windows.Input.StylusPoint(ptenter.X, ptenter.Y)
            Dim point3 As New System.Windows.Input.StylusPoint(ptenter.X, pointClicked.Y + 1)
            Dim point4 As New System.Windows.Input.StylusPoint((pointClicked.X + 1), pointClicked.Y + 1)
            Dim point5 As New System.Windows.Input.StylusPoint((pointClicked.X + 1), ptenter.Y)
            ' Repeating the first point closes the outline.
            Dim point6 As New System.Windows.Input.StylusPoint((ptenter.X), ptenter.Y)
            Dim listPoints As New List(Of System.Windows.Input.StylusPoint)
            listPoints.Add(point2)
            listPoints.Add(point3)
            listPoints.Add(point4)
            listPoints.Add(point5)
            listPoints.Add(point6)

            Dim points As New System.Windows.Input.StylusPointCollection(listPoints)
            NuevoTrazo = New Stroke(points, drawingAttributes)

        Catch ex As Exception
            ' On any error the message is shown and Nothing is returned, so callers must handle a
            ' missing stroke.
            MessageBox.Show(ex.Message)

        End Try

        Return (NuevoTrazo)
    End Function

    Public Function CrearListaZonas(ListZonas As List(Of System.Drawing.Rectangle)) As System.Windows.Ink.StrokeCollection
        Dim sc As New StrokeCollection
        Return (sc)
    End Function

End Class
