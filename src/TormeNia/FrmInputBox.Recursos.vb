Namespace Global.DigiFactIn.Digitalizar.My.Resources
    ''' <summary>
    ''' Images of FrmInputBox (built here from 037's files): blank placeholders, as the originals
    ''' are missing.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property aceptar As New System.Drawing.Bitmap(16, 16)
        Friend ReadOnly Property cancelar As New System.Drawing.Bitmap(16, 16)
    End Module
End Namespace
