' Feeds the text lines of a page into a DatosInterpretados instance and then picks a candidate
' invoice total from the number lists held by that same instance. The constructor creates the
' instance with Pagina 1. ProcesarLineasArrayTxt strips non-printable characters from each line in
' place and interprets the lines in index order. ObtenerTotales sorts the Numeros and OtrosNumeros
' lists and stores the chosen figure in TotalMasAlto.
Imports DigiFactIn.DatosAInterpretar

Public Class obmezaUseDatosInterpretados
	Private _useDatosInterPretados As DatosInterpretados
	Private _TotalMasAlto As Double
	Private _TotalTemporal As Double = 0.0#
	Public Property useDatosInterpretados() As DatosInterpretados
		Get
			If _useDatosInterPretados Is Nothing Then
				_useDatosInterPretados = New DatosInterpretados
			End If
			Return _useDatosInterPretados
		End Get
		Set(ByVal value As DatosInterpretados)
			_useDatosInterPretados = value
		End Set
	End Property
	Public Property TotalMasAlto() As Double
		Get
			Return _TotalMasAlto
		End Get
		Set(ByVal value As Double)
			_TotalMasAlto = value
		End Set
	End Property
	Public Sub New()
		Try
			If _useDatosInterPretados Is Nothing Then
				_useDatosInterPretados = New DatosInterpretados
				_useDatosInterPretados.Pagina = 1
			End If
		Catch ex As Exception
			' Rethrows any failure as error 500, with the exception text in the message.
			Err.Raise(500, , ex.ToString & "en New obmezaUsDatosInterpretados")
		End Try
	End Sub
	Public Function ProcesarLineasArrayTxt(ByVal ArrayLineasTxt() As String) As Boolean
		If Not ArrayLineasTxt Is Nothing Then
			_useDatosInterPretados.Lineas = ArrayLineasTxt
			For intLinea As Integer = 0 To ArrayLineasTxt.GetUpperBound(0)
				ArrayLineasTxt(intLinea) = QUITARCARACTERESNOIMPRIMIBLES(ArrayLineasTxt(intLinea))
				_useDatosInterPretados.InterpretarLinea(intLinea, 1)
			Next
			Return True
		End If
		Return False
	End Function
	Public Sub ObtenerTotales()
		If IsNothing(_useDatosInterPretados) = False Then
			Call _useDatosInterPretados.OtrosNumeros.Sort()
			Call _useDatosInterPretados.Numeros.Sort()
			' After sorting, the last element is taken as the largest; it is used only if it is
			' above 0.
			If _useDatosInterPretados.Numeros.Count > 0 AndAlso Double.Parse(_useDatosInterPretados.Numeros(_useDatosInterPretados.Numeros.Count - 1).ToString) > 0 Then
				_TotalMasAlto = _useDatosInterPretados.Numeros(_useDatosInterPretados.Numeros.Count - 1).ToString()
				' A top value below 1 is replaced by the largest OtrosNumeros value if that is
				' bigger: 0.5 and 250 give 250.
				If _TotalMasAlto < 1.0# AndAlso _useDatosInterPretados.OtrosNumeros.Count > 0 Then
					' El total proviene de los otros que hay que buscar por donde puede ser
					_TotalTemporal = _useDatosInterPretados.OtrosNumeros(_useDatosInterPretados.OtrosNumeros.Count - 1).ToString()
					If _TotalTemporal > _TotalMasAlto Then
						_TotalMasAlto = _TotalTemporal

					End If
				End If
			Else
				' When Numeros is empty or its top value is not positive, the largest OtrosNumeros
				' value is used. If both lists are empty, TotalMasAlto keeps its previous value.
				If _useDatosInterPretados.OtrosNumeros.Count > 0 Then
					_TotalMasAlto = _useDatosInterPretados.OtrosNumeros(_useDatosInterPretados.OtrosNumeros.Count - 1).ToString()
				End If
			End If
		End If
	End Sub
End Class
