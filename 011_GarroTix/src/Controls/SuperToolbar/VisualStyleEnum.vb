Namespace Controls.SuperToolbar
    ''' <summary>
    ''' Used by both ILabelControlStyles.VisualStyle and IToolControlStyles.ControlStyle.
    ''' </summary>
    Public Enum VisualStyleEnum
        IDE
        Plain
    End Enum
End Namespace
