' Builds a list of UpdateInfo entries, one per product and branch, plus a list of TaskInfo
' entries, from an updates XML document. InitializefromXmlDoc runs in a fixed order: base
' products, then override blocks that match this machine, then legacy products, then tasks. The
' last three stages merge into existing entries by product and branch, and a later source wins
' when its priority is equal or higher. Overrides are matched by a DNI list checked against a
' database, the machine GUID, the installation GUID and a licences ID. DownloadXml fetches the
' document over FTP into a temporary file and copies it to DefaultPath, and the parameterless
' constructor reads that file, falling back to an embedded resource.
Option Compare Text

Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Generic types cannot be exposed to COM, so this List subclass is hidden from it.
''' </summary>
<ComVisible(False)> _
Public Class UpdatesInfo
    Inherits List(Of UpdateInfo)

    ''' <summary>
    ''' Only GetOverridesByInstallationGUID reads this field, for the installation GUID.
    ''' </summary>
    Private _confUtl As New ClsConfigUtl

    ''' <summary>
    ''' InitializefromXmlDoc appends to this list and never clears it, so calling it twice on one
    ''' instance duplicates both tasks and products.
    ''' </summary>
    Public Property TasksInfo As New List(Of TaskInfo)

    Public Shared ReadOnly Property DefaultPath As String
        Get
            Return Path.Combine(LibreriaBaseMain.MainDataDirectory, _
                                Path.GetFileName(LibreriaBaseMain.MainUrl))
        End Get
    End Property

    ''' <summary>
    ''' Uses DefaultPath and the FTP timeout from the loaded or default QuameTraConfig.
    ''' </summary>
    Public Shared Function DownloadXml() As Boolean
        Dim conf = QuameTraConfig.LoadOrDefault
        Return DownloadXml(DefaultPath, conf.ConnectivityCheck.FtpMiliSecondsTimeOut)
    End Function

    ''' <summary>
    ''' The download lands in a fresh temp file first, so a failed transfer never touches localPath;
    ''' only a complete file is copied over it. Every exception is logged and turned into False.
    ''' </summary>
    Public Shared Function DownloadXml(ByVal localPath As String, ByVal timeOut As Integer) As Boolean
        Dim tempPath As String = String.Empty
        Try
            Dim ftp As New ClsFtp, mensaje As String = String.Empty, username As String = String.Empty
            ' Regenerates the random name until it does not collide with an existing file.
            Do
                tempPath = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".xml")
            Loop While File.Exists(tempPath)

            SimpleLog.Log("Intentando descargar archivo online " & LibreriaBaseMain.MainUrl & " a " & tempPath)
            ' On failure it returns False straight away; the Finally block still removes any
            ' partial temp file.
            If Not ftp.DownloadFromFtp(LibreriaBaseMain.MainUrl, tempPath, mensaje, "", "") Then
                Return False
            End If

            SimpleLog.Log("Archivo descargado a " & tempPath)
            Dim rnd As New Random
            Dim intento As Integer = 1
            ' Allows up to three copy attempts with two waits between them: a failure on attempt 1
            ' makes intento 2 and waits, a failure on attempt 2 makes it 3 and waits, and a
            ' failure on attempt 3 makes it 4, which is over 3, so the loop returns False without
            ' a third wait.
            Do
                Try
                    ' Overwrite is True, so an earlier local copy is replaced.
                    File.Copy(tempPath, localPath, True)
                    SimpleLog.Log(tempPath & " copiado como " & localPath)
                    Exit Do
                Catch ex As Exception
                    SimpleLog.Log(ex.Message)
                    SimpleLog.Log(ex.ToString)
                End Try
                ' Random.Next excludes its upper bound, so the wait is 500 to 999 ms; under a
                ' debugger, integer division by 10000 makes it 0, so retries run with no pause.
                Dim wait = rnd.Next(500, 1000)
                If System.Diagnostics.Debugger.IsAttached Then
                    wait = wait \ 10000
                End If
                intento += 1
                If intento > 3 Then
                    SimpleLog.Log("No se ha podido copiar el archivo " & tempPath & " como " & localPath)
                    Return False
                End If
                Dim cuando = DateTime.Now.AddMilliseconds(wait)
                ' This is floating-point division, so 750 ms is logged as 0.75 seconds.
                SimpleLog.Log("Esperando " & wait / 1000 & " segundos. Se volverá a comprobar a las " & cuando)
                System.Threading.Thread.Sleep(wait)
            Loop
            Return True
        Catch ex As Exception
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            Return False
        Finally
            ' Runs on success as well, so the temp file is removed every time; a delete error is
            ' swallowed so it cannot change the return value.
            Try
                If Not String.IsNullOrEmpty(tempPath) AndAlso File.Exists(tempPath) Then
                    File.Delete(tempPath)
                End If
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Seeds DefaultPath from the embedded resource when the file is absent; if loading fails, the
    ''' file is rewritten from the resource and loaded again, and a failure of that second load
    ''' propagates. InitializefromXmlDoc sits outside the Try, so its exceptions also reach the
    ''' caller.
    ''' </summary>
    Public Sub New()
        Dim pathLocal = DefaultPath
        If Not File.Exists(pathLocal) Then
            File.WriteAllText(pathLocal, My.Resources.lorvivex_updates)
        End If
        Dim xmlDoc = New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the document are not fetched.
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(pathLocal)
        Catch ex As Exception
            File.WriteAllText(pathLocal, My.Resources.lorvivex_updates)
            xmlDoc.Load(pathLocal)
        End Try
        InitializefromXmlDoc(xmlDoc)
    End Sub

    ''' <summary>
    ''' No fallback here: a missing or malformed file throws from Load.
    ''' </summary>
    Public Sub New(pathXml As String)
        Dim xmlDoc As New XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(pathXml)
        InitializefromXmlDoc(xmlDoc)
    End Sub

    Public Sub New(xmlDoc As XmlDocument)
        InitializefromXmlDoc(xmlDoc)
    End Sub

    ''' <summary>
    ''' Priority rules: base products take 0 unless their own priority child says otherwise; an
    ''' override block supplies its priority attribute as the default for its products; legacy
    ''' products default to 0. Because legacy runs after overrides, a legacy entry at priority 0
    ''' replaces an override entry at 0 but not one at 5.
    ''' </summary>
    Public Sub InitializefromXmlDoc(xmlDoc As XmlDocument)
        Dim guid = LibreriaBaseMain.GetMachineGUID.ToLower()
        ' Base products are added without a duplicate check; if two share product and branch, both
        ' stay, and FindProduct, and so every later merge, sees only the first.
        For Each productNode As XmlNode In xmlDoc.SelectNodes("/updates/product")
            Dim upd = NewProductFromXmlNode(productNode, 0)
            Me.Add(upd)
        Next

        'update-override es opcional
        'obtener lista de máquinas a overrider
        For Each ndMaquinaOverride As XmlNode In GetOverrides(xmlDoc)
            'obtener produtos override
            Dim priority = 0
            ' An absent or non-numeric priority attribute leaves the default at 0; a product's own
            ' priority child still takes precedence inside NewProductFromXmlNode.
            Dim xmlNodPriority = ndMaquinaOverride.SelectSingleNode("@priority")
            If xmlNodPriority IsNot Nothing Then
                If Not Integer.TryParse(xmlNodPriority.InnerText, priority) Then
                    priority = 0
                End If
            End If
            For Each producto As XmlNode In ndMaquinaOverride.SelectNodes("product")
                Dim updFromOverride = NewProductFromXmlNode(producto, priority)
                Dim itemExistente = FindProduct(updFromOverride)
                If itemExistente IsNot Nothing Then
                    ' The test is >=, so an equal priority still overwrites; for example, an
                    ' override at 0 replaces a base entry at 0, while one at -1 is ignored.
                    ' Product and Branch are not copied because they are the match key, and
                    ' UpdateInfo members not listed here keep their base values.
                    If updFromOverride.Priority >= itemExistente.Priority Then
                        itemExistente.Version = updFromOverride.Version
                        itemExistente.SetupUrl = updFromOverride.SetupUrl
                        itemExistente.Hash = updFromOverride.Hash
                        itemExistente.Sha256 = updFromOverride.Sha256
                        itemExistente.InstallOnDate = updFromOverride.InstallOnDate
                        itemExistente.Priority = updFromOverride.Priority
                    End If
                Else
                    ' An override for a product and branch with no base entry is added as a new
                    ' item.
                    Me.Add(updFromOverride)
                End If
            Next
        Next

        For Each productNode As XmlNode In xmlDoc.SelectNodes("/updates/legacy/product")
            Dim updFromLegacy = NewProductFromXmlNode(productNode, 0)
            Dim itemExistente = FindProduct(updFromLegacy)
            If itemExistente IsNot Nothing Then
                If updFromLegacy.Priority >= itemExistente.Priority Then
                    itemExistente.Version = updFromLegacy.Version
                    itemExistente.SetupUrl = updFromLegacy.SetupUrl
                    itemExistente.Hash = updFromLegacy.Hash
                    itemExistente.Sha256 = updFromLegacy.Sha256
                    itemExistente.InstallOnDate = updFromLegacy.InstallOnDate
                    itemExistente.Priority = updFromLegacy.Priority
                End If

            Else
                Me.Add(updFromLegacy)
            End If
        Next

        'tasks
        'ilorvivex
        For Each taskNode As XmlNode In xmlDoc.SelectNodes("/updates/ilorvivex-tasks/ilorvivex-task")
            Dim xmlNodName = taskNode.SelectSingleNode("@name")
            ' Tasks without a non-blank name attribute are skipped entirely.
            If xmlNodName Is Nothing OrElse
                String.IsNullOrEmpty(xmlNodName.Value.Trim) Then
                Continue For
            End If
            Dim taskI As New TaskInfo With {.Name = xmlNodName.Value}
            Dim selectiveXmlNod = taskNode.SelectSingleNode("@selective")
            ' Selective is set only when the attribute is non-blank; otherwise TaskInfo keeps its
            ' own default.
            If selectiveXmlNod IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(selectiveXmlNod.Value.Trim) Then
                taskI.Selective = BoolFromStr(selectiveXmlNod.Value)
            End If
            Dim machineXmlNod = taskNode.SelectSingleNode("machine-guid")
            If machineXmlNod IsNot Nothing Then
                For Each guidNode As Xml.XmlNode In machineXmlNod.SelectNodes("guid")

                    ' Blank guid elements are skipped; the others are stored untrimmed and with
                    ' their original case.
                    If String.IsNullOrEmpty(guidNode.InnerText.Trim) Then
                        Continue For
                    End If
                    taskI.MachineGUIDs.Add(guidNode.InnerText)
                Next
            End If
            Dim insXmlNod = taskNode.SelectSingleNode("installation-guid")
            If insXmlNod IsNot Nothing Then
                For Each guidNode As Xml.XmlNode In insXmlNod.SelectNodes("guid")
                    If String.IsNullOrEmpty(guidNode.InnerText.Trim) Then
                        Continue For
                    End If
                    taskI.InstallationGUIDs.Add(guidNode.InnerText)
                Next
            End If
            TasksInfo.Add(taskI)
        Next
    End Sub

    ''' <summary>
    ''' Unrecognised text, such as "yes" or "2", yields False, as does Nothing. Option Compare Text
    ''' already makes the Select Case case-insensitive, so ToLower is redundant there; for example,
    ''' "Sí" matches "sí" and gives True.
    ''' </summary>
    Private Function BoolFromStr(ByVal strValor As String) As Boolean
        Dim resultado As Boolean = False
        If strValor Is Nothing Then
            Return False
        End If
        Select Case strValor.ToLower
            Case "1", "-1", "true", "verdadero", "si", "sí"
                resultado = True
            Case "0", "false", "falso", "no"
                resultado = False
            Case Else
                resultado = False
        End Select
        Return resultado
    End Function

    ''' <summary>
    ''' Collects matching override blocks from four sources in this order: DNI, machine GUID,
    ''' installation GUID, then licences ID. The reference check keeps a block matched by several
    ''' sources only once, at its first position. That order is the order of application, so with
    ''' equal priorities a block matched only by licence ID overrides one matched by DNI. With no
    ''' update-overrides element under the root, the result is empty.
    ''' </summary>
    Private Function GetOverrides(xmldoc As XmlDocument) As List(Of XmlNode)
        Dim result As New List(Of XmlNode)
        Dim ndUpdtOverrides = xmldoc.DocumentElement.SelectSingleNode("update-overrides")
        If ndUpdtOverrides Is Nothing Then
            Return result
        End If
        'update-override es opcional
        'obtener lista de máquinas a overrider
        'bajo cada <update-overrides>
        Dim ndlOverrides = ndUpdtOverrides.SelectNodes("update-override")

        Dim byDNI = GetOverridesByDNI(ndlOverrides)
        For Each updtOverride In byDNI
            If Not result.Contains(updtOverride) Then
                result.Add(updtOverride)
            End If
        Next

        Dim byGUID = GetOverridesByGUID(ndlOverrides)
        For Each updtOverride In byGUID
            If Not result.Contains(updtOverride) Then
                result.Add(updtOverride)
            End If
        Next

        Dim byInstallationGUID = GetOverridesByInstallationGUID(ndlOverrides)
        For Each updtOverride In byInstallationGUID
            If Not result.Contains(updtOverride) Then
                result.Add(updtOverride)
            End If
        Next

        For Each updtOverride In GetOverridesByLicensesID(ndlOverrides)
            If Not result.Contains(updtOverride) Then
                result.Add(updtOverride)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Normalises both sides by lowercasing, stripping one pair of surrounding braces and removing
    ''' dashes, so "{AB-CD}" and "abcd" match. A missing or empty installation GUID, or any
    ''' exception, yields an empty list.
    ''' </summary>
    Private Function GetOverridesByInstallationGUID(ndlOverrides As XmlNodeList) As List(Of XmlNode)
        Dim result As New List(Of XmlNode)
        Try
            Dim strInstallationGuid As String = String.Empty
            Try
                strInstallationGuid = _confUtl.InstallationGUID
                If String.IsNullOrEmpty(strInstallationGuid) Then
                    Return result
                End If
            Catch ex As Exception
                Return result
            End Try
            strInstallationGuid = strInstallationGuid.ToLower
            If strInstallationGuid.StartsWith("{") And _
                strInstallationGuid.EndsWith("}") Then
                strInstallationGuid = strInstallationGuid.Substring(1, strInstallationGuid.Length - 2)
            End If
            strInstallationGuid = strInstallationGuid.Replace("-", "")

            For Each xmlndOverride As Xml.XmlNode In ndlOverrides
                Dim xmlNodGuids = xmlndOverride.SelectSingleNode("installation-guid")
                If xmlNodGuids IsNot Nothing Then
                    For Each guidNode As Xml.XmlNode In xmlNodGuids.SelectNodes("guid")
                        Dim strGuid = guidNode.InnerText
                        strGuid = strGuid.ToLower
                        If strGuid.StartsWith("{") And _
                            strGuid.EndsWith("}") Then
                            strGuid = strGuid.Substring(1, strGuid.Length - 2)
                        End If
                        strGuid = strGuid.Replace("-", "")
                        If strGuid = strInstallationGuid Then
                            result.Add(xmlndOverride)
                            ' Stops at the first matching guid, so each block is added at most
                            ' once.
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            result = New List(Of XmlNode)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Uses the same normalisation as the installation GUID, here against machine-guid/guid; an
    ''' exception anywhere, including from GetMachineGUID or its result, gives an empty list.
    ''' </summary>
    Private Function GetOverridesByGUID(ndlOverrides As XmlNodeList) As List(Of XmlNode)
        Dim result As New List(Of XmlNode)
        Try
            Dim myGuid = LibreriaBaseMain.GetMachineGUID().ToLower
            myGuid = myGuid.ToLower
            If myGuid.StartsWith("{") And _
                myGuid.EndsWith("}") Then
                myGuid = myGuid.Substring(1, myGuid.Length - 2)
            End If
            myGuid = myGuid.Replace("-", "")
            For Each xmlndOverride As Xml.XmlNode In ndlOverrides
                Dim xmlNodGuids = xmlndOverride.SelectSingleNode("machine-guid")
                If xmlNodGuids IsNot Nothing Then
                    For Each guidNode As Xml.XmlNode In xmlNodGuids.SelectNodes("guid")
                        Dim strGuid = guidNode.InnerText
                        strGuid = strGuid.ToLower
                        If strGuid.StartsWith("{") And _
                            strGuid.EndsWith("}") Then
                            strGuid = strGuid.Substring(1, strGuid.Length - 2)
                        End If
                        strGuid = strGuid.Replace("-", "")
                        If strGuid = myGuid Then
                            result.Add(xmlndOverride)
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            result = New List(Of XmlNode)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Compares the id case-insensitively but without trimming or brace and dash removal; an empty
    ''' licences ID gives no matches.
    ''' </summary>
    Private Function GetOverridesByLicensesID(ndlOverrides As XmlNodeList) As List(Of XmlNode)
        Dim result As New List(Of XmlNode)
        Try
            Dim strLicensesId = GetLicensesID()
            If String.IsNullOrEmpty(strLicensesId) Then
                Return result
            End If
            For Each xmlndOverride As Xml.XmlNode In ndlOverrides
                Dim xmlNodGuids = xmlndOverride.SelectSingleNode("licenses-id")
                If xmlNodGuids IsNot Nothing Then
                    For Each guidNode As Xml.XmlNode In xmlNodGuids.SelectNodes("id")
                        Dim strId = guidNode.InnerText
                        If strId.ToLower = strLicensesId.ToLower Then
                            result.Add(xmlndOverride)
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            result = New List(Of XmlNode)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' For each block with a lista-dni element, it queries the database for active DNIs since a
    ''' cutoff and matches any of them against the listed dni values, with both sides lowercased.
    ''' Any exception, such as a database failure, discards the whole result, including blocks
    ''' already matched.
    ''' </summary>
    Private Function GetOverridesByDNI(ndlOverrides As XmlNodeList) As List(Of XmlNode)
        Dim result As New List(Of XmlNode)
        Try
            Dim indice = 1
            For Each xmlndOverride In ndlOverrides
                Dim ndListaDni As XmlNode = xmlndOverride.SelectSingleNode("lista-dni")
                If ndListaDni Is Nothing Then
                    Continue For
                End If
                'si tiene atributo 'number-of-months' => meses atrás para buscar dni en tabla notaros
                Dim numberOfMonths = 3
                Dim xmlNumberOfMonths = ndListaDni.Attributes("number-of-months")
                If xmlNumberOfMonths IsNot Nothing Then
                    Dim tmpNumberOfMonths As Integer
                    If Integer.TryParse(xmlNumberOfMonths.Value,
                                        tmpNumberOfMonths) Then
                        numberOfMonths = tmpNumberOfMonths
                    End If
                End If
                ' An absent, non-numeric, zero or negative number-of-months gives 3; for example,
                ' "0" becomes 3, and "6" sets the cutoff six months before today.
                If numberOfMonths <= 0 Then
                    numberOfMonths = 3
                End If
                Dim dnis As New List(Of String)
                For Each dni As XmlNode In ndListaDni.SelectNodes("dni")
                    If Not String.IsNullOrEmpty(dni.InnerText.Trim) Then
                        dnis.Add(dni.InnerText.ToLower)
                    End If
                Next
                Dim fechaLimiteNotarios As DateTime
                Dim listaDniNotariosActivos As List(Of String)
                ' The database is queried only for blocks with at least one non-blank dni, and
                ' each such block opens its own MdbConnection query.
                If dnis.Count > 0 Then
                    fechaLimiteNotarios = Today.AddMonths(-numberOfMonths)
                    Dim mdbConn As New MdbConnection
                    listaDniNotariosActivos = mdbConn.GetListaDniNotariosActivos(fechaLimiteNotarios)

                    For Each dniNotarioActivo In listaDniNotariosActivos
                        If dnis.Contains(dniNotarioActivo.ToLower) Then
                            result.Add(xmlndOverride)
                            Exit For
                        End If
                    Next
                End If
                indice += 1
            Next
        Catch ex As Exception
            result = New List(Of XmlNode)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Errors are logged and return an empty string, which makes GetOverridesByLicensesID match
    ''' nothing.
    ''' </summary>
    Private Function GetLicensesID() As String
        Try
            Dim id As New Agente.ClsUniqueID
            Return id.GetUniqueID
        Catch ex As Exception
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The name attribute and the version, setup-url and hash children are required: if any is
    ''' missing, .InnerText throws a NullReferenceException that propagates out of
    ''' InitializefromXmlDoc. The branch attribute and the sha256 child default to empty.
    ''' </summary>
    Public Shared Function NewProductFromXmlNode(ndProduct As XmlNode, defaultPriority As Integer) As UpdateInfo
        Dim strProduct = ndProduct.SelectSingleNode("@name").InnerText
        Dim strBranch = String.Empty
        Dim xmlNodBranch = ndProduct.SelectSingleNode("@branch")
        If xmlNodBranch IsNot Nothing Then
            strBranch = xmlNodBranch.InnerText
        End If
        Dim strVersion = ndProduct.SelectSingleNode("version").InnerText
        Dim strSetupURL = ndProduct.SelectSingleNode("setup-url").InnerText
        Dim strHash = ndProduct.SelectSingleNode("hash").InnerText
        Dim strSha256 = String.Empty
        If ndProduct.SelectSingleNode("sha256") IsNot Nothing Then
            strSha256 = ndProduct.SelectSingleNode("sha256").InnerText
        End If
        Dim result = New UpdateInfo With {.Product = strProduct,
                                          .Branch = strBranch,
                                          .Version = strVersion,
                                          .SetupUrl = strSetupURL,
                                          .Hash = strHash,
                                          .Sha256 = strSha256,
                                          .InstallOnDate = Nothing,
                                          .Priority = defaultPriority}
        ' InstallOnDate is changed from the initializer value only when install-on-date parses
        ' under the current culture.
        Dim installOnDate As DateTime = Nothing
        Dim xmlNodInstallOn = ndProduct.SelectSingleNode("install-on-date")
        If xmlNodInstallOn IsNot Nothing AndAlso
            DateTime.TryParse(xmlNodInstallOn.InnerText, installOnDate) Then
            result.InstallOnDate = installOnDate
        End If
        Dim tmpPriority As Integer
        Dim xmlNodPriority = ndProduct.SelectSingleNode("priority")
        ' A numeric priority child replaces defaultPriority, so a block priority of 5 and a
        ' product priority of 2 give 2; non-numeric text keeps the default.
        If xmlNodPriority IsNot Nothing Then
            Dim strPriority As String = xmlNodPriority.InnerText
            If Integer.TryParse(strPriority, tmpPriority) Then
                result.Priority = tmpPriority
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the first item whose Product and Branch match, or Nothing when none does. Option
    ''' Compare Text makes the match case-insensitive, and VB string equality treats Nothing as
    ''' empty, so a Nothing branch matches "".
    ''' </summary>
    Public Function FindProduct(p As UpdateInfo) As UpdateInfo
        For Each item As UpdateInfo In Me
            If item.Product = p.Product And
                item.Branch = p.Branch Then
                Return item
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same matching rules as the other overload, taking the product id and branch
    ''' directly.
    ''' </summary>
    Public Function FindProduct(productID As String, branch As String) As UpdateInfo
        For Each item As UpdateInfo In Me
            If item.Product = productID And
                item.Branch = branch Then
                Return item
            End If

        Next
        Return Nothing
    End Function

End Class
