' Looks up the reference web page file name for an MDX function or query keyword, as one private
' member of the partial FormMDXQuerySource form class. The name to look up comes in as a string
' and is compared against a fixed table of upper-cased names. A matching entry gives back a bare
' page file name such as "ms145524.aspx", with no folder or host part. Any name that is not in the
' table, and the four entries that are deliberately left blank, give back an empty string. A
' caller can therefore treat an empty result as "no page". The lookup keeps no state and changes
' nothing, so it can be called any number of times and in any order.
Imports System.Windows.Forms
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports GarroTix.OLAP.Common
Imports Microsoft.Office.Interop
Imports GarroTix.DockingManager
Imports GarroTix.Interop.AdomdServer
Imports GarroTix.Interop.AdomdQueryDesigner
Imports GarroTix.Interop.AdomdQueryContextSource
Imports GarroTix.Interop.AdomdFunctionSource
Imports GarroTix.Interop.AdomdQueryParameter
Imports GarroTix.Interop.AdomdParser
Imports GarroTix.Interop.AdomdDimensionSource
Imports GarroTix.Interop.AdomdControlBase
Imports System.Runtime.InteropServices
Imports GarroTix.CP3.Expressions
Imports System.Xml.XPath
Imports GarroTix.Utility
Imports GarroTix.Utility.FileUtility
Imports GarroTix.Utility.Documents
Imports GarroTix.CubePlayer.Viewer

Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMDXQuerySource
    Inherits GarroTix.DockingManager.DockContent
    Implements ISavableDocument

