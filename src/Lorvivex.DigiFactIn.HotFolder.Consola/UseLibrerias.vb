''' <summary>
''' Holds one shared ntnUsePdfSing instance that the helper calls.
''' </summary>
Class UseLibrerias
    Public Shared UsePdfSing As ntnUsePdfSing

End Class
