' Manages a WPF window's position and size controls for a barcode. A radio button switches between
' two groups of controls: fixed-position checkboxes (top, bottom, left, right, centre) and free X,
' Y, width and height textboxes. Each switch enables one group and disables the other. The
' checkbox handlers make top and bottom mutually exclusive, make left and right mutually
' exclusive, and make centre exclusive of all four, so a corner such as top plus left is still
' possible.
Imports System.Windows

Public Class GeneradorDeCodigosDeBarrasWindow

    ''' <summary>
    ''' Setting IsChecked to True raises the Checked handlers below when the value changes, so the
    ''' window opens in fixed mode with only centre selected.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        posicionTamanoFijosRadiobutton.IsChecked = True
        posicionFijaCentroCheckbox.IsChecked = True
    End Sub

    Private Sub previsualizarButton_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub guardarPaginaButton_Click(sender As Object, e As RoutedEventArgs)

    End Sub


    Private Sub imprimirPaginaButton_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub posicionTamanoFijosRadiobutton_Checked(sender As Object, e As RoutedEventArgs)
        posicionFijaAbajoCheckbox.IsEnabled = True
        posicionFijaArribaCheckbox.IsEnabled = True
        posicionFijaDerechaCheckbox.IsEnabled = True
        posicionFijaIzquierdaCheckbox.IsEnabled = True
        posicionFijaCentroCheckbox.IsEnabled = True

        posicionXTextbox.IsEnabled = False
        posicionYTextbox.IsEnabled = False
        widhtTextbox.IsEnabled = False
        heightTextbox.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Mirror of the Checked handler, so unchecking the radio button hands editing over to the
    ''' coordinate and size textboxes.
    ''' </summary>
    Private Sub posicionTamanoFijosRadiobutton_Unchecked(sender As Object, e As RoutedEventArgs)
        posicionFijaAbajoCheckbox.IsEnabled = False
        posicionFijaArribaCheckbox.IsEnabled = False
        posicionFijaDerechaCheckbox.IsEnabled = False
        posicionFijaIzquierdaCheckbox.IsEnabled = False
        posicionFijaCentroCheckbox.IsEnabled = False

        posicionXTextbox.IsEnabled = True
        posicionYTextbox.IsEnabled = True
        widhtTextbox.IsEnabled = True
        heightTextbox.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Clearing centre as well as the opposite side means that picking any side replaces a centred
    ''' placement.
    ''' </summary>
    Private Sub posicionFijaArribaCheckbox_Checked(sender As Object, e As RoutedEventArgs)
        posicionFijaCentroCheckbox.IsChecked = False
        posicionFijaAbajoCheckbox.IsChecked = False
    End Sub

    Private Sub posicionFijaAbajoCheckbox_Checked(sender As Object, e As RoutedEventArgs)
        posicionFijaCentroCheckbox.IsChecked = False
        posicionFijaArribaCheckbox.IsChecked = False
    End Sub

    Private Sub posicionFijaIzquierdaCheckbox_Checked(sender As Object, e As RoutedEventArgs)
        posicionFijaCentroCheckbox.IsChecked = False
        posicionFijaDerechaCheckbox.IsChecked = False
    End Sub

    Private Sub posicionFijaDerechaCheckbox_Checked(sender As Object, e As RoutedEventArgs)
        posicionFijaCentroCheckbox.IsChecked = False
        posicionFijaIzquierdaCheckbox.IsChecked = False
    End Sub

    ''' <summary>
    ''' Centre clears all four sides, so a top plus left selection becomes centre alone.
    ''' </summary>
    Private Sub posicionFijaCentroCheckbox_Checked(sender As Object, e As RoutedEventArgs)
        posicionFijaAbajoCheckbox.IsChecked = False
        posicionFijaArribaCheckbox.IsChecked = False
        posicionFijaDerechaCheckbox.IsChecked = False
        posicionFijaIzquierdaCheckbox.IsChecked = False
    End Sub
End Class