#Region "MDX function web page"
    ''' <summary>
    ''' Returns the page file name for SelectedText, or an empty string when there is none. Every
    ''' Case label is the upper-cased form of a name, so the caller has to pass the word already
    ''' upper-cased. Under the language's default binary string comparison, "AVG" returns
    ''' "ms146067.aspx", but "Avg" matches no label and returns "". Leading or trailing spaces also
    ''' prevent a match, because nothing here trims the input. If the argument is left out, it
    ''' defaults to "". No label is the empty string, so the default input returns "" as well.
    ''' </summary>
    Private Function MDXfunctionWebPage(Optional ByVal SelectedText As String = "") As String
        ' Starting from "" is what makes every unmatched input return an empty string: the Select
        ' Case has no Case Else to set any other value.
        Dim Result As String = ""

        ' Labels are tested from top to bottom and the first match wins. No label appears twice,
        ' so the order of entries does not change any result, and a new entry can go anywhere. A
        ' label added a second time would be shadowed by the earlier one without any error.
        Select Case SelectedText
            ' Calling .ToUpper on each literal makes the label the upper-case spelling of the
            ' written name. AddCalculatedMembers is therefore matched only by
            ' "ADDCALCULATEDMEMBERS". The mixed-case spelling in the source is for readability
            ' only.
            Case "AddCalculatedMembers".ToUpper
                Result = "ms146077.aspx"
            Case "Aggregate".ToUpper
                Result = "ms145524.aspx"
            Case "AllMembers".ToUpper
                Result = "ms144768.aspx"
            Case "Ancestor".ToUpper
                Result = "ms145616.aspx"
            Case "Ancestors".ToUpper
                Result = "ms145620.aspx"
            Case "Ascendants".ToUpper
                Result = "ms146075.aspx"
            Case "Avg".ToUpper
                Result = "ms146067.aspx"
            Case "Axis".ToUpper
                Result = "ms145531.aspx"
            Case "BottomCount".ToUpper
                Result = "ms144864.aspx"
            Case "BottomPercent".ToUpper
                Result = "ms146031.aspx"
            Case "BottomSum".ToUpper
                Result = "ms145618.aspx"
            Case "CalculationCurrentPass".ToUpper
                Result = "ms145529.aspx"
            Case "CalculationPassValue".ToUpper
                Result = "ms144901.aspx"
            ' The table holds query keywords as well as functions. "CASE" here, and "FROM" and
            ' "SELECT" further down, get pages in the same way when they are the looked-up word.
            Case "CASE".ToUpper
                Result = "ms144841.aspx"
            Case "Children".ToUpper
                Result = "ms146018.aspx"
            Case "ClosingPeriod".ToUpper
                Result = "ms145584.aspx"
            Case "CoalesceEmpty".ToUpper
                Result = "ms146080.aspx"
            Case "Correlation".ToUpper
                Result = "ms145489.aspx"
            Case "Count".ToUpper
                Result = "ms144823.aspx"
            Case "Cousin".ToUpper
                Result = "ms145481.aspx"
            Case "Covariance".ToUpper
                Result = "ms145628.aspx"
            Case "CovarianceN".ToUpper
                Result = "ms144789.aspx"
            Case "Crossjoin".ToUpper
                Result = "ms144816.aspx"
            Case "Current".ToUpper
                Result = "ms145505.aspx"
            Case "CurrentMember".ToUpper
                Result = "ms144948.aspx"
            Case "CurrentOrdinal".ToUpper
                Result = "aa337085.aspx"
            Case "CustomData".ToUpper
                Result = "ms145582.aspx"
            Case "DataMember".ToUpper
                Result = "ms145608.aspx"
            Case "DefaultMember".ToUpper
                Result = "ms146050.aspx"
            Case "Descendants".ToUpper
                Result = "ms146075.aspx"
            Case "Dimension".ToUpper
                Result = "ms144795.aspx"
            Case "Dimensions".ToUpper
                Result = "ms145511.aspx"
            Case "Distinct".ToUpper
                Result = "ms146033.aspx"
            Case "DistinctCount".ToUpper
                Result = "ms145519.aspx"
            Case "DrilldownLevel".ToUpper
                Result = "ms144937.aspx"
            Case "DrilldownLevelBottom".ToUpper
                Result = "ms146054.aspx"
            Case "DrilldownLevelTop".ToUpper
                Result = "ms145579.aspx"
            Case "DrilldownMember".ToUpper
                Result = "ms145580.aspx"
            Case "DrilldownMemberBottom".ToUpper
                Result = "ms145510.aspx"
            Case "DrilldownMemberTop".ToUpper
                Result = "ms145998.aspx"
            Case "DrillupLevel".ToUpper
                Result = "ms145619.aspx"
            Case "DrillupMember".ToUpper
                Result = "ms146012.aspx"
            ' No reference page is listed for these four, so they return empty like a word with
            ' no Case, not the page of DrillupMember above.
            Case "Error".ToUpper
                Result = ""
            Case "Except".ToUpper
                Result = ""
            Case "Exists".ToUpper
                Result = ""
            Case "Extract".ToUpper
                Result = ""
            Case "Filter".ToUpper
                Result = "ms146037.aspx"
            Case "FirstChild".ToUpper
                Result = "ms144947.aspx"
            Case "FirstSibling".ToUpper
                Result = "ms145956.aspx"
            ' Some entries carry a parenthesised suffix inside the file name. That suffix is
            ' returned exactly as written, so any code that builds an address from the result gets
            ' it unchanged.
            Case "FROM".ToUpper
                Result = "ms144785(SQL.90).aspx"
            Case "Generate".ToUpper
                Result = "ms145526.aspx"
            Case "Head".ToUpper
                Result = "ms144859.aspx"
            Case "Hierarchize".ToUpper
                Result = "ms145981.aspx"
            Case "Hierarchy".ToUpper
                Result = "ms144781.aspx"
            Case "IIf".ToUpper
                Result = "ms145994.aspx"
            Case "Intersect".ToUpper
                Result = "ms144943.aspx"
            Case "IsAncestor".ToUpper
                Result = "ms144842.aspx"
            Case "IsEmpty".ToUpper
                Result = "ms145507.aspx"
            Case "IsGeneration".ToUpper
                Result = "ms146028.aspx"
            Case "IsLeaf".ToUpper
                Result = "ms144932.aspx"
            Case "IsSibling".ToUpper
                Result = "ms144749.aspx"
            Case "Item".ToUpper
                Result = "ms145501.aspx"
            ' The KPI group is not in alphabetical order (KPICurrentTimeMember comes after
            ' KPIWeight). This has no effect on the outcome, because each label is distinct.
            Case "KPIGoal".ToUpper
                Result = "ms144840.aspx"
            Case "KPIStatus".ToUpper
                Result = "ms145993(SQL.90).aspx"
            Case "KPITrend".ToUpper
                Result = "ms144771.aspx"
            Case "KPIWeight".ToUpper
                Result = "ms145602(SQL.90).aspx"
            Case "KPICurrentTimeMember".ToUpper
                Result = "ms146057.aspx"
            Case "KPIValue".ToUpper
                Result = "ms146049.aspx"
            Case "Lag".ToUpper
                Result = "ms144866.aspx"
            Case "LastChild".ToUpper
                Result = "ms145576.aspx"
            Case "LastPeriods".ToUpper
                Result = "ms145588.aspx"
            Case "LastSibling".ToUpper
                Result = "ms144863.aspx"
            Case "Lead".ToUpper
                Result = "ms146081.aspx"
            Case "Leaves".ToUpper
                Result = "ms144804.aspx"
            Case "Level".ToUpper
                Result = "ms144794.aspx"
            Case "Levels".ToUpper
                Result = "ms144796.aspx"
            Case "LinkMember".ToUpper
                Result = "ms146058.aspx"
            Case "LinRegIntercept".ToUpper
                Result = "ms145490.aspx"
            Case "LinRegPoint".ToUpper
                Result = "ms144752.aspx"
            Case "LinRegR2".ToUpper
                Result = "ms145494.aspx"
            Case "LinRegSlope".ToUpper
                Result = "ms146085.aspx"
            Case "LinRegVariance".ToUpper
                Result = "ms144763.aspx"
            Case "LookupCube".ToUpper
                Result = "ms144720.aspx"
            Case "Max".ToUpper
                Result = "ms145601.aspx"
            Case "MeasureGroupMeasures".ToUpper
                Result = "ms145485.aspx"
            Case "Median".ToUpper
                Result = "ms145570.aspx"
            Case "Members".ToUpper
                Result = "ms144851(SQL.90).aspx"
            Case "MemberToStr".ToUpper
                Result = "ms144775.aspx"
            Case "MemberValue".ToUpper
                Result = "ms146082.aspx"
            Case "Min".ToUpper
                Result = "ms145600.aspx"
            Case "Mtd".ToUpper
                Result = "ms144753.aspx"
            ' Short, common words such as "NAME", "ITEM", "VALUE" and "COUNT" also match. Any
            ' selected text equal to one of them returns a page, whether or not it is being used
            ' as a function at that point.
            Case "Name".ToUpper
                Result = "ms145583.aspx"
            Case "NameToSet".ToUpper
                Result = "ms146035.aspx"
            Case "NextMember".ToUpper
                Result = "ms145977.aspx"
            Case "NonEmpty".ToUpper
                Result = "ms145988.aspx"
            Case "NonEmptyCrossjoin".ToUpper
                Result = "ms144797.aspx"
            Case "OpeningPeriod".ToUpper
                Result = "ms145992(SQL.90).aspx"
            Case "Order".ToUpper
                Result = "ms145587.aspx"
            Case "Ordinal".ToUpper
                Result = "ms145509.aspx"
            Case "ParallelPeriod".ToUpper
                Result = "ms145500.aspx"
            Case "Parent".ToUpper
                Result = "ms145513.aspx"
            Case "PeriodsToDate".ToUpper
                Result = "ms144925.aspx"
            Case "Predict".ToUpper
                Result = "ms145621.aspx"
            Case "PrevMember".ToUpper
                Result = "ms144719.aspx"
            Case "Properties".ToUpper
                Result = "ms144821(SQL.90).aspx"
            Case "Qtd".ToUpper
                Result = "ms145978.aspx"
            Case "Rank".ToUpper
                Result = "ms144726.aspx"
            Case "RollupChildren".ToUpper
                Result = "ms144935.aspx"
            Case "Root".ToUpper
                Result = "ms146076(SQL.90).aspx"
            Case "SELECT".ToUpper
                Result = "ms146002(SQL.90).aspx"
            Case "SetToArray".ToUpper
                Result = "ms146013.aspx"
            Case "SetToStr".ToUpper
                Result = "ms146015.aspx"
            Case "Siblings".ToUpper
                Result = "ms144745.aspx"
            ' Stddev and Stdev both return "ms146034.aspx", and StddevP and StdevP below both
            ' return "ms146019.aspx". Each spelling of these names needs its own Case, because
            ' matching is on the exact upper-cased text.
            Case "Stddev".ToUpper
                Result = "ms146034.aspx"
            Case "StddevP".ToUpper
                Result = "ms146019.aspx"
            Case "Stdev".ToUpper
                Result = "ms146034.aspx"
            Case "StdevP".ToUpper
                Result = "ms146019.aspx"
            Case "StripCalculatedMembers".ToUpper
                Result = "ms145983.aspx"
            Case "StrToMember".ToUpper
                Result = "ms146022.aspx"
            Case "StrToSet".ToUpper
                Result = "ms144782.aspx"
            Case "StrToTuple".ToUpper
                Result = "ms146079.aspx"
            Case "StrToValue".ToUpper
                Result = "ms144951.aspx"
            Case "Subset".ToUpper
                Result = "ms144767.aspx"
            Case "Sum".ToUpper
                Result = "ms145484.aspx"
            Case "Tail".ToUpper
                Result = "ms146056.aspx"
            Case "This".ToUpper
                Result = "ms145569.aspx"
            Case "ToggleDrillState".ToUpper
                Result = "ms144929.aspx"
            Case "TopCount".ToUpper
                Result = "ms144792.aspx"
            Case "TopPercent".ToUpper
                Result = "ms145498.aspx"
            Case "TopSum".ToUpper
                Result = "ms146083.aspx"
            Case "TupleToStr".ToUpper
                Result = "ms145483.aspx"
            Case "Union".ToUpper
                Result = "ms146030.aspx"
            Case "UniqueName".ToUpper
                Result = "ms146038.aspx"
            Case "UnknownMember".ToUpper
                Result = "ms144853.aspx"
            Case "Unorder".ToUpper
                Result = "ms145609.aspx"
            Case "UserName".ToUpper
                Result = "ms146016.aspx"
            Case "ValidMeasure".ToUpper
                Result = "ms145972.aspx"
            Case "Value".ToUpper
                Result = "ms145982.aspx"
            Case "Var".ToUpper
                Result = "ms144917.aspx"
            ' Variance and VarianceP return the same string. A change to one of these lines does
            ' not carry over to the other.
            Case "Variance".ToUpper
                Result = "ms145586.aspx"
            Case "VarianceP".ToUpper
                Result = "ms145586.aspx"
            Case "VarP".ToUpper
                Result = "ms145995.aspx"
            Case "VisualTotals".ToUpper
                Result = "ms145527.aspx"
            Case "Wtd".ToUpper
                Result = "ms144930.aspx"
            Case "Ytd".ToUpper
                Result = "ms146039.aspx"
        End Select

        ' The value returned is either one of the file names above or "". It is never Nothing,
        ' because Result starts as "" and each Case only ever assigns a literal.
        Return Result
    End Function
#End Region
End Class
End Namespace
