''' <summary>
''' Three scopes; Internet is zero, so it is the default value of an unset field.
''' </summary>
Public Enum ConnectivityScopeEnum
    Internet
    Local
    None
End Enum
