''' <summary>
''' Holds one path: the batch XML file that KodakPro loads next.
''' </summary>
Public Class FicheroXmlIndexFile
    Public Property FILE1_BATCH_INDEX_FILE As String
End Class
