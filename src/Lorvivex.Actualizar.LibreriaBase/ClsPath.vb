' Builds and splits file-system paths as plain strings, and finds where Word and Access are
' installed by reading the Windows registry. Combinar2 is the joiner that the other builders use:
' UnirPaths chains it, CombinarDirArchExt adds an extension after it, and ComponerRuta uses both
' to reassemble the ClsPathItems that DescomponerRuta produces. The executable lookups try an
' application class's COM server registration first, then the App Paths entry for the executable
' name. The class keeps no state, so its methods can be called in any order.
Option Compare Text
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System
Imports System.IO

Public Class ClsPath

    ''' <summary>
    ''' Puts exactly one separator between two non-empty parts, dropping one when both sides have
    ''' one. For example, "C:\a\" with "\b" gives "C:\a\b", and "C:\a" with "b" gives "C:\a\b".
    ''' Nothing counts as empty, and an empty side returns the other side unchanged.
    ''' </summary>
    Public Function Combinar2(ByVal strPath1 As String, ByVal strPath2 As String) As String

        Dim strRta As String = ""

        If strPath1 Is Nothing Then strPath1 = ""
        If strPath2 Is Nothing Then strPath2 = ""

        If strPath1 = "" And strPath2 = "" Then
            Return ""
        ElseIf strPath1 = "" And strPath2 <> "" Then
            Return strPath2
        ElseIf strPath1 <> "" And strPath2 = "" Then
            Return strPath1
        Else

            If strPath1.EndsWith(System.IO.Path.DirectorySeparatorChar) And _
                strPath2.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                strRta = strPath1 & strPath2.Substring(1)
            ElseIf strPath1.EndsWith(System.IO.Path.DirectorySeparatorChar) And _
                Not strPath2.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                strRta = strPath1 & strPath2
            ElseIf Not strPath1.EndsWith(System.IO.Path.DirectorySeparatorChar) And _
                strPath2.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                strRta = strPath1 & strPath2
            Else
                strRta = strPath1 & System.IO.Path.DirectorySeparatorChar & strPath2
            End If

            Return strRta
        End If

    End Function

    Public Function CombinarDirArchExt(strCarpeta As String, strArchivo As String, _
                                       strExtension As String) As String

        Dim strRta As String = ""

        If strCarpeta Is Nothing Then strCarpeta = ""
        If strArchivo Is Nothing Then strArchivo = ""
        If strExtension Is Nothing Then strExtension = ""

        strRta = Combinar2(strCarpeta, strArchivo)

        ' A dot is written once whether it ends the file name, starts the extension or neither,
        ' e.g. "f." with ".txt" gives "f.txt". An empty extension adds no dot.
        If strArchivo.EndsWith(".") And strExtension.StartsWith(".") Then
            strRta = strRta & strExtension.Substring(1)
        ElseIf strArchivo.EndsWith(".") And Not strExtension.StartsWith(".") Then
            strRta = strRta & strExtension
        ElseIf Not strArchivo.EndsWith(".") And strExtension.StartsWith(".") Then
            strRta = strRta & strExtension
        ElseIf strExtension <> "" Then
            strRta = strRta & "." & strExtension
        End If

        Return strRta

    End Function

    ''' <summary>
    ''' Uses the same single-dot rule as CombinarDirArchExt on a bare name, so "f" with "txt" gives
    ''' "f.txt". Nothing is not replaced here, so both arguments must be strings before EndsWith and
    ''' StartsWith run.
    ''' </summary>
    Public Function CombinarArchExt(strArchivo As String, strExtension As String) As String

        Dim strRta As String = strArchivo

        If strArchivo.EndsWith(".") And strExtension.StartsWith(".") Then
            strRta = strRta & strExtension.Substring(1)
        ElseIf strArchivo.EndsWith(".") And Not strExtension.StartsWith(".") Then
            strRta = strRta & strExtension
        ElseIf Not strArchivo.EndsWith(".") And strExtension.StartsWith(".") Then
            strRta = strRta & strExtension
        ElseIf strExtension <> "" Then
            strRta = strRta & "." & strExtension
        End If

        Return strRta

    End Function

    ''' <summary>
    ''' Every part goes through Combinar2, so empty optional parts add no separator. For example,
    ''' "C:", "a", "", "b" gives "C:\a\b".
    ''' </summary>
    Public Function UnirPaths(strPath1 As String, strPath2 As String, Optional strPath3 As String = "", Optional strPath4 As String = "", Optional strPath5 As String = "") As String

        Dim strRta As String
        strRta = Combinar2(strPath1, strPath2)
        strRta = Combinar2(strRta, strPath3)
        strRta = Combinar2(strRta, strPath4)
        strRta = Combinar2(strRta, strPath5)

        Return strRta

    End Function

    ''' <summary>
    ''' True appends one backslash when it is missing, and False strips one when it is present, so
    ''' "C:\a\\" with False becomes "C:\a\". Nothing and "" both give "". The code uses a literal
    ''' "\" rather than DirectorySeparatorChar.
    ''' </summary>
    Public Function Contrabarra(bTerminarConCb As Boolean, strPath As String) As String

        Dim strRta As String

        If strPath Is Nothing Then
            strRta = ""
        ElseIf strPath = "" Then
            strRta = ""
        Else
            strRta = strPath

            If bTerminarConCb And strPath.EndsWith("\") Then
            ElseIf bTerminarConCb And Not strPath.EndsWith("\") Then
                strRta = strRta & "\"
            ElseIf Not bTerminarConCb And strPath.EndsWith("\") Then
                strRta = strPath.Substring(0, strPath.Length - 1)
            ElseIf Not bTerminarConCb And Not strPath.EndsWith("\") Then
            End If

        End If

        Return strRta

    End Function

    ''' <summary>
    ''' Tries Word's COM registration first, then App Paths, and gives "" if neither is found.
    ''' RutaMsAccessExe follows the same two steps for Access.
    ''' </summary>
    Public ReadOnly Property RutaWinWordExe As String
        Get
            Dim strWordPath As String
            strWordPath = ExePathFromApplicationClass("Word.Application")
            If Not String.IsNullOrEmpty(strWordPath) Then Return strWordPath
            strWordPath = ExePathFromExeName("Winword.exe")
            If Not String.IsNullOrEmpty(strWordPath) Then Return strWordPath
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property RutaMsAccessExe As String
        Get
            Dim strAccessPath As String
            strAccessPath = ExePathFromApplicationClass("Access.Application")
            If Not String.IsNullOrEmpty(strAccessPath) Then Return strAccessPath
            strAccessPath = ExePathFromExeName("MSACCESS.EXE")
            If Not String.IsNullOrEmpty(strAccessPath) Then Return strAccessPath
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Reads the CLSID under the application class key in HKEY_CLASSES_ROOT, then reads that
    ''' CLSID's LocalServer32 default value. It gives "" if either key is missing. The keys are
    ''' opened read-only, and the Using blocks dispose them even on an early Return.
    ''' </summary>
    Public Function ExePathFromApplicationClass(applicationClass As String) As String

        Using clsidKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(applicationClass & "\CLSID", False)
            If clsidKey Is Nothing Then Return String.Empty
            Dim clsid As String = CStr(clsidKey.GetValue("", ""))

            Using serverKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(String.Format("CLSID\{0}\LocalServer32", clsid), False)
                If serverKey Is Nothing Then Return String.Empty
                Dim serverPath As String = CStr(serverKey.GetValue("", ""))
                ' The stored command may carry switches. If it is not an existing file, it is cut
                ' just after the last ".exe", found case-insensitively, so "C:\P\WINWORD.EXE
                ' /Automation" becomes "C:\P\WINWORD.EXE". Without ".exe" the result is "".
                If File.Exists(serverPath) Then Return serverPath
                Dim exeSuffix As String = ".exe"
                Dim exeSuffixIndex As Integer = serverPath.ToLower().LastIndexOf(exeSuffix.ToLower())
                If exeSuffixIndex <> -1 Then Return serverPath.Substring(0, exeSuffixIndex + exeSuffix.Length)
            End Using
        End Using
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the default value of the App Paths key for exeName under HKEY_LOCAL_MACHINE, or ""
    ''' if the key or value is missing. The result is not checked against the disk.
    ''' </summary>
    Public Function ExePathFromExeName(exeName As String) As String

        Dim strRta As String
        Dim regSpecificPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & exeName

        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(regSpecificPath, False)
            If regKey Is Nothing Then Return ""
            strRta = CStr(regKey.GetValue("", ""))
        End Using

        Return strRta

    End Function


    ''' <summary>
    ''' Splits a path into parts that ComponerRuta can rebuild. For example, "C:\a\b\f.txt" gives
    ''' "C:\", "a\b", "f" and "txt".
    ''' </summary>
    Public Function DescomponerRuta(ByVal FullPath As String) As ClsPathItems

        Dim objRta As ClsPathItems
        objRta = New ClsPathItems()

        objRta.Drive = System.IO.Path.GetPathRoot(FullPath)

        Dim strAux As String
        strAux = FullPath
        ' "C:\a\b\f.txt" has length 12, minus "f.txt" (5) and its separator gives "C:\a\b", then
        ' dropping the root "C:\" leaves Directory "a\b". A file directly in the root, such as
        ' "C:\f.txt", or a bare "f.txt" gives an empty Directory.
        strAux = strAux.Substring(0, Math.Max(0, strAux.Length - System.IO.Path.GetFileName(FullPath).Length - 1))
        ' For "C:\f.txt" the previous step leaves "C:", which is shorter than the root "C:\".
        ' Math.Min clamps the start to 2, so Substring stays in range.
        strAux = strAux.Substring(Math.Min(strAux.Length, System.IO.Path.GetPathRoot(FullPath).Length))
        objRta.Directory = strAux

        objRta.FileName = System.IO.Path.GetFileNameWithoutExtension(FullPath)

        objRta.Extension = System.IO.Path.GetExtension(FullPath)
        ' GetExtension includes the leading dot and gives "" when there is no extension. Only the
        ' dot is removed.
        If objRta.Extension.StartsWith(".") Then objRta.Extension = objRta.Extension.Substring(1)

        Return objRta

    End Function

    ''' <summary>
    ''' Drive and Directory are joined first, then the name and extension are added with one
    ''' separator and one dot. Nothing parts count as empty, including the Extension that a new
    ''' ClsPathItems leaves as Nothing. A Nothing argument gives "".
    ''' </summary>
    Public Function ComponerRuta(ByVal partesPath As ClsPathItems) As String

        Dim strRta As String

        If partesPath Is Nothing Then
            strRta = ""
        Else
            strRta = Combinar2(partesPath.Drive, partesPath.Directory)
            strRta = CombinarDirArchExt(strRta, partesPath.FileName, partesPath.Extension)
        End If

        Return strRta

    End Function

    Public Function GetExtension(ByVal strPath As String) As String

        Dim strExt As String

        strExt = System.IO.Path.GetExtension(strPath)

        If strExt.StartsWith(".") Then strExt = strExt.Substring(1)

        Return strExt

    End Function

    ''' <summary>
    ''' For a root such as "C:\", Directory.GetParent returns Nothing, so reading FullName throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function GetParentFolder(ByVal strPath As String) As String

        Return System.IO.Directory.GetParent(strPath).FullName

    End Function

    ''' <summary>
    ''' Returns only the innermost folder name, so "C:\a\b\f.txt" gives "b".
    ''' </summary>
    Public Function GetParentDirectoryBaseName(filePath As String) As String

        Return IO.Path.GetFileName(IO.Path.GetDirectoryName(filePath))

    End Function

    Public Function GetFileNameWithExtension(ByVal strPath As String) As String

        Return System.IO.Path.GetFileName(strPath)

    End Function

    Public Function GetFileNameWithoutExtension(ByVal strPath As String) As String

        Return System.IO.Path.GetFileNameWithoutExtension(strPath)

    End Function

    Public Enum ParseFileNameEnum
        Basename
        FileName
        FullName
        Drive
        DriveAndPath
        Extension
    End Enum

    ''' <summary>
    ''' DriveAndPath keeps the root, so "C:\a\b\f.txt" gives "C:\a\b", not DescomponerRuta's "a\b".
    ''' FullName and any undefined mode value return path unchanged.
    ''' </summary>
    Public Function ParseFileName(path As String, mode As ParseFileNameEnum) As String
        Select Case mode
            Case ParseFileNameEnum.Basename
                Return System.IO.Path.GetFileNameWithoutExtension(path)
            Case ParseFileNameEnum.Extension
                Dim ext As String = System.IO.Path.GetExtension(path)
                ' GetExtension gives "" or Nothing when there is no extension, so Substring runs
                ' only on a real ".ext".
                If Not String.IsNullOrWhiteSpace(ext) Then ext = ext.Substring(1)
                Return ext
            Case ParseFileNameEnum.FileName
                Return System.IO.Path.GetFileName(path)
            Case ParseFileNameEnum.Drive
                Return System.IO.Path.GetPathRoot(path)
            Case ParseFileNameEnum.DriveAndPath
                Return System.IO.Path.GetDirectoryName(path)
            Case ParseFileNameEnum.FullName
                Return path
            Case Else
                Return path
        End Select
    End Function

    ''' <summary>
    ''' Expands %VARIABLE% references first, then resolves a relative result against the current
    ''' directory. For example, "%TEMP%\x" becomes x inside the temp folder.
    ''' </summary>
    Public Function GetAbsolutePath(path As String) As String
        Return IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(path))
    End Function


End Class
