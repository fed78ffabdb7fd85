' Holds one dated value record (start date, end date, numeric value and integer id) that is read
' from and written back to the attributes of an XML element. The XmlNode constructor reads the
' attributes it knows and skips any it cannot parse. It also raises M_Global.maxIdAgrFechaIVA so
' it is never below any id it reads. The other constructors take their id from
' M_Global.SiguienteIdAgrFechaIVA instead. crearNodo writes the same four attributes into an
' AGRFECHAIVA element in formats that the XmlNode constructor parses back.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Xml


Namespace DLLCOM
  ''' <summary>
  ''' clase ComVisible que representa los atributos 
  ''' </summary>
  <ComClass(CAgrFechaIVA.ClassId, CAgrFechaIVA.InterfaceId, CAgrFechaIVA.EventsId)> _
Public Class CAgrFechaIVA

#Region "Constantes"
    Friend Const ClassId As String = "decefbd6-efa1-4b7e-ad63-286adc0de586"
    Friend Const InterfaceId As String = "cf0e3eb5-cdc6-4256-9686-49ea0b92ec04"
    Friend Const EventsId As String = "21cc825b-6c26-423c-9833-bfceda57c5b1"
    Friend Const C_ID_AGR_FECHA_IVA As String = "idAgrFechaIVA"
    ''' <summary>
    ''' Stays -1 when the node has no id attribute that parses as an integer.
    ''' </summary>
    Dim m_idAgrFechaIVA As Integer = -1
    Friend Const C_FECHA_INICIO As String = "fechainicio"
    ''' <summary>
    ''' The default range runs from 1 January a hundred years before the current year to 1 January a
    ''' hundred years after it, so a year Y gives Y-100 to Y+100; constructors that omit a date keep
    ''' these bounds.
    ''' </summary>
    Friend m_FechaInicio As Date = New Date(Today.Year - 100, 1, 1)
    Friend Const C_FECHA_FIN As String = "fechafin"
    Friend m_FechaFin As Date = New Date(Today.Year + 100, 1, 1)
    Friend Const C_VALOR As String = "valor"
    Friend m_valor As Double


#End Region

#Region "Constructores"
    Friend Sub New(ByVal nod As Xml.XmlNode)
        Try

            Dim attr As Xml.XmlAttribute
            With nod
                For Each attr In .Attributes
                    Select Case attr.Name
                      Case C_ID_AGR_FECHA_IVA
                        ' A non-integer id leaves the field at -1 and does not touch the shared
                        ' maximum.
                        If Integer.TryParse(attr.Value, Nothing) Then
                          m_idAgrFechaIVA = Integer.Parse(attr.Value)
                          ' Only raises the shared maximum, so loading ids in any order leaves it
                          ' at the largest one seen.
                          If m_idAgrFechaIVA > M_Global.maxIdAgrFechaIVA Then
                            M_Global.maxIdAgrFechaIVA = m_idAgrFechaIVA
                          End If
                        End If
                      Case C_FECHA_FIN
                        ' Parsing uses the current culture; the yyyy-MM-dd text that crearNodo
                        ' writes is accepted by it.
                        If Date.TryParse(attr.Value, Nothing) Then
                          m_FechaFin = Date.Parse(attr.Value)
                        End If
                      Case C_FECHA_INICIO
                        If Date.TryParse(attr.Value, Nothing) Then
                          m_FechaInicio = Date.Parse(attr.Value)
                        End If
                      Case C_VALOR
                          ' Uses the invariant culture to match crearNodo; a bad value is logged
                          ' and m_valor stays 0 while the other attributes are still read.
                          Try
                            m_valor= Double.Parse(attr.Value, System.Globalization.CultureInfo.InvariantCulture)

                          Catch ex As Exception
                            M_Global.Log(ex)
                          End Try
                    End Select
        Next
            End With
        Catch ex As Exception
            ' Any other failure stops the loop, and the fields keep whatever was set before it.
            M_Global.Log(ex)
        End Try

    End Sub

    Friend Sub New(ByVal fechaInicio As Date, fechafin As Date, valor As Double)
      m_idAgrFechaIVA = M_Global.SiguienteIdAgrFechaIVA
      m_FechaFin = fechafin
      m_FechaInicio = fechaInicio
      m_valor = valor
    End Sub
    ''' <summary>
    ''' The end date keeps its default of a hundred years ahead.
    ''' </summary>
    Friend Sub New(ByVal fechaInicio As Date, valor As Double)
      m_idAgrFechaIVA = M_Global.SiguienteIdAgrFechaIVA
      m_FechaInicio = fechaInicio
      m_valor = valor
    End Sub
    Friend Sub New(valor As Double)
      m_idAgrFechaIVA = M_Global.SiguienteIdAgrFechaIVA
      m_valor = valor
    End Sub

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Id del AgrupacionFechaIva
    ''' </summary>
    Friend ReadOnly Property idAgrFechaIVA As Integer
        Get
            Return m_idAgrFechaIVA
        End Get
    End Property
    Public ReadOnly Property FechaInicio As Date
      Get
        Return m_FechaInicio
      End Get
    End Property
    Public ReadOnly Property FechaFin As Date
      Get
        Return m_FechaFin
      End Get
    End Property
    Public ReadOnly Property valor As Double
            Get
                Return m_valor
            End Get
        End Property
#End Region

    Friend Function crearNodo(ByVal xmldocu As Xml.XmlDocument) As XmlNode

    Dim nodo As XmlNode
    nodo = xmldocu.CreateElement("AGRFECHAIVA")
    With nodo
      .Attributes.Append(xmldocu.CreateAttribute(CAgrFechaIVA.C_ID_AGR_FECHA_IVA))
      .Attributes(C_ID_AGR_FECHA_IVA).Value = Me.idAgrFechaIVA
      .Attributes.Append(xmldocu.CreateAttribute(CAgrFechaIVA.C_FECHA_FIN))
      ' The yyyy-MM-dd format drops the time of day, so only the date survives a write and read.
      .Attributes(CAgrFechaIVA.C_FECHA_FIN).Value = Format(Me.FechaFin, "yyyy-MM-dd")
      .Attributes.Append(xmldocu.CreateAttribute(CAgrFechaIVA.C_FECHA_INICIO))
      .Attributes(C_FECHA_INICIO).Value = Format(Me.FechaInicio, "yyyy-MM-dd")
      .Attributes.Append(xmldocu.CreateAttribute(CAgrFechaIVA.C_VALOR))
      ' The invariant culture always writes a period as the decimal separator, so the value reads
      ' back the same on any machine.
      .Attributes(C_VALOR).Value = valor.ToString(System.Globalization.CultureInfo.InvariantCulture)

    End With
    Return nodo
  End Function

End Class

End Namespace
