' Lets signature references resolve elements whose identifying attribute is id in any letter case
' (Id, ID, id) when SignedXml's own lookup fails.
Imports System.Xml
Imports System.Security.Cryptography.Xml

Public Class SignedXmlWithId
    Inherits SignedXml

    Public Sub New(ByVal xml As XmlDocument)
        MyBase.New(xml)
    End Sub

    Public Sub New(ByVal xmlElement As XmlElement)
        MyBase.New(xmlElement)
    End Sub

    Public Overrides Function GetIdElement(ByVal doc As XmlDocument, ByVal id As String) As XmlElement
        ' Check to see if it's a standard ID reference
        Dim idElem As XmlElement = MyBase.GetIdElement(doc, id)

        ' Ids containing an apostrophe skip the fallback, since they would end the quoted XPath
        ' literal.
        If idElem Is Nothing AndAlso InStr(id, "'") = 0 Then
            idElem = TryCast(doc.SelectSingleNode(".//node()[@*[translate(local-name(),'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')='id']='" + id + "']"), XmlElement)
        End If

        Return idElem
    End Function
End Class
