Class ClsProcesarTxtSAP

#Region "Propiedades"

    Private m_NCentroDestino As String
    Private m_NSAP As String
    Private m_NFactura As String
    Private m_FechaFactura As String
    Private m_Ejercio As String
    Private m_CIF As String
    Private m_ImporteTotal As String
    Private m_Proveedor As String
    Private m_ClaseDoc As String
Public Property ClaseDoc As String
    Get
        Return m_ClaseDoc
    End Get
    Set(ByVal value As String)
        m_ClaseDoc = value
    End Set
End Property

Public Property Proveedor As String
    Get
        Return m_Proveedor
    End Get
    Set(ByVal value As String)
        m_Proveedor = value
    End Set
End Property
Public Property CIF As String
    Get
        Return m_CIF
    End Get
    Set(ByVal value As String)
        m_CIF = value
    End Set
End Property
Public Property Ejercio As String

    Get
        Return m_Ejercio
    End Get
    Set(ByVal value As String)
        m_Ejercio = value
    End Set
End Property

Public Property ImporteTotal As String

    Get
        Return m_ImporteTotal
    End Get
    Set(ByVal value As String)
        m_ImporteTotal = value
    End Set
End Property
Public Property NFactura As String
    Get
        Return m_NFactura
    End Get
    Set(ByVal value As String)
        m_NFactura = value
    End Set
