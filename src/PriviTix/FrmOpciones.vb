' Declares the private state of the options form, with a scanner object and its loaded flag, a
' stream reader with file and page counters, and three integer constants.
Imports System.Security
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports Quabetra.ScanDoc
Imports System.Data.OleDb
Imports ObmezaFrormRecognitionNETF
Imports System.Drawing.Printing
Imports DigiFactIn.DatosAInterpretar
Imports PririLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FrmOpciones
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private bEscanerCargado As Boolean
    Private scan As Quabetra.ScanDoc
    Private bInicializado As Boolean
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until it is given a size with ReDim or
    ''' assigned.
    ''' </summary>
    Private bAyudaCargada() As Boolean
    Private bNPreguntesMasIva As Boolean
    Private bCambiaCarpeta As Boolean
    Private antProcesadas As String
    Private EnviarLogs() As EnviarLog
    Private streamToPrint As IO.StreamReader
    Private intFileToPrint As Integer
    Private intPageToPrint As Integer
    Private intPagePrinted As Integer
    Private currentPage As Integer
    Private Const C_Tope_Info As Integer = 170
    Private Const C_Tamaño_Info As Integer = 158
    Private Const C_Tamaño_BordeInfo As Integer = 161

    Private bYaDesplazado As Boolean
    Private bDesplazarbarra As Boolean
End Class
