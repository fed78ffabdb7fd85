Partial Class FrmOpciones
    Inherits System.Windows.Forms.Form

    Friend WithEvents bMetadatosENI As System.Windows.Forms.Button
    Friend WithEvents cbMetadatosENI As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents rbCITT As System.Windows.Forms.RadioButton
    Friend WithEvents rbLZW As System.Windows.Forms.RadioButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtMascara As System.Windows.Forms.TextBox
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents pKeyCV As System.Windows.Forms.Panel
    Friend WithEvents LabelKeyOcr As System.Windows.Forms.Label
    Friend WithEvents cbCVDemo As System.Windows.Forms.CheckBox
    Friend WithEvents textBox_OcrKey As System.Windows.Forms.TextBox
    Friend WithEvents ocrCognitivoCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents textBox_OcrExtremo As System.Windows.Forms.TextBox
    Friend WithEvents lMaxNumDays As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents chkContadorSeparador As System.Windows.Forms.CheckBox
    Friend WithEvents chkUSarTwain32 As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lDocsRegistrados As System.Windows.Forms.Label
    Friend WithEvents lDocTotales As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents PanelFormRecognizer As System.Windows.Forms.Panel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TextBoxOCRFormRecognizer As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFormRecognizerKEy As System.Windows.Forms.TextBox
    Friend WithEvents OCRFormRecognizerCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents cbDocDigitizer As CheckBox
    Friend WithEvents GetConceptosFormRecognitionCheckBox As CheckBox
    Friend WithEvents pDocDigitizer As Panel
    Friend WithEvents cbDocDigitizerConceptos As CheckBox
    Friend WithEvents Label21 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents txtExtremoDocDigitizer As TextBox
    Friend WithEvents txtKeyDocDigitizer As TextBox
End Class
