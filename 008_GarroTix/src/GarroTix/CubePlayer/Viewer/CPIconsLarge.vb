' Exposes three shared read-only icons; each getter reads a named icon resource from the executing
' assembly on every access and returns Nothing instead of throwing when loading fails.
Namespace GarroTix.CubePlayer.Viewer

    Public Class CPIconsLarge

        ''' <summary>
        ''' Callers must check for Nothing, since every failure below is swallowed.
        ''' </summary>
        Public Shared ReadOnly Property CubePlayerIcon() As Icon
            Get
                Try

                    'Try to load the icon from the embeded resource.
                    Dim l_Assembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    ' The name must match the manifest resource name exactly; an unknown name
                    ' gives a null stream, which makes the Icon constructor throw, so the getter
                    ' returns Nothing.
                    Dim l_Stream As IO.Stream = l_Assembly.GetManifestResourceStream("CubePlayerIcon.ico")
                    ' A new Icon is built on each access, so repeated reads never share one
                    ' instance.
                    Dim l_Icon As New Icon(l_Stream)
                    l_Stream.Close()
                    Return l_Icon
                Catch ex As Exception
                    Return Nothing
                End Try

            End Get
        End Property

        Public Shared ReadOnly Property SPTIcon() As Icon
            Get
                Try

                    'Try to load the icon from the embeded resource.
                    Dim l_Assembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    ' Same loading pattern as CubePlayerIcon; only the resource name differs.
                    Dim l_Stream As IO.Stream = l_Assembly.GetManifestResourceStream("SPT.ico")
                    Dim l_Icon As New Icon(l_Stream)
                    l_Stream.Close()
                    Return l_Icon
                Catch ex As Exception
                    Return Nothing
                End Try

            End Get
        End Property

        Public Shared ReadOnly Property CubePlayerIcon32() As Icon
            Get
                Try

                    'Try to load the icon from the embeded resource.
                    Dim l_Assembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    ' Same pattern again with its own resource name; nothing here checks the
                    ' icon's size.
                    Dim l_Stream As IO.Stream = l_Assembly.GetManifestResourceStream("CubePlayerIcon32.ico")
                    Dim l_Icon As New Icon(l_Stream)
                    l_Stream.Close()
                    Return l_Icon
                Catch ex As Exception
                    Return Nothing
                End Try

            End Get
        End Property

    End Class

End Namespace
