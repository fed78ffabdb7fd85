' Keeps a zone template as public fields (bounds, page choice, zone rectangles, cut-point filter
' relations, counts, name and date) and writes them to and reads them from XML files through
' Serializer. Loading builds a separate instance from the file and copies its fields into this
' one.
Imports System.Drawing.Imaging
Imports PriviTix.Utilidades
Imports TorneTra.OCRMultiple

<Serializable>
Public Class PlantillaXmlV4
    Implements ICloneable

    Public AltoZonaBusqueda As Integer

    ''' <summary>
    ''' SinCalcular reads only these four edges.
    ''' </summary>
    Public LeftCuadroMasIzda As Double, TopCuadroMasArriba As Double, RightCuadroMasDcha As Double, BottomCuadroMasAbajo As Double
    Public PaginaZonas As Integer '1 Primera pagina, 2 Última Página.
    Public ZonasSobreImagen As New List(Of Rectangle)

    Public ZonasPuntoCorte As List(Of RelacionConjuntoFiltrosEstandar)
    Public NumeroZonas As Integer
    Public VersionPlantilla As String = "4.0"
    Public NumeroTotalPaginas As Integer
    Public NombrePlantilla As String
    Public FechaModificacion As String = ""

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor; ZonasSobreImagen already comes from its
    ''' field initializer, so only ZonasPuntoCorte is created here.
    ''' </summary>
    Public Sub New()
        LeftCuadroMasIzda = 0 : TopCuadroMasArriba = 0 : RightCuadroMasDcha = 0 : BottomCuadroMasAbajo = 0
        PaginaZonas = 1 '1 Primera pagina, 2 Última Página.
        AltoZonaBusqueda = 0
        ZonasPuntoCorte = New List(Of RelacionConjuntoFiltrosEstandar)
        NumeroZonas = 0
        NumeroTotalPaginas = 0
    End Sub
    ''' <summary>
    ''' Empties the existing lists in place, so references held elsewhere see them empty;
    ''' VersionPlantilla keeps its value.
    ''' </summary>
    Public Sub Clear()
        LeftCuadroMasIzda = 0 : TopCuadroMasArriba = 0 : RightCuadroMasDcha = 0 : BottomCuadroMasAbajo = 0
        PaginaZonas = 1 '1 Primera pagina, 2 Última Página.
        ZonasSobreImagen.Clear()
        AltoZonaBusqueda = 0
        ZonasPuntoCorte.Clear()
        NumeroZonas = 0
        NumeroTotalPaginas = 0
        NombrePlantilla = ""
        FechaModificacion = ""
    End Sub
    ''' <summary>
    ''' True only when every bound is exactly zero; e.g. Right 120 with the rest at zero gives
    ''' False.
    ''' </summary>
    Public Function SinCalcular() As Boolean

        Return (LeftCuadroMasIzda = 0 AndAlso TopCuadroMasArriba = 0 AndAlso RightCuadroMasDcha = 0 AndAlso BottomCuadroMasAbajo = 0)

    End Function
    ''' <summary>
    ''' MemberwiseClone is shallow: the clone shares both lists with this instance, so a zone added
    ''' to one shows in the other.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function
    Public Sub SerializaraXML(ByVal Path As String)

        Dim oSerializer As ISerializer = New Serializer
        oSerializer.XMLSerialize(Of PlantillaXmlV4)(Path, Me)


    End Sub
    ''' <summary>
    ''' Lists are taken by reference from the loaded copy and replace this instance's own;
    ''' VersionPlantilla also comes from the file.
    ''' </summary>
    Public Sub DeserializarDesdeXML(ByVal Path As String)

        Dim oSerializer As ISerializer = New Serializer
        Dim PlantCargada As PlantillaXmlV4 = oSerializer.XMLDeSerialize(Of PlantillaXmlV4)(Path)

        Me.LeftCuadroMasIzda = PlantCargada.LeftCuadroMasIzda
        Me.TopCuadroMasArriba = PlantCargada.TopCuadroMasArriba
        Me.RightCuadroMasDcha = PlantCargada.RightCuadroMasDcha
        Me.BottomCuadroMasAbajo = PlantCargada.BottomCuadroMasAbajo
        Me.PaginaZonas = PlantCargada.PaginaZonas
        Me.ZonasSobreImagen = PlantCargada.ZonasSobreImagen
        Me.AltoZonaBusqueda = PlantCargada.AltoZonaBusqueda
        Me.ZonasPuntoCorte = PlantCargada.ZonasPuntoCorte
        Me.NumeroZonas = PlantCargada.NumeroZonas
        Me.VersionPlantilla = PlantCargada.VersionPlantilla
        Me.NumeroTotalPaginas = PlantCargada.NumeroTotalPaginas
        Me.NombrePlantilla = PlantCargada.NombrePlantilla
        Me.FechaModificacion = PlantCargada.FechaModificacion
    End Sub
End Class
