''' <summary>
''' Holds a template's search zones and shifts them to where the same content was found on the
''' scanned page.
''' </summary>
<Serializable()>
Friend Class ResZonasOcrDoc
    Public AltoZonaBusqueda As Integer
    Public LeftCuadroMasIzda As Double
    Public TopCuadroMasArriba As Double
    Public RightCuadroMasDcha As Double
    Public BottomCuadroMasAbajo As Double

    Public DesplazamientoHorizontal As Integer = 0
    Public DesplazamientoVertical As Integer = 0
    Public PaginaZonas As Integer
    Private NumeroZonas As Integer


    'Rectangulos validos para poder hacer busuqeda en una zona del documento
    Public ZonasPuntoCorte As List(Of Rectangle)
    'Rectangulos validos para poder hacer busuqeda en una zona del documento
    Public ZonasRect As List(Of Rectangle)


    'Campos de la plantilla para poder claular la relacion
    Public PlaAltoZonaBusqueda As Integer
    Public PlaLeftCuadroMasIzda As Double
    Public PlaTopCuadroMasArriba As Double
    Public PlaRightCuadroMasDcha As Double
    Public PlaBottomCuadroMasAbajo As Double


    ''' <summary>
    ''' Keeps the template's bounding box and zones. The page box fields stay at 0 until
    ''' ReCalcularZonas fills them.
    ''' </summary>
    Public Sub New(Template As PlantillaXmlV4)

        'GUradmos las medidas de la zona que rodea la plantilla
        PlaLeftCuadroMasIzda = Template.LeftCuadroMasIzda
        PlaTopCuadroMasArriba = Template.TopCuadroMasArriba
        PlaRightCuadroMasDcha = Template.RightCuadroMasDcha
        PlaBottomCuadroMasAbajo = Template.BottomCuadroMasAbajo
        PlaAltoZonaBusqueda = Template.AltoZonaBusqueda

        Me.AltoZonaBusqueda = Me.PlaAltoZonaBusqueda

        Me.NumeroZonas = Template.NumeroZonas
        Me.ZonasRect = Template.ZonasSobreImagen


        'Pagina de las zonas
        Me.PaginaZonas = Template.PaginaZonas


    End Sub


    'Recalcula los rectangulos desplazandoles el X0,Y0 hasta la primera pulsacion
    Private Sub ReCalcularRectangulos()

        Dim DesplazamientoSiY As Integer = 30
        Dim DesplazamientoNoY As Integer = 70

        ' The offset is the page position minus the template position. For example, page left 130
        ' and template left 100 give DesplX 30. CInt rounds halves to even.
        Dim DesplX As Integer = CInt(Me.LeftCuadroMasIzda - Me.PlaLeftCuadroMasIzda)
        Dim DesplY As Integer = CInt(Me.TopCuadroMasArriba - Me.PlaTopCuadroMasArriba)

        ' Zones are rebuilt only when there is an offset, and into a new list. Rectangle is a
        ' structure, so nuevoZona is a copy.
        If (DesplX <> 0 OrElse DesplY <> 0) Then

            Dim zona As Rectangle
            Dim nuevoZona As Rectangle
            Dim nuevaZonas As New List(Of Rectangle) 'Indica que creamos un nuevo array desde 0

            For Each zona In Me.ZonasRect

                nuevoZona = zona
                nuevoZona.X += DesplX
                ' Clamping changes only X and Y; width and height are kept, so a zone can still
                ' run past the page's right or bottom edge.
                If nuevoZona.X < 0 Then nuevoZona.X = 0
                nuevoZona.Y += DesplY
                If nuevoZona.Y < 0 Then nuevoZona.Y = 0
                nuevaZonas.Add(nuevoZona)
            Next

            Me.ZonasRect = nuevaZonas

        End If

        ' This only changes the stored DesplazamientoVertical. ZonasRect has already been moved by
        ' the unadjusted DesplY, so the two can differ. For example, -20 becomes -10 in the first
        ' branch, and 20 becomes 30 in the second.
        If (DesplY < 0) Then

            If (Me.PlaTopCuadroMasArriba < Me.BottomCuadroMasAbajo) Then

                DesplY = CInt(DesplY - DesplY / 2)
            Else
                DesplY = DesplY

            End If


        ElseIf (DesplY > 0) Then

            If (Me.PlaBottomCuadroMasAbajo < Me.TopCuadroMasArriba) Then

                DesplY = CInt(DesplY + DesplY / 2)

            Else
                DesplY = DesplY
            End If
        End If

        Me.DesplazamientoHorizontal = DesplX
        Me.DesplazamientoVertical = DesplY

    End Sub

    Public Function ReCalcularZonas(PrimerParrafo As Rectangle, Optional pagina As Integer = 1) As Boolean

        Dim DrawBinary As Boolean = False
        QuararelLog.LogServidor("--Relleno filleform--")

        ' The box fields are overwritten before the height check, so they hold the new rectangle
        ' even when False is returned.
        Me.AltoZonaBusqueda = PrimerParrafo.Height

        Me.LeftCuadroMasIzda = PrimerParrafo.Left
        Me.TopCuadroMasArriba = PrimerParrafo.Top
        Me.RightCuadroMasDcha = PrimerParrafo.Right
        Me.BottomCuadroMasAbajo = PrimerParrafo.Bottom

        ' A rectangle of zero height leaves ZonasRect and both offsets unchanged.
        If Me.AltoZonaBusqueda = 0 Then
            Return False
        End If

        'Tenemos que recalcualar los rectangulos segun la posicion actual del documento
        ReCalcularRectangulos()
        QuararelLog.LogServidor("--Zonas ajustadas--")
        Return True

    End Function


End Class
