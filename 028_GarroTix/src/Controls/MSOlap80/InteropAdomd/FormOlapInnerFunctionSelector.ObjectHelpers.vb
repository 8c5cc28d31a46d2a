' Helpers for the inner-function selector dialog that handle ADOMD server objects (hierarchies,
' levels, members, sets, measures, inner queries) held as plain Object values. ObjectCaption gives
' text for display, CloneObject makes copies, and skiniZagrade strips bracket syntax from a unique
' name. Both object helpers choose their branch by exact runtime type through Select Case on
' GetType, so a subclass of a listed type goes to the default branch. The enum gives fixed integer
' codes to predefined MDX functions.
Imports GarroTix.Forms
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Form private properties"

  ''' <summary>
  ''' Returns "" for Nothing and for any type not listed, Measure and CPMeasureGroup included,
  ''' because result starts empty and Case Else leaves it alone.
  ''' </summary>
  Private Function ObjectCaption(ByVal oo As Object) As String
    Dim result As String = ""
    If (oo Is Nothing) Then Return ""
    Select Case oo.GetType
      Case GetType(Heirarchy) : result = CType(oo, Heirarchy).Caption
      Case GetType(Level) : result = CType(oo, Level).Caption
      Case GetType(Member) : result = CType(oo, Member).Caption
      Case GetType(CPMember) : result = CType(oo, CPMember).Caption
      Case GetType(RangeMember) : result = CType(oo, RangeMember).Caption
      Case GetType(LocalCalculatedMember) : result = CType(oo, LocalCalculatedMember).Caption
      Case GetType(LocalCalculatedSet) : result = CType(oo, LocalCalculatedSet).Caption
      Case GetType(NamedSet) : result = CType(oo, NamedSet).Caption
      Case Else


    End Select
    Return result
  End Function

  ''' <summary>
  ''' Nothing, unlisted types and subclasses come back as the same instance, not a copy. In the
  ''' listed branches, result still equals oo when it is passed into Clone.
  ''' </summary>
  Private Function CloneObject(ByVal oo As Object) As Object
    Dim result As Object = oo
    If (oo Is Nothing) Then Return oo
    Select Case oo.GetType
      Case GetType(Heirarchy) : result = CType(oo, Heirarchy).Clone(CType(result, Heirarchy))
      Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) : result = CType(oo, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).Clone(CType(result, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level))
      Case GetType(Member) : result = CType(oo, Member).Clone(CType(result, Member))
      ' A Measure is copied into a new Measure built on the original's MeasureGroup with
      ' msCrossPlan scope, filled by Clone with three empty strings.
      Case GetType(Measure) : Dim mg As CPMeasureGroup = CType(oo, Measure).MeasureGroup : result = CType(New Measure(mg, MeasureScopeEnum.msCrossPlan), Measure).Clone(CType(oo, Measure), "", "", "")
      Case GetType(CPMeasureGroup) : result = CType(oo, CPMeasureGroup).Clone(CType(result, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup))
      Case GetType(LocalCalculatedMember) : result = CType(oo, LocalCalculatedMember).Clone(CType(result, LocalCalculatedMember), CType(oo, LocalCalculatedMember).Name)
      Case GetType(LocalCalculatedSet) : result = CType(oo, LocalCalculatedSet).Clone(CType(result, LocalCalculatedSet), CType(oo, LocalCalculatedSet).Name)
      Case GetType(NamedSet) : result = CType(oo, NamedSet).Clone(CType(result, NamedSet), CType(oo, NamedSet).Name)
      Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery) : result = CType(oo, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery).Clone()
      Case Else : Return oo
    End Select
    Return result
  End Function

  ''' <summary>
  ''' Drops the first and last characters, then removes every "].[", so "[Date].[Year]" becomes
  ''' "Date].[Year" and then "DateYear". Nothing, "" or a one-character string makes Substring
  ''' throw, and the input is returned unchanged.
  ''' </summary>
  Private Function skiniZagrade(ByVal un As String) As String
    Dim result As String = un
    Try
      result = un.Substring(1, un.Length - 2)
      result = Replace(result, "].[", "")
    Catch ex As Exception
      result = un
    End Try

    Return result
  End Function


#End Region

  ''' <summary>
  ''' Each function has an explicit integer value, numbered without gaps from 0 to 22.
  ''' </summary>
  Private Enum PredefinedMdxFunctions As Integer
    MDX_FUNCTION_TopCount = 0
    MDX_FUNCTION_TopPercent = 1
    MDX_FUNCTION_TopSum = 2
    MDX_FUNCTION_BottomCount = 3
    MDX_FUNCTION_BottomPercent = 4
    MDX_FUNCTION_BottomSum = 5
    MDX_FUNCTION_Head = 6
    MDX_FUNCTION_Tail = 7
    MDX_FUNCTION_Order = 8
    MDX_FUNCTION_Filter = 9
    MDX_FUNCTION_Hierarchize = 10
    MDX_FUNCTION_OrderByABC = 11
    MDX_FUNCTION_Remove = 12
    MDX_FUNCTION_Isolate = 13
    MDX_FUNCTION_NonEmpty = 14
    MDX_FUNCTION_VisualTotals = 15
    MDX_FUNCTION_ParallelPeriods = 16
    MDX_FUNCTION_DDLevel = 17
    MDX_FUNCTION_DDSet = 18
    MDX_FUNCTION_DDMember = 19
    MDX_FUNCTION_DUMember = 20
    MDX_FUNCTION_DUSet = 21
    MDX_FUNCTION_Item = 22
  End Enum

End Class
End Namespace
