Imports System.IO
Imports PriviTix
Imports TorneTra.OCRMultiple
Imports Xunit

''' <summary>
''' Templates. Saving and loading a template (CPlantillaOCR.GuardarPlantilla*, cargarPlantilla)
''' goes through CntrlEditImaging, whose image surface is 014's WPF control: the v4 template XML
''' that those routines write and read is tested here.
''' </summary>
Public Class PriviTixPlantillasTests

    <Fact>
    Public Sub PlantillaXmlV4_GuardaYCargaZonasYFiltros()
        Dim p As New PlantillaXmlV4 With {.NombrePlantilla = "SUMINISTROS NORTE", .NumeroZonas = 2, .PaginaZonas = 2, .LeftCuadroMasIzda = 12.5, .BottomCuadroMasAbajo = 800}
        p.ZonasSobreImagen.Add(New Rectangle(120, 420, 600, 40))
        p.ZonasSobreImagen.Add(New Rectangle(120, 780, 400, 40))
        p.ZonasPuntoCorte.Add(RelacionConjuntoFiltrosEstandar.SinFiltro)
        p.ZonasPuntoCorte.Add(RelacionConjuntoFiltrosEstandar.Tres)
        Dim archivo = Path.GetTempFileName()
        p.SerializaraXML(archivo)
        Dim leida As New PlantillaXmlV4
        leida.DeserializarDesdeXML(archivo)
        Assert.Equal("SUMINISTROS NORTE", leida.NombrePlantilla)
        Assert.Equal(p.ZonasSobreImagen, leida.ZonasSobreImagen)
        Assert.Equal(p.ZonasPuntoCorte, leida.ZonasPuntoCorte)
        Assert.Equal(2, leida.PaginaZonas)
        Assert.False(leida.SinCalcular())
    End Sub

    <Fact>
    Public Sub ProcesarTxtSAP_ElCentroDestinoConservaSuCeroInicial()
        ' The SAP box as OCR reads it, the centre on top and the total at the bottom.
        Dim archivo = Path.GetTempFileName()
        File.WriteAllLines(archivo, {"0123", "F-1", "05.03.2024", "5100000123", "2024", "RE", "2024", "B11111111", "Papeleria Sur", "100"})
        Dim sap As New ClsProcesarTxtSAP
        Assert.True(sap.ProcesarTxtSAPObmeza(archivo))
        Assert.Equal(Of String)("0123", sap.NCentroDestino)
    End Sub

End Class
