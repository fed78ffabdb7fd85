Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Network drive helpers. A mapped drive's share comes from HKCU\Network\&lt;letter&gt;\RemotePath,
''' where Windows keeps persistent mappings.
''' </summary>
Public Class ClsNetworkUtility

    ''' <summary>
    ''' "Z:\Datos" on a drive mapped to \\srv\lorvivex gives "\\srv\lorvivex\Datos"; any other path
    ''' is returned as it is.
    ''' </summary>
    Public Function TransformToUnc(ByVal ruta As String) As String
        If String.IsNullOrEmpty(ruta) OrElse ruta.Length < 2 OrElse ruta(1) <> ":"c Then Return ruta
        Using key = Registry.CurrentUser.OpenSubKey("Network\" & ruta.Substring(0, 1))
            Dim remoto = If(key Is Nothing, Nothing, TryCast(key.GetValue("RemotePath"), String))
            If String.IsNullOrEmpty(remoto) Then Return ruta
            Return remoto.TrimEnd("\"c) & ruta.Substring(2)
        End Using
    End Function

    Public Function IsNetWorkDrive(ByVal unidad As String) As Boolean
        Try
            Return New DriveInfo(unidad).DriveType = DriveType.Network
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function PathIsInNetWorkDrive(ByVal ruta As String) As Boolean
        If String.IsNullOrEmpty(ruta) OrElse IsUncPath(ruta) Then Return False
        Return IsNetWorkDrive(Path.GetPathRoot(ruta))
    End Function

    Public Function IsUncPath(ByVal ruta As String) As Boolean
        Return ruta IsNot Nothing AndAlso ruta.StartsWith("\\")
    End Function

    ''' <summary>
    ''' Touches each drive until it answers, up to intentos times per drive with espera ms between.
    ''' </summary>
    Public Sub ReactivateDrives(ByVal unidades As List(Of String), ByVal intentos As Integer, ByVal espera As Integer)
        For Each unidad In unidades
            For i As Integer = 1 To intentos
                If Directory.Exists(unidad & "\") Then Exit For
                SimpleLog.Log("La unidad " & unidad & " no responde. Intento " & i & " de " & intentos)
                If i < intentos Then Threading.Thread.Sleep(espera)
            Next
        Next
    End Sub

End Class
