''' <summary>
''' Six options numbered zero to five in order; Title, zero, is the default.
''' </summary>
Public Enum EnumIdxdlOption
    Title
    Simple
    Label
    Description
    Language
    Smallwizardimage
End Enum
