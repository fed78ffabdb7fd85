''' <summary>
''' The other half of clsDatosFacturas: the collections behind the col... properties, filled by
''' the line processing and emptied before each new text, and the check of a company tax ID.
''' </summary>
Partial Public Class clsDatosFacturas
    Private m_colTelefonos As New ColCadenasDiccionario
    Private m_colTelefonosCIF As New ColCadenasDiccionario
    Private m_colEmail As New ColCadenasDiccionario
    Private m_colWEB As New ColCadenasDiccionario
    Private m_colCodigosPostales As New ColCadenasDiccionario
    Private m_colProvincias As New ColCadenasDiccionario
    Private m_colDirecciones As New ColCadenasDiccionario
    Private m_colCIF As New ColCadenasDiccionario
    Private m_colFechas As New ColCadenasDiccionario
    Private m_colNumeros As New ColCadenasDiccionario
    Private m_colNombresProveed As New ColCadenasDiccionario
    Private m_colPalabras As New ColCadenasDiccionario
    Private m_colFrases As New ColCadenasDiccionario
    Private m_colFrasesDescriptivas As New ColCadenasDiccionario
    Private m_colCCC As New ColCadenasDiccionario
    Private m_colMunicipios As New ColCadenasDiccionario
    Private m_colMonedas As New ColCadenasDiccionario
    Private m_colmonedasnegativas As New ColCadenasDiccionario
    Private m_colPorcentajes As New ColCadenasDiccionario

    ''' <summary>
    ''' True when letra, the seven digits and the control character make a valid company tax ID
    ''' (Verificar_CIF); the fourth argument takes no part in it.
    ''' </summary>
    Private Function TestNifJuridica(ByVal letra As String, ByVal digitos As String, ByVal control As String, ByVal otros As String) As Boolean
        Return Verificar_CIF(letra & digitos & control)
    End Function
End Class
