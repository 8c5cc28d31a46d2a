' Helpers for QueryDesigner that turn stored strings and XML into measure data. They read a CDATA
' value from an XML element, split a "||||"-delimited string into a CPStrings list, strip
' bracketed unique-name syntax down to a caption, fill a Measure from loaded values, and test
' whether a group already holds a measure. The members do not call each other; only
' CaptionIzUNameMjere reads shared state, the measuresHUn field.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

#Region " Class QueryDesigner "

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization

#Region " Methods "

#Region " XML methods "


    ''' <summary>
    ''' Returns the node's value
    ''' </summary>
    ''' <param name="xmlnode">XML node</param>
    ''' <returns>Value - string</returns>
    Private Function NodeValue(ByVal xmlnode As System.Xml.XmlElement) As String

        Dim returnedValue As String = ""
        Try

            If Not xmlnode Is Nothing Then
                ' Text is returned only when the first child is a CDATA section; a plain text
                ' child gives "", and an element with no children ends in the empty Catch, so the
                ' result stays "".
                If Not xmlnode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                    returnedValue = ""
                Else
                    returnedValue = CType(xmlnode.ChildNodes(0), System.Xml.XmlCDataSection).Value
                End If
            End If
        Catch ex As Exception
        End Try
        Return returnedValue

    End Function


    Public Function TupleWithExpressionUnPack(ByVal WithExpression As String) As GarroTix.Strings.CPStrings


        Dim i As Integer
        Dim results As String()
        Dim myList As New GarroTix.Strings.CPStrings
        Try

            ' For example, "a||||N_E_M_A_N_I_S_T_A||||b" gives the list "a", "", "b". An empty
            ' input still yields one "" entry, because Split returns a single empty element.
            results = Split(WithExpression, "||||")

            If results.Length > 0 Then
                For i = 0 To results.Length - 1

                    ' The sentinel token marks an empty slot, and it is stored as "".
                    If results(i).Equals("N_E_M_A_N_I_S_T_A") Then
                        myList.Add("")
                    Else
                        myList.Add(results(i))
                    End If

                Next
            End If

        Catch ex As Exception

        End Try
        Return myList

    End Function


    Private Function CaptionIzUNameGrupeMjera(ByVal UniqueName As String, ByVal ImeLevelaMjere As String) As String

        Dim returnValue As String

        returnValue = UniqueName
        ' For example, "[Measures].[G].[Sales]" with level name "G" becomes ".[Sales]", then
        ' "Sales]", then "Sales". Every ".[" and "]" is removed, so deeper names are joined:
        ' ".[A].[B]" gives "AB".
        returnValue = Replace(returnValue, "[Measures].[" & ImeLevelaMjere & "]", "")
        returnValue = Replace(returnValue, ".[", "")
        returnValue = Replace(returnValue, "]", "")
        Return returnValue

    End Function

    Private Function CaptionIzUNameMjere(ByVal UniqueNameMjere As String) As String

        Dim returnValue As String

        returnValue = UniqueNameMjere
        returnValue = Replace(returnValue, measuresHUn & ".", "")
        ' These two Substring calls drop the first and last characters, so "[Sales]" becomes
        ' "Sales". An empty remainder throws here, and nothing in this method catches it.
        returnValue = returnValue.Substring(1, returnValue.Length - 1)
        returnValue = returnValue.Substring(0, returnValue.Length - 1)
        Return returnValue

    End Function

    Private Function PopuniMjeruUcitanimPodacima(ByVal mymeasure As Measure, ByVal CaptionMjere As String, ByVal myExpression As String, Optional ByVal MyMDXwithALLExpression As String = "", Optional ByVal MemberChildrenCardinality As Integer = 0, Optional ByVal MemberDefault As Boolean = False, Optional ByVal MemberKey As String = "", Optional ByVal MemberIsPlaceholder As Boolean = False, Optional ByVal MemberIsData As Boolean = False) As Measure

        ' Name, UniqueName and MemberCaption all receive the same caption. The passed Measure is
        ' changed in place, and that same object is returned.
        mymeasure.OlapType = OlapType.Measure
        mymeasure.Name = CaptionMjere
        mymeasure.UniqueName = CaptionMjere
        mymeasure.MemberCaption = CaptionMjere
        mymeasure.MemberChildrenCardinality = MemberChildrenCardinality
        mymeasure.MemberDefault = MemberDefault
        mymeasure.MemberExpression = myExpression
        mymeasure.MemberKey = MemberKey
        mymeasure.MemberIsPlaceholder = MemberIsPlaceholder
        mymeasure.MemberIsData = MemberIsData
        mymeasure.MDXwithALL = MyMDXwithALLExpression

        Return mymeasure

    End Function

    ''' <summary>
    ''' Provjerava da li postoji mjera unutar picked group-a mjera...
    ''' </summary>
    ''' <param name="MjeraKojuTrazimo"></param>
    ''' <param name="GrupaGdjeTrazimo"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Koristi se kada gradi elemente, ako se pojavi mjera koje nema u mjerama grupe,
    ''' ne briše se, niti dodaje.
    ''' Drugo je pitanje da li bih je trebao uopće pokušati dodati...
    ''' 
    ''' Ovo dodavanje predstavlja pokušaj da se unificira izgradnja: 
    ''' - grupa za GUI
    ''' - grupa Mjere elementa
    ''' 
    ''' </remarks>
    Private Function DaLiPostojiMjeraUnutarGrupe(ByVal MjeraKojuTrazimo As String, ByVal GrupaGdjeTrazimo As CPMeasureGroup) As Boolean
        Dim CurrentMeasure As Measure
        For Each CurrentMeasure In GrupaGdjeTrazimo.Measures
            ' Matching ignores case through ToUpper and stops at the first hit. An empty group
            ' returns False.
            If CurrentMeasure.UniqueName.ToUpper = MjeraKojuTrazimo.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#End Region

End Class

#End Region
