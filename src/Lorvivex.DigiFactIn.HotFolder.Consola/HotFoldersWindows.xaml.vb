' Shows each hot-folder configuration file as a card, keeps one selected configuration, and lets
' the user run, create, copy, edit or delete it, or make a desktop shortcut for it. The
' constructor calls CargarElementos, which gets the file list from _Conf and has
' CargarArchivosConfiguracion add one Card per entry to TiposDocumento. Each card's Tag, its
' image's Tag and its button's CommandParameter all hold that entry's config file path. Clicking a
' card or a button goes through RestaurarCardStyle and then ActualizarHotFolderSeleccionado, which
' stores the path and name in _ArchConfiguracionSeleccionado. The remaining actions read that
' shared selection, and after any dialog that may change the files the cards are cleared and
' rebuilt.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Imports MaterialDesignThemes.Wpf
Imports Lorvivex.DigiFactIn.HotFolder
Imports PriviTix.DLLCOM
Imports Lorvivex.DigiFactIn.HotFolder.Config
Imports System.Windows.Media
Public Class HotFoldersWindows
    ''' <summary>
    ''' Source of the configuration file list, of each hot folder's display name and of the
    ''' configuration folder path.
    ''' </summary>
    Dim _Conf As New FactoriaHotFolderConfig
    Public MeConf As HotFolderConfig
    ''' <summary>
    ''' Replaced on every CargarElementos call, so it always reflects the files as of the last
    ''' rebuild.
    ''' </summary>
    Dim _listArchConfiguracion As List(Of ArchivosConfiguracion)
    ''' <summary>
    ''' Current selection, created once and changed in place; an empty or Nothing path means nothing
    ''' is selected, and every action checks for that before it uses the path.
    ''' </summary>
    Dim _ArchConfiguracionSeleccionado As New ArchivosConfiguracion
    ''' <summary>
    ''' Any exception while loading the cards is shown in a message box, and the window still opens
    ''' with whatever cards were added before the failure.
    ''' </summary>
    Sub New()
        Try
            ' Llamada necesaria para el diseñador.
            InitializeComponent()
            ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
            CargarElementos()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub
    ''' <summary>
    ''' CargarArchivosConfiguracion only adds cards, so callers clear TiposDocumento first;
    ''' otherwise a rebuild would duplicate every card.
    ''' </summary>
    Private Sub CargarElementos()
        _listArchConfiguracion = _Conf.ObtenerArchivosConfiguracion
        If _listArchConfiguracion.Count = 0 Then
            MessageBox.Show("No se ha configurado ningún HotFolder.", "Configure un nuevo HotFolder-Dispositivo", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        CargarArchivosConfiguracion()

    End Sub
    Private Sub CargarArchivosConfiguracion()

        If _listArchConfiguracion.Count = 0 Then Exit Sub
        For Each item In _listArchConfiguracion
            Dim cardHotFolder As New MaterialDesignThemes.Wpf.Card
            cardHotFolder.Width = 200
            cardHotFolder.Margin = New Thickness(10, 25, 15, 0)
            ' TiposDocumento_MouseLeftButtonDown reads this Tag to learn which file the clicked
            ' card stands for.
            cardHotFolder.Tag = item.RutaFileConfigHotFolder
            cardHotFolder.ToolTip = "Click para seleccionar este HotFolder."
            Dim gridCard As New Grid()
            gridCard.RowDefinitions.Add(New RowDefinition())
            gridCard.RowDefinitions.Add(New RowDefinition())
            gridCard.RowDefinitions.Add(New RowDefinition())

            Dim imageLogo As New Image
            Dim bitmap = New BitmapImage()
            ' The logo path is built from the current working directory, not the executable's
            ' folder, and the file is read again for each card; if it is missing, the exception
            ' leaves the loop and stops any further cards from being added.
            Dim bytesLogo = System.IO.File.ReadAllBytes(Path.Combine(Directory.GetCurrentDirectory, "LogoWhite.png"))
            bitmap.BeginInit()
            bitmap.StreamSource = New MemoryStream(bytesLogo)
            bitmap.EndInit()
            imageLogo.Source = bitmap

            imageLogo.Stretch = Stretch.None
            ' OnImage1Click reads the path from this Tag.
            imageLogo.Tag = item.RutaFileConfigHotFolder
            Dim buttonEjecutar = New Button With {
                    .Style = FindResource("MaterialDesignRaisedButton"),
                    .Width = 100,
                    .Content = "Ejecutar"
                    }
            AddHandler buttonEjecutar.Click, New RoutedEventHandler(AddressOf Onb2Click)
            buttonEjecutar.HorizontalAlignment = HorizontalAlignment.Center
            buttonEjecutar.VerticalAlignment = VerticalAlignment.Bottom
            ' Onb2Click gets the config path from here.
            buttonEjecutar.CommandParameter = item.RutaFileConfigHotFolder
            ' The -25 bottom margin lets the button extend below the bottom edge of its cell.
            buttonEjecutar.Margin = New Thickness(16, 10, 16, -25)
            buttonEjecutar.ToolTip = "Ejecuta DigiFactIn.HotFolder con la condiguración de este HotFolder."
            Dim stackPanelTexto As New StackPanel
            stackPanelTexto.Margin = New Thickness(6, 24, 6, 0)

            ' Add TextBlock
            Dim textBlockNombre As New TextBlock With {
                    .Text = item.NombreHotFolder,
                    .Style = FindResource("MaterialDesignDisplay1TextBlock"),
                    .TextWrapping = TextWrapping.Wrap,
                    .FontSize = 16,
                    .HorizontalAlignment = HorizontalAlignment.Center,
                    .Foreground = Brushes.Black
                    }
            stackPanelTexto.Children.Add(textBlockNombre)

            ' Configuración de filas
            Grid.SetRow(imageLogo, 0)
            ' The image and the button share row 0, and the button's bottom alignment places it
            ' over the lower part of the logo.
            Grid.SetRow(buttonEjecutar, 0)
            Grid.SetRow(stackPanelTexto, 1)

            ' Agregar controles al Grid
            gridCard.Children.Add(imageLogo)
            gridCard.Children.Add(buttonEjecutar)
            gridCard.Children.Add(stackPanelTexto)
            cardHotFolder.Content = gridCard

            TiposDocumento.Children.Add(cardHotFolder)
        Next

    End Sub
    ''' <summary>
    ''' Selects the clicked card and starts the hot-folder program at once. sender is an Object
    ''' here, so Parent, Children and Stretch are resolved at run time: Parent is the grid,
    ''' Parent.Parent is the card, and Children(0) is the logo image.
    ''' </summary>
    Public Sub Onb2Click(sender As Object, e As RoutedEventArgs)
        Try


            RestaurarCardStyle()

            ' The path travels from CommandParameter through a temporary ListViewItem's Content
            ' and is then turned into a string.
            Dim item As New ListViewItem() With {.Content = CType(sender, Button).CommandParameter}
            sender.Background = Brushes.LightBlue
            sender.parent.Children(0).Stretch = Stretch.Fill
            sender.Parent.Parent.ToolTip = "HotFolder Seleccionado"
            sender.parent.Children(0).Opacity = 0.6
            Dim strRutaXml As String = item.Content.ToString
            ActualizarHotFolderSeleccionado(strRutaXml)
            EjecutarHotFolder()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        ' Set whether or not an error occurred, so the Click event does not route further up the
        ' tree.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Selects without launching anything. Here sender.Parent is the grid, not the card, so the
    ''' tooltip is set on the grid, and RestaurarCardStyle, which only resets card tooltips, does
    ''' not clear it.
    ''' </summary>
    Public Sub OnImage1Click(sender As Object, e As RoutedEventArgs)
        Try
            RestaurarCardStyle()
            Dim binImg As Image = New Image With {.Tag = CType(sender, Image).Tag}
            sender.Parent.ToolTip = "HotFolder Seleccionado"
            sender.Opacity = 0.6
            sender.Stretch = Stretch.Fill
            Dim strRutaXml As String = binImg.Tag
            ActualizarHotFolderSeleccionado(strRutaXml)

        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        e.Handled = True
    End Sub
    ''' <summary>
    ''' ContenedorP stays disabled while the modal MainWindow is open, and the cards are rebuilt
    ''' afterwards so that a newly saved configuration shows up.
    ''' </summary>
    Private Sub NuevoConfig_Click(sender As Object, e As RoutedEventArgs)
        Try
            ContenedorP.IsEnabled = False
            Dim mainW As New MainWindow
            mainW.ShowDialog()
            ContenedorP.IsEnabled = True
            TiposDocumento.Children.Clear()

            CargarElementos()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub
    Private Sub CopiarConfig_Click(sender As Object, e As RoutedEventArgs)
        Try
            If String.IsNullOrEmpty(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder) Then
                MessageBox.Show("Seleccione un HotFolder para copiarlo.", "Duplicar HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            'Crear una copia del HotFolder seleccionado y cargar la ventana de configuración con los datos de la copia
            ContenedorP.IsEnabled = False
            Dim rutaFile = _ArchConfiguracionSeleccionado.RutaFileConfigHotFolder
            Dim mainW As New MainWindow(rutaFile, True)
            mainW.ShowDialog()
            ContenedorP.IsEnabled = True
            TiposDocumento.Children.Clear()

            CargarElementos()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Expects every child of TiposDocumento to be a Card whose Content is the grid built in
    ''' CargarArchivosConfiguracion. ClearValue puts the button's background back to its style
    ''' default, which undoes the LightBlue set in Onb2Click.
    ''' </summary>
    Private Sub RestaurarCardStyle()

        For Each itemCard As Card In TiposDocumento.Children
            itemCard.Content.Children(0).Stretch = Stretch.None
            itemCard.Content.Children(0).Opacity = 1
            itemCard.Content.Children(1).ClearValue(Control.BackgroundProperty)
            itemCard.ToolTip = "Click para seleccionar este HotFolder."
        Next

    End Sub
    ''' <summary>
    ''' After the user confirms, the file is deleted if it still exists, and a missing file is
    ''' skipped without any message. The selection is cleared before the rebuild so that no action
    ''' keeps pointing at the deleted path.
    ''' </summary>
    Private Sub EliminarConfig_Click(sender As Object, e As RoutedEventArgs)
        Try

            If String.IsNullOrEmpty(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder) Then
                MessageBox.Show("Seleccione un HotFolder para eliminarlo.", "Eliminar HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            'Eliminar el HotFolder seleccionado y actualizar la interfaz de usuario
            Dim resul = MessageBox.Show("¿Desea elimininar el HotFolder seleccionado?", "Eliminar HotFolder", MessageBoxButton.YesNo, MessageBoxImage.Question)
            ' A YesNo box returns only Yes or No, so every answer other than No goes on to delete.
            If resul = MessageBoxResult.No Then
                Exit Sub
            End If

            If File.Exists(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder) Then
                File.Delete(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder)
            End If
            'Deja vacío el objeto de configuración y actualiza la interfaz de usuario
            ActualizarHotFolderSeleccionado("")
            TiposDocumento.Children.Clear()

            CargarElementos()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub
    ''' <summary>
    ''' After the dialog, the same path is selected again so the label shows the name read from the
    ''' edited file. The rebuilt cards carry no highlight, even though the selection still holds
    ''' that path.
    ''' </summary>
    Private Sub EditarConfig_Click(sender As Object, e As RoutedEventArgs)
        Try
            If String.IsNullOrEmpty(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder) Then
                MessageBox.Show("Seleccione un HotFolder para editarlo.", "Editar HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            'Cargar la ventana de configuración con los datos del HotFolder seleccionado
            ContenedorP.IsEnabled = False
            Dim rutaFile = _ArchConfiguracionSeleccionado.RutaFileConfigHotFolder
            Dim mainW As New MainWindow(rutaFile)
            mainW.ShowDialog()
            ContenedorP.IsEnabled = True
            ActualizarHotFolderSeleccionado(rutaFile)
            TiposDocumento.Children.Clear()

            CargarElementos()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "DigiFactIn.HotFolder.Consola", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub
    ''' <summary>
    ''' In Visual Basic, comparing Nothing with "" using = gives True, so a Nothing path also clears
    ''' the selection. Any other value is stored as given, and the name is looked up from the file
    ''' through _Conf.
    ''' </summary>
    Private Sub ActualizarHotFolderSeleccionado(strRutaXml As String)
        If strRutaXml = "" Then
            _ArchConfiguracionSeleccionado.RutaFileConfigHotFolder = ""
            _ArchConfiguracionSeleccionado.NombreHotFolder = ""
            LbHotfolderSeleccionado.Content = ""
            LbHotfolderSeleccionado.Background = Brushes.Transparent
        Else
            _ArchConfiguracionSeleccionado.RutaFileConfigHotFolder = strRutaXml
            _ArchConfiguracionSeleccionado.NombreHotFolder = _Conf.ObtenerNombreHotFolder(strRutaXml)
            LbHotfolderSeleccionado.Content = _ArchConfiguracionSeleccionado.NombreHotFolder
            LbHotfolderSeleccionado.Background = Brushes.AliceBlue
        End If
    End Sub
    ''' <summary>
    ''' Starts the hot-folder program from the folder of this application's executable and passes
    ''' the config path wrapped in quotes, so a path with spaces such as C:\Mis Config\a.xml arrives
    ''' as a single argument.
    ''' </summary>
    Private Sub EjecutarHotFolder()
        If String.IsNullOrEmpty(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder) Then
            MessageBox.Show("Seleccione un HotFolder para ejecutarlo.", "Ejecutar HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim strPath = IO.Path.Combine(IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), "Lorvivex.DigiFactin.HotFolder.exe")
        If Not File.Exists(strPath) Then
            MessageBox.Show("No se encuentra el programa: " & strPath, "Ejecutar HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Process.Start(strPath, ControlChars.Quote & _ArchConfiguracionSeleccionado.RutaFileConfigHotFolder & ControlChars.Quote)

    End Sub
    Private Sub Cerrar_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Creates a desktop .lnk named after the selected hot folder's name through the late-bound
    ''' WScript.Shell COM object. The shortcut targets the same executable and quoted argument that
    ''' EjecutarHotFolder uses. Any COM or path error, such as a name containing characters that are
    ''' not allowed in file names, ends in the catch block's message.
    ''' </summary>
    Private Sub CrearAccesoDirecto()
        Try


            If String.IsNullOrEmpty(_ArchConfiguracionSeleccionado.RutaFileConfigHotFolder) Then
                MessageBox.Show("Seleccione un HotFolder para crear el acceso directo.", "Crear Acceso Directo HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strPath = IO.Path.Combine(IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), "Lorvivex.DigiFactIn.HotFolder.exe")
            If Not File.Exists(strPath) Then
                MessageBox.Show("No se encuentra el programa: " & strPath, "Ejecutar HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim shell As Object
            shell = CreateObject("WScript.Shell")

            Dim desktopPath As String = shell.SpecialFolders.Item("Desktop")

            ' Crear un objeto de acceso directo
            Dim objAccesoDirecto = shell.CreateShortcut(Path.Combine(desktopPath, _ArchConfiguracionSeleccionado.NombreHotFolder & ".lnk"))

            ' Configurar el acceso directo
            objAccesoDirecto.IconLocation = strPath & ", 0"
            objAccesoDirecto.TargetPath = strPath ' Ruta del ejecutable
            objAccesoDirecto.Arguments = ControlChars.Quote & _ArchConfiguracionSeleccionado.RutaFileConfigHotFolder & ControlChars.Quote ' Argumentos opcionales
            objAccesoDirecto.WindowStyle = 1  ' Tipo de ventana (normal)
            objAccesoDirecto.Description = "DigiFactIn.HotFolder: " & _ArchConfiguracionSeleccionado.NombreHotFolder
            ' Guardar el acceso directo
            objAccesoDirecto.Save()

            MessageBox.Show("Acceso directo en el escritorio, creado con éxito.", "Crear Acceso Directo", MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Crear Acceso Directo", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub
    Private Sub CrearAccesoDirectoConfig_Click(sender As Object, e As RoutedEventArgs)
        CrearAccesoDirecto()
    End Sub
    ''' <summary>
    ''' Only the CUserFact constructor is guarded, and a failure there is taken to mean DigiFactIn
    ''' is not installed. An exception raised by MostrarFormOpciones is not caught here.
    ''' </summary>
    Private Sub OpcionesDigiFactIn_Click(sender As Object, e As RoutedEventArgs)
        Dim cf As CUserFact
        Try
            cf = New CUserFact("DigiFactIn.Digitalizar")
        Catch
            MessageBox.Show("Imposible localizar DigiFactIn en el sistema, " & Environment.NewLine & Environment.NewLine & "Por favor, revise la instalación DigiFactIn" & Environment.NewLine & "y vuelva a instalarlo si fuera necesario", "DigiFactIn No Localizado", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End Try
        cf.MostrarFormOpciones()
    End Sub
    Private Sub OpcionesServicioSubida_Click(sender As Object, e As RoutedEventArgs)
        ' A Windows Forms dialog shown modally and disposed once it closes.
        Dim cf As New Global.DigiFactIn.Digitalizar.FrmConfigSubidaWebApiLorvivex
        cf.ShowDialog()
        cf.Dispose()
    End Sub
    ''' <summary>
    ''' Works out the clicked card by checking IsMouseOver on each card after all styles have been
    ''' reset. clickFalla ends up True only when some card was under the pointer, so a click on
    ''' empty panel space clears the selection. If more than one card reported IsMouseOver, the last
    ''' one in the loop would win.
    ''' </summary>
    Private Sub TiposDocumento_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        RestaurarCardStyle()
        Dim clickFalla As Boolean = False
        For Each itemCard As Card In TiposDocumento.Children
            If itemCard.IsMouseOver Then
                itemCard.Content.Children(0).Stretch = Stretch.Fill
                itemCard.Content.Children(0).Opacity = 0.6
                itemCard.ToolTip = "HotFolder Seleccionado"
                Dim rutaArchivo As String = itemCard.Tag
                ActualizarHotFolderSeleccionado(rutaArchivo)
                clickFalla = True
            End If
        Next
        If Not clickFalla Then
            ActualizarHotFolderSeleccionado("")
        End If

    End Sub
    Private Sub AbrirCarpetaConfiguracionHotFolder_Click(sender As Object, e As RoutedEventArgs)
        ' Hands the folder path directly to Process.Start when the directory exists, and otherwise
        ' shows the path in a message.
        Dim rutaCarpeta = _Conf.ObtenerCarpetaConfig
        If Directory.Exists(rutaCarpeta) Then
            Process.Start(rutaCarpeta)
        Else
            MessageBox.Show("No se tiene acceso a la carpeta de confiuración." & vbCr & rutaCarpeta, "DigiFactIn.HotFolder", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub
End Class
