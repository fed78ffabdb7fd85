' Declares a single license-check contract answered with true or false.
Imports System.Security.Cryptography

Public Interface IManager
    Function ValidateLicense() As Boolean

End Interface
