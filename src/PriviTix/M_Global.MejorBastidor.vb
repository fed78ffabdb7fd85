' Picks one string from the module-level candidate list strBastidores, guided by the parallel code
' list colTipoBastidores and the check ValidarBastidorCorregido. A first pass looks at the raw
' candidates. If nothing valid comes out, a second pass looks at the forms returned by
' CorregiNumBastidor. The choice is returned, and VdudosoBastidor records whether it is doubtful.
' Both lists must be filled in step before BuscarMejorBastidor is called.
Imports ObmezaDocDigitizer
Imports TorneTra
Imports ObmezaRecFormSet
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Xml.XPath
Imports DigiFactIn.DatosAInterpretar
Imports PririLia
Imports FenbeNia
Imports PrisaRo
Imports TorneTra.leoPdfs
Imports TorneTra.xjwPalabra
Imports DalteRix
Imports LorroRa
Imports RestSharp
Imports System.Data.SqlTypes
Imports System.Web
Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports System.Media

Friend Module M_Global

    Public Enum EDiccionario As UInteger
        Nombres = 0
        CCCS = 1
        Telefonos = 2
        Webs = 3
        Emails = 4
        Frases = 5

    End Enum

    Public Structure FILETIME
        Dim dwLowDateTime As Int32
        Dim dwHighDateTime As Int32
    End Structure

    Public Structure lpFileInformation
        Dim dwFileAttributes As Int32
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim dwVolumeSerialNumber As Int32
        Dim nFileSizeHigh As Int32
        Dim nFileSizeLow As Int32
        Dim nNumberOfLinks As Int32
        Dim nFileIndexHigh As Int32
        Dim nFileIndexLow As Int32
    End Structure

    ''' <summary>
    ''' Read at the same position k as strBastidores, so it needs at least as many entries or the
    ''' lookup fails. A code of 1 on a valid item ends the first pass at once.
    ''' </summary>
    Private colTipoBastidores As List(Of Integer)
    Private strUltBastidor As String

    Private strBastidores As List(Of String)

    ''' <summary>
    ''' Set True when another valid item differs from a choice that is already valid. Cleared when a
    ''' code-1 item wins.
    ''' </summary>
    Private VdudosoBastidor As Boolean

    Public Function BuscarMejorBastidor() As String
        strUltBastidor = ""

        ' The first item clears the flag, so it stays True when strBastidores is empty.
        VdudosoBastidor = True
        Dim k As Integer = 0
        For Each item As String In strBastidores
            If k = 0 Then VdudosoBastidor = False
            If strUltBastidor = "" Then
                strUltBastidor = item
                If colTipoBastidores(k) = 1 And ValidarBastidorCorregido(item) Then
                    Exit For
                End If
            Else
                ' A repeat of the current choice that also validates confirms it and stops the
                ' scan.
                If strUltBastidor = item And ValidarBastidorCorregido(item) Then
                    Exit For
                Else
                    If colTipoBastidores(k) = 1 And ValidarBastidorCorregido(item) Then
                        VdudosoBastidor = False
                        strUltBastidor = item
                        Exit For
                    Else
                        ' An invalid choice gives way to a later valid item. Example: for invalid
                        ' "A", then valid "B" and "C", all with code 0, "B" replaces "A" and "C"
                        ' sets the doubt flag.
                        If ValidarBastidorCorregido(strUltBastidor) = False Then
                            If ValidarBastidorCorregido(item) Then
                                strUltBastidor = item
                            End If
                        Else
                            If ValidarBastidorCorregido(item) Then
                                VdudosoBastidor = True
                            End If
                        End If
                    End If
                End If
            End If
            k += 1
        Next
        ' Also reached when the list is empty or every item is empty.
        If (strUltBastidor <> "" And ValidarBastidorCorregido(strUltBastidor) = False) Or strUltBastidor = "" Then
            For Each item As String In strBastidores
                ' The second pass does not reset strUltBastidor, so a non-empty invalid first-pass
                ' choice is replaced only by a corrected item that validates. The doubt flag is
                ' left as it is.
                item = CorregiNumBastidor(item, True)
                If strUltBastidor = "" Then
                    strUltBastidor = item
                Else
                    If strUltBastidor = item And ValidarBastidorCorregido(item) Then
                        Exit For
                    Else
                        If Not ValidarBastidorCorregido(strUltBastidor) Then
                            If ValidarBastidorCorregido(item) Then
                                strUltBastidor = item
                            End If
                        End If
                    End If
                End If
            Next
        End If
        ' Can be empty, or can fail validation, when no candidate passes.
        Return strUltBastidor
    End Function

End Module
