' Exposes the graph style settings of IQueryGraphStyle (axis reversal and visibility, cluster
' sizing, gradient and hatch drawing, grid lines, offset, 3D view angles and shading, inversion,
' labels and legend) as properties stored in XML elements. Each setting lives in the "value"
' attribute of its own element field. Every getter runs the same guard chain and falls back to
' False or 0 when the element, attribute or text is missing or will not convert. Every setter
' writes the value as XML text and then asks QueryStaticReport to save, so each assignment is
' persisted at once. The element fields must be assigned before any setter runs.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryCommon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.NodeDrivers
Imports System.Resources
Imports System.Xml
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.uiDefinitions
Imports GarroTix.Utility.Logging
Imports GarroTixAdomdConstants

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle

#Region "Members"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads the reversed flag for the X axis. The guard chain returns False for an unset element,
    ''' an element with no attributes, a first attribute not named "value", or blank text, so
    ''' callers never see an exception from a missing or damaged setting.
    ''' </summary>
    Public Property AxisXReversed() As Boolean Implements IQueryGraphStyle.AxisXReversed
        Get
            ' Checking for Nothing first lets the later checks read Attributes without a null
            ' dereference.
            If mvarAxisXReversed Is Nothing Then
                Return False
            ElseIf mvarAxisXReversed.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarAxisXReversed.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarAxisXReversed.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarAxisXReversed.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    ' XmlConvert.ToBoolean accepts only "true", "false", "1" and "0", with
                    ' surrounding whitespace allowed; text such as "True" or "yes" raises
                    ' FormatException, which the Catch turns into False.
                    Return XmlConvert.ToBoolean(mvarAxisXReversed.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' XmlConvert.ToString writes lowercase "true" or "false", which the getter reads back
            ' unchanged, so a value set here round-trips exactly.
            mvarAxisXReversed.SetAttribute("value", XmlConvert.ToString(Value))
            ' The save follows the attribute write so the stored document includes the new value;
            ' because every setter saves, assigning several settings in a row saves the document
            ' once per assignment.
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether the X axis is shown, falling back to False for any missing or unconvertible
    ''' value, so a document without this setting reads as not visible.
    ''' </summary>
    Public Property AxisXVisible() As Boolean Implements IQueryGraphStyle.AxisXVisible
        Get
            If mvarAxisXVisible Is Nothing Then
                Return False
            ElseIf mvarAxisXVisible.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarAxisXVisible.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarAxisXVisible.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarAxisXVisible.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarAxisXVisible.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Overwrites the existing "value" attribute, or adds one if the element has none.
            mvarAxisXVisible.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the reversed flag for the Y axis through the same guard chain as the X axis, so the
    ''' two axes default independently to False.
    ''' </summary>
    Public Property AxisYReversed() As Boolean Implements IQueryGraphStyle.AxisYReversed
        Get
            If mvarAxisYReversed Is Nothing Then
                Return False
            ElseIf mvarAxisYReversed.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarAxisYReversed.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarAxisYReversed.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarAxisYReversed.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarAxisYReversed.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYReversed.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether the Y axis is shown; a stored "1" reads as True and "0" as False, since
    ''' XmlConvert accepts both digit forms.
    ''' </summary>
    Public Property AxisYVisible() As Boolean Implements IQueryGraphStyle.AxisYVisible
        Get
            If mvarAxisYVisible Is Nothing Then
                Return False
            ElseIf mvarAxisYVisible.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarAxisYVisible.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarAxisYVisible.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarAxisYVisible.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarAxisYVisible.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' The written text is "true" or "false", never the digit forms the getter also
            ' accepts.
            mvarAxisYVisible.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the cluster overlap as an integer and returns 0 for an unset element, a misplaced or
    ''' missing "value" attribute, or blank text, so 0 is indistinguishable from an absent setting.
    ''' </summary>
    Public Property ClusterOverlap() As Integer Implements IQueryGraphStyle.ClusterOverlap
        Get
            If mvarClusterOverlap Is Nothing Then
                Return 0
            ElseIf mvarClusterOverlap.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarClusterOverlap.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarClusterOverlap.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarClusterOverlap.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    ' XmlConvert.ToInt32 parses invariant integer text: " 25 " gives 25 and "-10"
                    ' gives -10, while "12.5" raises FormatException and "3000000000" raises
                    ' OverflowException, both caught and returned as 0.
                    Return XmlConvert.ToInt32(mvarClusterOverlap.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            ' XmlConvert.ToString writes culture-independent digits, so -10 is stored as "-10" and
            ' parses back to the same number.
            mvarClusterOverlap.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the cluster width as an integer; the value is returned as stored, with no range check,
    ''' so a negative or very large width passes through to the caller.
    ''' </summary>
    Public Property ClusterWidth() As Integer Implements IQueryGraphStyle.ClusterWidth
        Get
            If mvarClusterWidth Is Nothing Then
                Return 0
            ElseIf mvarClusterWidth.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarClusterWidth.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarClusterWidth.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarClusterWidth.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarClusterWidth.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Any Integer is accepted and stored, including negative values.
            mvarClusterWidth.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether gradient drawing is on; like the other flags it reads as False when the
    ''' setting cannot be found or parsed.
    ''' </summary>
    Public Property DrawGradient() As Boolean Implements IQueryGraphStyle.DrawGradient
        Get
            If mvarDrawGradient Is Nothing Then
                Return False
            ElseIf mvarDrawGradient.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarDrawGradient.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarDrawGradient.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarDrawGradient.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarDrawGradient.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning False writes "false" rather than removing the attribute, and the getter
            ' treats both the same.
            mvarDrawGradient.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether hatched drawing is on, independently of the gradient flag; both may read True
    ''' at once, since nothing here ties them together.
    ''' </summary>
    Public Property DrawHatched() As Boolean Implements IQueryGraphStyle.DrawHatched
        Get
            If mvarDrawHatched Is Nothing Then
                Return False
            ElseIf mvarDrawHatched.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarDrawHatched.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarDrawHatched.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarDrawHatched.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarDrawHatched.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawHatched.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether X axis grid lines are drawn; an empty attribute value "" stops at the
    ''' blank-text check and returns False.
    ''' </summary>
    Public Property GridLinesAxisX() As Boolean Implements IQueryGraphStyle.GridLinesAxisX
        Get
            If mvarGridLinesAxisX Is Nothing Then
                Return False
            ElseIf mvarGridLinesAxisX.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarGridLinesAxisX.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarGridLinesAxisX.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarGridLinesAxisX.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarGridLinesAxisX.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Saving follows each assignment, so a failure raised by SaveDocument surfaces from
            ' this setter after the attribute has already changed in memory.
            mvarGridLinesAxisX.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether Y axis grid lines are drawn, using the same first-attribute and blank-text
    ''' rules as the X axis setting.
    ''' </summary>
    Public Property GridLinesAxisY() As Boolean Implements IQueryGraphStyle.GridLinesAxisY
        Get
            If mvarGridLinesAxisY Is Nothing Then
                Return False
            ElseIf mvarGridLinesAxisY.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarGridLinesAxisY.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarGridLinesAxisY.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarGridLinesAxisY.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarGridLinesAxisY.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarGridLinesAxisY.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the offset as an integer, defaulting to 0; a stored "+7" parses to 7, since
    ''' XmlConvert.ToInt32 allows a leading sign.
    ''' </summary>
    Public Property Offset() As Integer Implements IQueryGraphStyle.Offset
        Get
            If mvarOffset Is Nothing Then
                Return 0
            ElseIf mvarOffset.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarOffset.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarOffset.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarOffset.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    ' A parse failure is not reported; an unreadable stored offset simply reads as
                    ' 0.
                    Return XmlConvert.ToInt32(mvarOffset.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarOffset.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether the graph is shown in 3D; the depth, elevation, rotation and shading settings
    ''' below are stored and read on their own, whatever this flag holds.
    ''' </summary>
    Public Property Show3D() As Boolean Implements IQueryGraphStyle.Show3D
        Get
            If mvarShow3D Is Nothing Then
                Return False
            ElseIf mvarShow3D.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarShow3D.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarShow3D.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarShow3D.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarShow3D.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarShow3D.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the 3D depth as an integer, defaulting to 0 when unset or unreadable; the value is not
    ''' clamped to any range.
    ''' </summary>
    Public Property Show3DDepth() As Integer Implements IQueryGraphStyle.Show3DDepth
        Get
            If mvarShow3DDepth Is Nothing Then
                Return 0
            ElseIf mvarShow3DDepth.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarShow3DDepth.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarShow3DDepth.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarShow3DDepth.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    ' Text with a decimal point, as in "40.0", does not convert and reads as 0.
                    Return XmlConvert.ToInt32(mvarShow3DDepth.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DDepth.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the 3D elevation as an integer; negative values are kept, so "-30" reads as -30.
    ''' </summary>
    Public Property Show3DElevation() As Integer Implements IQueryGraphStyle.Show3DElevation
        Get
            If mvarShow3DElevation Is Nothing Then
                Return 0
            ElseIf mvarShow3DElevation.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarShow3DElevation.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarShow3DElevation.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarShow3DElevation.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarShow3DElevation.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            ' The stored text is regenerated from the Integer, so leading zeros or spaces in a
            ' previously stored value are not kept.
            mvarShow3DElevation.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the 3D rotation as an integer; no wrapping is applied, so "400" reads as 400, not 40.
    ''' </summary>
    Public Property Show3DRotation() As Integer Implements IQueryGraphStyle.Show3DRotation
        Get
            If mvarShow3DRotation Is Nothing Then
                Return 0
            ElseIf mvarShow3DRotation.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarShow3DRotation.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarShow3DRotation.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarShow3DRotation.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarShow3DRotation.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DRotation.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the 3D shading as an integer, defaulting to 0 for any missing, blank or unparsable
    ''' value.
    ''' </summary>
    Public Property Show3DShading() As Integer Implements IQueryGraphStyle.Show3DShading
        Get
            If mvarShow3DShading Is Nothing Then
                Return 0
            ElseIf mvarShow3DShading.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarShow3DShading.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarShow3DShading.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarShow3DShading.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarShow3DShading.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DShading.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether the graph is shown inverted, defaulting to False under the same guard chain.
    ''' </summary>
    Public Property ShowInverted() As Boolean Implements IQueryGraphStyle.ShowInverted
        Get
            If mvarShowInverted Is Nothing Then
                Return False
            ElseIf mvarShowInverted.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarShowInverted.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarShowInverted.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarShowInverted.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarShowInverted.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarShowInverted.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether labels are shown. Unlike the other flags, this getter converts with CBool
    ''' rather than XmlConvert, so it accepts a wider set of stored text.
    ''' </summary>
    Public Property ShowLabels() As Boolean Implements IQueryGraphStyle.ShowLabels
        Get
            If mvarShowLabels Is Nothing Then
                Return False
            ElseIf mvarShowLabels.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarShowLabels.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarShowLabels.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarShowLabels.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    ' CBool compares "True" and "False" without regard to case, then falls back to
                    ' numeric parsing where any nonzero number is True: "TRUE" and "2" both give
                    ' True here, while XmlConvert.ToBoolean would reject both and return False.
                    ' Text that is neither a boolean word nor a number raises an exception that
                    ' the Catch turns into False.
                    Dim result As Boolean = CBool(mvarShowLabels.Attributes(0).Value)
                    Return result
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' The setter still writes "true" or "false" with XmlConvert, which CBool reads back
            ' correctly, so values set here round-trip.
            mvarShowLabels.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether X axis labels are shown, with the strict XmlConvert parsing, so its accepted
    ''' text differs from ShowLabels: "True" reads as False here.
    ''' </summary>
    Public Property ShowLabelsX() As Boolean Implements IQueryGraphStyle.ShowLabelsX
        Get
            If mvarShowLabelsX Is Nothing Then
                Return False
            ElseIf mvarShowLabelsX.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarShowLabelsX.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarShowLabelsX.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarShowLabelsX.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarShowLabelsX.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLabelsX.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether Y axis labels are shown, using the same strict parsing as the X axis label
    ''' flag.
    ''' </summary>
    Public Property ShowLabelsY() As Boolean Implements IQueryGraphStyle.ShowLabelsY
        Get
            If mvarShowLabelsY Is Nothing Then
                Return False
            ElseIf mvarShowLabelsY.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarShowLabelsY.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarShowLabelsY.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarShowLabelsY.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarShowLabelsY.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLabelsY.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads whether the legend is shown, returning False when the element is missing or its first
    ''' attribute is not a readable "value".
    ''' </summary>
    Public Property ShowLegend() As Boolean Implements IQueryGraphStyle.ShowLegend
        Get
            If mvarShowLegend Is Nothing Then
                Return False
            ElseIf mvarShowLegend.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarShowLegend.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarShowLegend.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarShowLegend.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    Return XmlConvert.ToBoolean(mvarShowLegend.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLegend.SetAttribute("value", XmlConvert.ToString(Value))
            ' As with every setter, the document is saved straight after the write, so the legend
            ' setting is persisted on assignment.
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

#End Region 'Properties

End Class
