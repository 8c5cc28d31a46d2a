''' <summary>
''' A value and label pair. Both start as "", never Nothing.
''' </summary>
Public Class ReportParameterValue

#Region " Member declarations "
    Private mvarValue, mvarLabel As String
#End Region

#Region " Constructor "
    Public Sub New()
        mvarValue = ""
        mvarLabel = ""
    End Sub
#End Region

#Region " Properties "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets/Sets the ReportParameter value.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Property Value() As String
        Get
            Return mvarValue
        End Get
        Set(ByVal value As String)
            mvarValue = value

            ' -- if the label has not yet been set then default
            ' it to be the value.
            If mvarLabel = "" Then
                mvarLabel = value
            End If

        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets/Sets the ReportParameter label. The Report Server will use the Label value as
    ''' the display label for any items of the ReportParameter in a user interface.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Property Label() As String
        Get
            Return mvarLabel
        End Get
        Set(ByVal value As String)
            mvarLabel = value
        End Set
    End Property
#End Region

End Class
