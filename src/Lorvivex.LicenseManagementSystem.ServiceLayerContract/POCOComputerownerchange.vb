' Records one change of owner for a computer: the computer id, the previous and current owner ids,
' and when the change happened. All five properties are data members, so the whole record goes
' across a data-contract boundary, and DisplayName supplies the Spanish labels. The nested
' metadata class repeats the five names without attributes, so it adds no validation for now. Any
' rule placed there applies to the outer property with the same name.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.Web.Mvc
Imports Misc

<DataContract()>
<MetadataType(GetType(POCOComputerownerchange.POCOComputerownerchangeMetaData))>
Public Class POCOComputerownerchange
#Region "Properties"
    Private _Id As Integer
    <DataMember(), DisplayName("Id")>
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Private _IdComputer As Integer
    <DataMember(), DisplayName("IdComputer")>
    Public Property IdComputer As Integer
        Get
            Return _IdComputer
        End Get
        Set(value As Integer)
            _IdComputer = value
        End Set
    End Property

    ''' <summary>
    ''' The owner ids are plain Integers, so an owner that was never set reads as 0, not Nothing,
    ''' and callers cannot tell it apart from an explicit 0.
    ''' </summary>
    Private _IdPreviousOwner As Integer
    <DataMember(), DisplayName("ID Anterior Dueño")>
    Public Property IdPreviousOwner As Integer
        Get
            Return _IdPreviousOwner
        End Get
        Set(value As Integer)
            _IdPreviousOwner = value
        End Set
    End Property

    Private _IdCurrentOwner As Integer
    <DataMember(), DisplayName("ID Dueño Actual")>
    Public Property IdCurrentOwner As Integer
        Get
            Return _IdCurrentOwner
        End Get
        Set(value As Integer)
            _IdCurrentOwner = value
        End Set
    End Property

    ''' <summary>
    ''' Date is a non-nullable value type, so a ChangeDate that was never assigned is Date.MinValue
    ''' rather than empty.
    ''' </summary>
    Private _ChangeDate As Date
    <DataMember(), DisplayName("Fecha de cambio")>
    Public Property ChangeDate As Date
        Get
            Return _ChangeDate
        End Get
        Set(value As Date)
            _ChangeDate = value
        End Set
    End Property

#End Region

#Region "MetaData"
    ''' <summary>
    ''' Each property here must match a POCOComputerownerchange property by name, or the metadata
    ''' provider throws. The backing fields here are never used to hold data.
    ''' </summary>
    Public Class POCOComputerownerchangeMetaData
        Private _Id As Integer
        Public Property Id As Integer
            Get
                Return _Id
            End Get
            Set(value As Integer)
                _Id = value
            End Set
        End Property

        Private _IdComputer As Integer
        Public Property IdComputer As Integer
            Get
                Return _IdComputer
            End Get
            Set(value As Integer)
                _IdComputer = value
            End Set
        End Property

        Private _IdPreviousOwner As Integer
        Public Property IdPreviousOwner As Integer
            Get
                Return _IdPreviousOwner
            End Get
            Set(value As Integer)
                _IdPreviousOwner = value
            End Set
        End Property

        Private _IdCurrentOwner As Integer
        Public Property IdCurrentOwner As Integer
            Get
                Return _IdCurrentOwner
            End Get
            Set(value As Integer)
                _IdCurrentOwner = value
            End Set
        End Property

        Private _ChangeDate As Date
        Public Property ChangeDate As Date
            Get
                Return _ChangeDate
            End Get
            Set(value As Date)
                _ChangeDate = value
            End Set
        End Property

    End Class
#End Region
End Class