End Property

    Public Property FechaFactura As String
        Get
            Return m_FechaFactura
        End Get
        Set(ByVal value As String)
            m_FechaFactura = value
        End Set
    End Property
    Public Property NCentroDestino As String
        Get
            Return m_NCentroDestino
        End Get
        Set(ByVal value As String)
            m_NCentroDestino = value
        End Set
    End Property
    Public Property NSAP As String
        Get
            Return m_NSAP
        End Get
        Set(ByVal value As String)
            m_NSAP = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Reads the export bottom-up and fills the fields. Returns True only when the row walk ends in
    ''' state 11, or an anchor layout (20, 21 or 22) has enough rows around it. Any other end state
    ''' falls through to the function default of False.
    ''' </summary>
    Public Function ProcesarTxtSAPObmeza(ByVal strrutatxt As String) As Boolean
        'el objativo es identificar que dato hay en cada columna, se usa un switch con variable de control para leer el campo, si el valor del campo 
        'cumple uno o varios patrones se define en la variable que campo estamos leyendo, 
        '1º valor numerico es el importe de la factura
        'siguiente campo, si hay, proveedor
        'siguiente campo, cif proveedor
        'siguiente campo, clase factura
        'siguiente campo, Ejercicio factura 
        ' siguiente campo valor numerico que es el numero SAP 
        'siguiente campo, fecha
        'siguiente campo, numero albaran
        'siguiente campo, centro destino
        'dependiendo de lo que hemos identificado y de las columnas leidas antes e incluso despues, se crea un array con spplit y se pasan los datos a variables informativas 
        'para que el flujo de programa deje el valor en la misma posicion en todas las filas si hay algun datos otro no,
        Dim ArrayTxtSAP As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
        Dim myStream As IO.StreamReader = Nothing
        Try

            Dim fila As String
            Dim columnas As Array
            Dim i As Integer
            i = 1
            myStream = New IO.StreamReader(strrutatxt)

            ' Blank lines are dropped, so every index and offset below counts non-empty rows only.
            Do While myStream.EndOfStream = False
                fila = myStream.ReadLine
                If Not String.IsNullOrEmpty(fila) Then
                    ArrayTxtSAP.Add(fila)
                End If
            Loop
            Dim filastxt As Integer
            ' The walk goes from the last row up, so "filastxt - k" is a row above the current one
            ' and "filastxt + k" a row below.
            For filastxt = ArrayTxtSAP.Count To 1 Step -1

                fila = Trim(ArrayTxtSAP(filastxt))

                ' i is the state: 1 looks for the total, 2 to 10 take one field each in turn, 11
                ' means done, and 20 to 22 name an anchor layout.
                Select Case i
                    Case 1
                        columnas = fila.Split(" ")

                        Dim Valordbl As String = columnas(0).ToString
                        Dim resdbl As Double = Nothing
                        ' A plain number counts as the total only within the last six rows. With
                        ' 30 rows, that means rows 25 to 30.
                        If Double.TryParse(Valordbl, resdbl) And (ArrayTxtSAP.Count - filastxt) <= 5 Then
                            m_ImporteTotal = columnas(0).ToString
                            i = 2
                        ElseIf columnas.GetUpperBound(0) > 0 Then
                            ' Further up, the total is recognised only when the second token is
                            ' the currency code.
                            If columnas(1).ToString = "EUR" Or columnas(1).ToString = "EOR" Then
                                i = 2
                                m_ImporteTotal = columnas(0).ToString
                            End If
                        End If
                        ' Until a total is found, each row is also tested as an anchor, in the
                        ' order RE, four-digit year, ten-digit number. Each test requires the rows
                        ' below that its offset block reads later.
                        If i = 1 Then
                            If ((ArrayTxtSAP.Count - filastxt) > 4 And columnas(0).ToString.Replace(".", "") = "RE") Then
                                i = 20
                                ' Exit For leaves filastxt on the anchor row, and the offset
                                ' blocks below depend on that value.
                                Exit For
                            End If
                            Dim res As Integer = Nothing
                            If ((ArrayTxtSAP.Count - filastxt) > 5 And columnas(0).ToString.Replace(".", "").Length = 4) And Integer.TryParse(columnas(0).ToString, res) Then
                                i = 21
                                Exit For
                            End If
                            Dim resLong As Long = Nothing
                            If ((ArrayTxtSAP.Count - filastxt) > 6 And fila.Replace(".", "").Replace(" ", "").Length = 10) And Long.TryParse(fila.Replace(".", "").Replace(" ", ""), resLong) Then
                                i = 22
                                Exit For
                            End If
                        End If
                    Case 2
                        ' Rows of three characters or fewer are skipped while waiting for the
                        ' supplier.
                        If fila.Length > 3 Then
                            m_Proveedor = fila
                            i = 3
                        End If
                    Case 3
                        ' The CIF must be longer than seven characters, otherwise the row is
                        ' skipped.
                        If fila.Length > 7 Then
                            m_CIF = fila
                            i = 4
                        End If
                    Case 4
                        'no sabemos que puede haber en el ejercicio fiscal que podemos crear a pelo
                        'lo tomamos como un dato vacio
                        i = 5
                    Case 5
                        If fila.Length <= 3 Then
                            ' Short rows lose their dots. For longer rows only the first token is
                            ' kept, with its dots.
                            m_ClaseDoc = fila.Replace(".", "")
                            i = 6
                        Else
                            columnas = fila.Split(" ")
                            m_ClaseDoc = columnas(0).ToString
                            i = 6
                        End If
                    Case 6
                        ' The year must be 4 or 5 characters long. Other rows are skipped.
                        If fila.Length > 3 And fila.Length <= 5 Then
                            Ejercio = fila
                            i = 7
                        End If

                    Case 7
                        If fila.Length > 8 Then     'en caso de que haya numeros negativos se incluye el -
                            m_NSAP = fila
                            i = 8
                        End If
                    Case 8
                        Dim sinPuntos As String = fila.Replace(".", "")
                        Dim resdate As Date = Nothing
                        ' A short row that is not a date ends the whole read with False.
                        If Date.TryParse(fila, resdate) Then
                            m_FechaFactura = fila
                            i = 9
                        Else
                            If fila.Length > 8 Then     'Para Textos  
                                m_FechaFactura = fila
                                i = 9
                            Else
                                Return False
                            End If

                        End If
                    Case 9
                        'el diseño del cuadro deja espacio para que el numero de factura tenga menos caraceteres y no deja columnas vacias 
                        'podría excistir con numeros de factura menores que se confundiese son la columna anterior o la siguiente
                        'prodriamos generar una busqueda por mayor longitud con una distancia base / cuadrto
                        m_NFactura = fila
                        ' The invoice number is taken from whatever row comes next, with no length
                        ' check.
                        i = 10
                    Case 10
                        ' A centre of 4 or 5 characters is taken whole. Otherwise the first
                        ' non-empty tab-separated piece is used.
                        If fila.Length > 3 And fila.Length <= 5 Then
                            m_NCentroDestino = fila
                            i = 11
                            Exit For
                        Else
                            Dim iini = 0
                            ' If every piece is empty, the index runs past the array and the
                            ' exception goes to the general Catch.
                            While String.IsNullOrEmpty(fila.Split(ControlChars.Tab)(iini))
                                iini = iini + 1
                            End While
                            m_NCentroDestino = fila.Split(ControlChars.Tab)(iini)
                            i = 11
                            Exit For
                        End If
                End Select
            Next
            ' Only the Exit For statements end the loop in states 11, 20, 21 or 22.
            If i = 11 Then
                'importetotal, proveedor,cif,clasedoc,Ejercio,nsap,fechaFac,nfac,ncentro 
                Return True
            ElseIf i = 20 Then

                'importetotal,Proveedor,cif,clasedoc,Ejercio,nsap,fechaFac,nfac,ncentro
                If ArrayTxtSAP.Count >= (filastxt + 4) AndAlso ((filastxt - 5) > 0) Then
                    ' columnas still holds the split of the RE row.
                    m_ClaseDoc = columnas(0).ToString.Replace(".", "")
                    m_NCentroDestino = Trim(Replace(ArrayTxtSAP(filastxt - 5), ".", ""))
                    m_NSAP = Trim(ArrayTxtSAP(filastxt - 2))
                    m_NFactura = Trim(ArrayTxtSAP(filastxt - 4))
                    ' In the anchor layouts dates lose their dots. The state walk keeps them.
                    m_FechaFactura = Trim(Replace(ArrayTxtSAP(filastxt - 3), ".", ""))
                    m_Ejercio = Trim(ArrayTxtSAP(filastxt - 1))
                    m_CIF = Trim(ArrayTxtSAP(filastxt + 2))
                    fila = Trim(ArrayTxtSAP(filastxt + 4)) 'Esta fila hay separador de decimales y de mil 
                    columnas = fila.Split(" ")
                    ' Only the first token is kept, with its thousands and decimal separators.
                    m_ImporteTotal = columnas(0).ToString
                    m_Proveedor = Trim(ArrayTxtSAP(filastxt + 3))
                    Return True
                Else
                    Return False

                End If


            ElseIf i = 21 Then
                'importetotal,Proveedor,cif,clasedoc,Ejercio,nsap,fechaFac,nfac,ncentro
                If ArrayTxtSAP.Count >= (filastxt + 5) AndAlso ((filastxt - 4) > 0) Then
                    m_ClaseDoc = Trim(Replace(ArrayTxtSAP(filastxt + 1), ".", ""))
                    m_NCentroDestino = Trim(ArrayTxtSAP(filastxt - 4))
                    m_NSAP = Trim(ArrayTxtSAP(filastxt - 1))
                    m_NFactura = Trim(ArrayTxtSAP(filastxt - 3))
                    m_FechaFactura = Trim(Replace(ArrayTxtSAP(filastxt - 2), ".", ""))
                    ' fila is still the trimmed year row that matched.
                    m_Ejercio = fila
                    m_CIF = Trim(ArrayTxtSAP(filastxt + 3))
                    fila = Trim(ArrayTxtSAP(filastxt + 5)) 'Esta fila hay separador de decimales y de mil 
                    columnas = fila.Split(" ")
                    m_ImporteTotal = columnas(0).ToString
                    m_Proveedor = Trim(ArrayTxtSAP(filastxt + 4))
                    Return True
                Else
                    Return False

                End If


            ElseIf i = 22 Then
                'importetotal,Proveedor,cif,clasedoc,Ejercio,nsap,fechaFac,nfac,ncentro
                If ArrayTxtSAP.Count >= (filastxt + 6) AndAlso ((filastxt - 3) > 0) Then
                    m_ClaseDoc = Trim(Replace(ArrayTxtSAP(filastxt + 2), ".", ""))
                    m_NCentroDestino = Trim(ArrayTxtSAP(filastxt - 3))
                    ' The number is kept as read, with its dots and spaces.
                    m_NSAP = fila
                    m_NFactura = Trim(ArrayTxtSAP(filastxt - 2))
                    m_FechaFactura = Trim(Replace(ArrayTxtSAP(filastxt - 1), ".", ""))
                    m_Ejercio = Trim(ArrayTxtSAP(filastxt + 1))
                    m_CIF = Trim(ArrayTxtSAP(filastxt + 4))
                    fila = Trim(ArrayTxtSAP(filastxt + 6)) 'Esta fila hay separador de decimales y de mil
                    columnas = fila.Split(" ")
                    m_ImporteTotal = columnas(0).ToString
                    m_Proveedor = Trim(ArrayTxtSAP(filastxt + 5))
                    Return True
                Else
                    Return False

                End If


            End If


        Catch ex As IO.FileNotFoundException
            Return False
        Catch ex As Exception
            ' Err.Raise throws, so the Return below is never reached. The caller receives error
            ' 500 with the full exception text.
            Err.Raise(500, , ex.ToString)
            Return False
        Finally
            ' This runs on every exit, including the Returns inside the loop.
            If myStream IsNot Nothing Then myStream.Close()
        End Try

    End Function
End Class
