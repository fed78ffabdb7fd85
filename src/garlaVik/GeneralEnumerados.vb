Imports System.Windows
''' <summary>
''' Values run from 0 in declaration order, so inserting or reordering members shifts every
''' later value.
''' </summary>
Public Enum EnumControlEditImage
    CrearZona
    Seleccion
    CopiarRectangulo

    Scroll
    ZoomRectangulo
    ' Names PriviTix's image editor uses for the same actions.
    selectOCR = CrearZona
    selectionMode = Seleccion
    TextPaint = CopiarRectangulo
    ZoomSeleccion = ZoomRectangulo
End Enum

Public Enum EnumAjusteImagen
    Horizontal
    Vertical
    Tamanno
    ZoomInicial
    ' Names PriviTix's image editor uses for the same fits.
    AjustarImagen = Tamanno
    AjustarPagina = Tamanno
    Toajustealto = Vertical
    ToamañoOriginal = ZoomInicial
End Enum
Public Enum EnumMouseWheelAction
    Zoom
    Scrooll
End Enum
Public Enum EnumGetZonasMode
    ListaRectangulos
    ListaBitmap
    Ambas
End Enum
Public Enum EnumZonasVisibilidad
    Visible
    Ocultas
    VisibleVerde
    ' Names PriviTix's image editor uses for the same states.
    MostrarTodas = Visible
    MostrarSoloZonasTotales = Visible
    OcultarZonasTotales = Ocultas
End Enum
''' <summary>
''' An unset field defaults to Encontrada, the zero member.
''' </summary>
Public Enum EnumTipoZonaAutomatica
    Encontrada
    NoEncontrada
    NoLeida
End Enum
