Imports System.IO
Imports Lorvivex.Actualizar.LibreriaBase.ClsConfigUtl

Public Class SimpleLog

	Private Shared _logFilePath As String = String.Empty

	''' <summary>
	''' Runs once, on first use of the class, so the file name and the cleanup are fixed for the
	''' whole run.
	''' </summary>
	Shared Sub New()
		' Settings values
		Dim _proc = System.Diagnostics.Process.GetCurrentProcess()
		Dim _logFileDirectory = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\QuameTra\Log")

		' One file per process name and day, as ProcessName.yyyyMMdd.log; a run that crosses
		' midnight keeps writing to the first day's file.
		_logFilePath = IO.Path.Combine(_logFileDirectory, _proc.ProcessName & "." & DateTime.Today.ToString("yyyyMMdd") & ".log")

		LimpiarLogsAntiguos()
	End Sub

	Private Shared Sub LimpiarLogsAntiguos(Optional limiteDiasAntiguedad As Integer = 7)
		Try

			' A missing folder throws here and is ignored, so nothing is cleaned on that run.
			Dim arrLogs As String() = IO.Directory.GetFiles(LogDirectoryPath, "*.log")
			For Each item As String In arrLogs
				Dim info As New System.IO.FileInfo(item)

				' Age counts from today's midnight: a file last written 8 days ago at 10:00 is
				' 7.58 days old and is deleted. Every *.log file in the folder counts, not only
				' this process's.
				Dim antiguedadDias As Double = DateTime.Today.Subtract(info.LastWriteTime).TotalDays

				If antiguedadDias > limiteDiasAntiguedad Then
					System.IO.File.Delete(item)
				End If
			Next

		Catch ex As Exception

		End Try
	End Sub

	Public Shared ReadOnly Property LogDirectoryPath As String
		Get
			Return IO.Path.GetDirectoryName(_logFilePath)
		End Get
	End Property

	Public Shared Property LogFilePath() As String
		Get
			Return _logFilePath
		End Get
		Set(ByVal value As String)
			_logFilePath = value
		End Set
	End Property

	Private Shared Sub CreateDirectoryBubble(ByVal strDirPath As String)

		If Directory.Exists(strDirPath) = False Then

			Dim iDirs As New Stack(Of String)
			' Walks up to the nearest existing ancestor, pushing each missing level, then creates
			' them outermost first.
			Do
				Dim strDirParent = Path.GetDirectoryName(strDirPath)
				If Directory.Exists(strDirParent) = False Then
					iDirs.Push(strDirPath)
					strDirPath = strDirParent
				Else
					' Ahora crear los directorios desde strDirPath, 
					' avanzando de directorio en directorio
					Directory.CreateDirectory(strDirPath)

					If iDirs.Count = 0 Then Exit Do

					strDirPath = iDirs.Pop()
				End If
			Loop
		End If

	End Sub

	Public Shared Sub Log(ByVal ex As Exception)
		Log(ex.Message)
		Log(ex.ToString)
	End Sub

	''' <summary>
	''' Errors are swallowed so logging never throws to the caller.
	''' </summary>
	Public Shared Sub Log(ByVal strMensaje As String)
		Try
			Dim st As New System.Diagnostics.StackTrace
			Dim sf = st.GetFrames()

			'Obtenemos el metodo que invoca a log

			'Por defecto: f(0) es siempre Log, f(1) sera el método que hace log.
			Dim ifrLog = sf(1)

			' Calls made through Log(Exception) show SimpleLog.Log here, because that overload is
			' frame 1.
			Dim iMet = ifrLog.GetMethod()

			Dim strCabecera As String = "[" & DateTime.Now & "]"
			strCabecera &= "[" & iMet.DeclaringType.Name & "." & iMet.Name & "]"

			'Creando la estructura de directorios intermedios
			Dim strDir As String = Path.GetDirectoryName(_logFilePath)
			If Directory.Exists(strDir) = False Then
				CreateDirectoryBubble(strDir)
			End If

			'Si no existe creamos el fichero de log
			Dim _sw As System.IO.StreamWriter = Nothing

			If Not File.Exists(_logFilePath) Then
				_sw = New StreamWriter(_logFilePath)
			Else
				_sw = File.AppendText(_logFilePath)
			End If

			Dim strMsg As String = strCabecera & " " & strMensaje
			_sw.WriteLine(strMsg)

			_sw.Close()
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' For console programs: the message also goes to the console when mostrarEnConsola is True.
	''' </summary>
	Public Shared Sub Log(ByVal strMensaje As String, ByVal mostrarEnConsola As Boolean)
		If mostrarEnConsola Then Console.WriteLine(strMensaje)
		Log(strMensaje)
	End Sub

End Class
