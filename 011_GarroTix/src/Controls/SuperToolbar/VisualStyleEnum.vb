' Only two distinct values; Office2003 is an alias of IDE.
Namespace Controls.SuperToolbar
    Public Enum VisualStyleEnum
        IDE
        Plain
        Office2003 = IDE
    End Enum
End Namespace
