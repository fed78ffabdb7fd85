' Holds one corporate license record: a name, an acquisition date, the ids of the version, product
' mode and client it refers to, a project path, and free-text comments and special conditions. All
' nine properties are data members, so a data-contract serializer sends each of them, and
' DisplayName reuses the property names as labels. There is no constructor, so strings start as
' Nothing, Integers as 0 and the date as Date.MinValue. The nested metadata class mirrors every
' property without attributes, so no data-annotation rule checks these values.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.Web.Mvc
Imports Misc

<DataContract()> _
<MetadataType(GetType(POCOCoorporateLicenses.POCOCoorporateLicensesMetaData))> _
Public Class POCOCoorporateLicenses
    ''' <summary>
    ''' Id, IdVersion, IdProductMode and IdClient are non-nullable, so a missing reference cannot be
    ''' Nothing, and an unset one holds 0.
    ''' </summary>
    Private _Id As Integer
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Private _Name As String
    ''' <summary>
    ''' These labels are the English property names, unlike the Spanish labels on the client and
    ''' owner-change classes.
    ''' </summary>
    <DataMember()>
    <DisplayName("Name")>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Date has no null state, so an acquisition date that was never supplied is Date.MinValue, and
    ''' a view bound to it shows that value.
    ''' </summary>
    Private _AcquisitionDate As Date
    <DataMember()>
    <DisplayName("AcquisitionDate")>
    Public Property AcquisitionDate As Date
        Get
            Return _AcquisitionDate
        End Get
        Set(value As Date)
            _AcquisitionDate = value
        End Set
    End Property

    Private _IdVersion As Integer
    <DataMember()>
    <DisplayName("IdVersion")>
    Public Property IdVersion As Integer
        Get
            Return _IdVersion
        End Get
        Set(value As Integer)
            _IdVersion = value
        End Set
    End Property

    Private _IdProductMode As Integer
    <DataMember()>
    <DisplayName("IdProductMode")>
    Public Property IdProductMode As Integer
        Get
            Return _IdProductMode
        End Get
        Set(value As Integer)
            _IdProductMode = value
        End Set
    End Property

    Private _IdClient As Integer
    <DataMember()>
    <DisplayName("IdClient")>
    Public Property IdClient As Integer
        Get
            Return _IdClient
        End Get
        Set(value As Integer)
            _IdClient = value
        End Set
    End Property

    ''' <summary>
    ''' The path is stored exactly as given; no annotation here checks its format or length.
    ''' </summary>
    Private _ProjectPath As String
    <DataMember()>
    <DisplayName("ProjectPath")>
    Public Property ProjectPath As String
        Get
            Return _ProjectPath
        End Get
        Set(value As String)
            _ProjectPath = value
        End Set
    End Property

    ''' <summary>
    ''' Comments and SpecialConditions carry no StringLength in the metadata, so no length limit is
    ''' applied to them by annotations.
    ''' </summary>
    Private _Comments As String
    <DataMember()>
    <DisplayName("Comments")>
    Public Property Comments As String
        Get
            Return _Comments
        End Get
        Set(value As String)
            _Comments = value
        End Set
    End Property

    Private _SpecialConditions As String
    <DataMember()>
    <DisplayName("SpecialConditions")>
    Public Property SpecialConditions As String
        Get
            Return _SpecialConditions
        End Get
        Set(value As String)
            _SpecialConditions = value
        End Set
    End Property

    ''' <summary>
    ''' Its nine properties mirror the outer class one to one. A mirror whose name has no
    ''' counterpart makes the metadata provider throw, so rename both classes together.
    ''' </summary>
    Public Class POCOCoorporateLicensesMetaData
        Private _Id As Integer
        Public Property Id As Integer
            Get
                Return _Id
            End Get
            Set(value As Integer)
                _Id = value
            End Set
        End Property

        Private _Name As String
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Private _AcquisitionDate As Date
        Public Property AcquisitionDate As Date
            Get
                Return _AcquisitionDate
            End Get
            Set(value As Date)
                _AcquisitionDate = value
            End Set
        End Property

        Private _IdVersion As Integer
        Public Property IdVersion As Integer
            Get
                Return _IdVersion
            End Get
            Set(value As Integer)
                _IdVersion = value
            End Set
        End Property

        Private _IdProductMode As Integer
        Public Property IdProductMode As Integer
            Get
                Return _IdProductMode
            End Get
            Set(value As Integer)
                _IdProductMode = value
            End Set
        End Property

        Private _IdClient As Integer
        Public Property IdClient As Integer
            Get
                Return _IdClient
            End Get
            Set(value As Integer)
                _IdClient = value
            End Set
        End Property

        Private _ProjectPath As String
        Public Property ProjectPath As String
            Get
                Return _ProjectPath
            End Get
            Set(value As String)
                _ProjectPath = value
            End Set
        End Property

        Private _Comments As String
        Public Property Comments As String
            Get
                Return _Comments
            End Get
            Set(value As String)
                _Comments = value
            End Set
        End Property

        Private _SpecialConditions As String
        Public Property SpecialConditions As String
            Get
                Return _SpecialConditions
            End Get
            Set(value As String)
                _SpecialConditions = value
            End Set
        End Property

    End Class

End Class
