Imports System.IO
Imports Org.BouncyCastle.Pkcs

''' <summary>
''' Makes a Pkcs12Store the way the BouncyCastle 1.8 constructors did (empty, or loaded from a stream with its
''' password), over the builder of the BouncyCastle release that iTextSharp uses.
''' </summary>
Friend Module Pkcs12StoreFactory
    Friend Function CrearPkcs12Store(Optional ByVal input As Stream = Nothing, Optional ByVal password As Char() = Nothing) As Pkcs12Store
        Dim store As Pkcs12Store = New Pkcs12StoreBuilder().Build()
        If input IsNot Nothing Then store.Load(input, password)
        Return store
    End Function
End Module
