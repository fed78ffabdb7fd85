' Holds one license request as a bindable object for forms, pairing numeric ids with display names
' for product, version, installed version, request type, reason and product mode, plus a key and
' distributor details. Each setter first writes its backing field and then calls OnPropertyChanged
' with the member name, which raises PropertyChanged so any bound control or other subscriber
' re-reads the property. No setter validates, trims or converts its input, and the properties can
' be assigned in any order. ComVisible(False) keeps the class out of COM type exposure.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Namespace Forms

    ''' <summary>
    ''' Bindable request record. Every setter raises PropertyChanged, even when the new value equals
    ''' the old one, so bound controls refresh on each assignment.
    ''' </summary>
    <ComVisible(False)>
    Public Class DisplayRequest
        Implements IDisplayRequest
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Backing fields start at the type defaults until a setter runs: 0 for each Integer id,
        ''' Nothing (not an empty string) for each String, and False for Distributor.
        ''' </summary>
        Private _idProduct As Integer
        ''' <summary>
        ''' Ids and their names are independent fields: setting IdProduct leaves ProductName
        ''' unchanged, and the same holds for every Id/Name pair below.
        ''' </summary>
        Public Property IdProduct As Integer Implements IDisplayRequest.IdProduct
            Get
                Return _idProduct
            End Get
            Set(ByVal value As Integer)
                _idProduct = value
                ' NameOf on the interface member yields only the member name, which matches this
                ' class's property name, so bindings by property name receive the event.
                OnPropertyChanged(NameOf(IDisplayRequest.IdProduct))
            End Set
        End Property

        ''' <summary>
        ''' A name of Nothing is stored and announced unchanged, so bound text controls must cope
        ''' with Nothing as well as with empty strings.
        ''' </summary>
        Private _productName As String
        Public Property ProductName As String Implements IDisplayRequest.ProductName
            Get
                Return _productName
            End Get
            Set(ByVal value As String)
                _productName = value
                ' NameOf gives "ProductName" here, so a binding to ProductName refreshes while a
                ' binding to IdProduct does not.
                OnPropertyChanged(NameOf(IDisplayRequest.ProductName))
            End Set
        End Property

        Private _idVersion As Integer
        Public Property IdVersion As Integer Implements IDisplayRequest.IdVersion
            Get
                Return _idVersion
            End Get
            Set(ByVal value As Integer)
                _idVersion = value
                ' The event carries only the name "IdVersion"; subscribers read the new value back
                ' through the getter.
                OnPropertyChanged(NameOf(IDisplayRequest.IdVersion))
            End Set
        End Property

        Private _versionName As String
        Public Property VersionName As String Implements IDisplayRequest.VersionName
            Get
                Return _versionName
            End Get
            Set(ByVal value As String)
                _versionName = value
                OnPropertyChanged(NameOf(IDisplayRequest.VersionName))
            End Set
        End Property

        ''' <summary>
        ''' IdInstalledVersion is separate from IdVersion, and nothing here compares the two or
        ''' requires them to differ.
        ''' </summary>
        Private _idInstalledVersion As Integer
        Public Property IdInstalledVersion As Integer Implements IDisplayRequest.IdInstalledVersion
            Get
                Return _idInstalledVersion
            End Get
            Set(ByVal value As Integer)
                _idInstalledVersion = value
                OnPropertyChanged(NameOf(IDisplayRequest.IdInstalledVersion))
            End Set
        End Property

        Private _installedVersionName As String
        Public Property InstalledVersionName As String Implements IDisplayRequest.InstalledVersionName
            Get
                Return _installedVersionName
            End Get
            Set(ByVal value As String)
                _installedVersionName = value
                OnPropertyChanged(NameOf(IDisplayRequest.InstalledVersionName))
            End Set
        End Property

        ''' <summary>
        ''' Any Integer is accepted, including 0 and negatives; for example, assigning 0 announces
        ''' "IdRequestType" just as assigning 5 would.
        ''' </summary>
        Private _idRequestType As Integer
        Public Property IdRequestType As Integer Implements IDisplayRequest.IdRequestType
            Get
                Return _idRequestType
            End Get
            Set(ByVal value As Integer)
                _idRequestType = value
                OnPropertyChanged(NameOf(IDisplayRequest.IdRequestType))
            End Set
        End Property

        Private _requestTypeName As String
        Public Property RequestTypeName As String Implements IDisplayRequest.RequestTypeName
            Get
                Return _requestTypeName
            End Get
            Set(ByVal value As String)
                _requestTypeName = value
                OnPropertyChanged(NameOf(IDisplayRequest.RequestTypeName))
            End Set
        End Property

        ''' <summary>
        ''' IdReason and ReasonName follow the same independent pattern as the other id/name pairs,
        ''' so the reason text can describe a different id if only one is set.
        ''' </summary>
        Private _idReason As Integer
        Public Property IdReason As Integer Implements IDisplayRequest.IdReason
            Get
                Return _idReason
            End Get
            Set(ByVal value As Integer)
                _idReason = value
                OnPropertyChanged(NameOf(IDisplayRequest.IdReason))
            End Set
        End Property


        Private _reasonName As String
        Public Property ReasonName As String Implements IDisplayRequest.ReasonName
            Get
                Return _reasonName
            End Get
            Set(ByVal value As String)
                _reasonName = value
                OnPropertyChanged(NameOf(IDisplayRequest.ReasonName))
            End Set
        End Property

        ''' <summary>
        ''' Key is kept exactly as assigned, with no trimming, case change or format check.
        ''' </summary>
        Private _key As String
        Public Property Key As String Implements IDisplayRequest.Key
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                _key = value
                OnPropertyChanged(NameOf(IDisplayRequest.Key))
            End Set
        End Property

        Private _distributorCode As String
        Public Property DistributorCode As String Implements IDisplayRequest.DistributorCode
            Get
                Return _distributorCode
            End Get
            Set(ByVal value As String)
                _distributorCode = value
                OnPropertyChanged(NameOf(IDisplayRequest.DistributorCode))
            End Set
        End Property

        ''' <summary>
        ''' The password string is stored as given, and the change event reports only the property
        ''' name, never the value.
        ''' </summary>
        Private _DistributorPass As String
        Public Property DistributorPass As String Implements IDisplayRequest.DistributorPass
            Get
                Return _DistributorPass
            End Get
            Set(value As String)
                _DistributorPass = value
                OnPropertyChanged(NameOf(IDisplayRequest.DistributorPass))
            End Set
        End Property

        Private _distributor As Boolean
        ''' <summary>
        ''' Nothing here keeps Distributor, DistributorCode, DistributorPass and IdDistributor
        ''' consistent with one another; callers must set them together.
        ''' </summary>
        Public Property Distributor As Boolean Implements IDisplayRequest.Distributor
            Get
                Return _distributor
            End Get
            Set(value As Boolean)
                _distributor = value
                OnPropertyChanged(NameOf(IDisplayRequest.Distributor))
            End Set
        End Property

        ''' <summary>
        ''' IdProductMode and ProductModeName form another independent pair, with the default 0
        ''' until a caller assigns a mode.
        ''' </summary>
        Private _IdProductMode As Integer
        Public Property IdProductMode As Integer Implements IDisplayRequest.IdProductMode
            Get
                Return _IdProductMode
            End Get
            Set(value As Integer)
                _IdProductMode = value
                OnPropertyChanged(NameOf(IDisplayRequest.IdProductMode))
            End Set
        End Property

        Private _ProductModeName As String
        Public Property ProductModeName As String Implements IDisplayRequest.ProductModeName
            Get
                Return _ProductModeName
            End Get
            Set(value As String)
                _ProductModeName = value
                OnPropertyChanged(NameOf(IDisplayRequest.ProductModeName))
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other ids, this one starts as Nothing (HasValue False) rather than 0, so
        ''' readers can tell an unassigned distributor id from the id 0.
        ''' </summary>
        Private _IdDistributor As Integer?
        ''' <summary>
        ''' Nullable: Nothing is stored and announced like any other value.
        ''' </summary>
        Public Property IdDistributor As Integer? Implements IDisplayRequest.IdDistributor
            Get
                Return _IdDistributor
            End Get
            Set(ByVal value As Integer?)
                ' Assigning Nothing after a value still raises the event, so bindings can clear
                ' the displayed id.
                _IdDistributor = value
                OnPropertyChanged(NameOf(IDisplayRequest.IdDistributor))
            End Set
        End Property


        ''' <summary>
        ''' Handlers receive this instance as sender, so one handler can serve several records and
        ''' tell them apart.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raised on the caller's thread; with no subscribers RaiseEvent does nothing. Windows
        ''' Forms bindings expect changes on the UI thread, so set properties there.
        ''' </summary>
        Protected Sub OnPropertyChanged(name As String)
            ' A new PropertyChangedEventArgs is created on every call. If a handler throws, the
            ' exception propagates out of the setter after the backing field has already been
            ' assigned, so the object keeps the new value even though the assignment appears to
            ' fail.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub
    End Class
End Namespace
