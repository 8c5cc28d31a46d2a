' Clipboard and selection commands for the query designer's item list, handed to a host form
' rather than handled here. The copy, paste and clipboard-check handlers each take the form seven
' parent controls up and find its public DesignerClipboardDispatcher method by reflection. They
' call it with the sender, an empty EventArgs, a scratch ListView and a command string chosen from
' DataType. Copy fills that ListView with items rebuilt by CloneListViewItem, so each copy points
' at objects resolved from the current Cube or at fresh clones. Two helpers pick a temporary MDX
' name not used in the current query, and collect a caption, solve order and format from a modal
' dialog.
Imports GarroTixAdomdConstants
Imports GarroTix.Forms.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connection

Imports System.Xml.XPath

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
	Partial Public Class QueryDesignerDataSource
		Inherits BaseToolBarListView

#Region "Fields"

#End Region


		''' <summary>
		''' Runs on MouseUp of the paste menu item. The command depends on the area this list
		''' serves: RowData sends PASTEROW, and any other DataType returns without calling the host.
		''' The scratch ListView goes out empty, so the pasted data is handled entirely by the host.
		''' </summary>
		Private Sub OnMenuPasteFromClipboard_External(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuPasteFromClipboard.MouseUp
			Dim frmm As Form = Me.FindForm
			' The host is taken to be the seventh ancestor control, cast to Form; the check below
			' returns quietly only when that ancestor is Nothing.
			Dim frmPrnt As Form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)

			If frmPrnt Is Nothing Then Exit Sub

			' The host is found late-bound by method name. If it has no
			' DesignerClipboardDispatcher, GetMethod returns Nothing, and the Invoke below fails
			' inside the Try, and the Catch shows the exception's message.
			Dim methodinfoClpBrdDsptchr As Reflection.MethodInfo = frmPrnt.GetType.GetMethod("DesignerClipboardDispatcher")
			Dim ReturnedWith As String = ""
			Dim ReturnedWiths As String = ""
			Dim DesignerClpBrdParam As String = ""
			Dim retdWith As String = ""

			Dim lvClpBrdData As New ListView

			If DataType = DataTypeEnum.RowData Then
				DesignerClpBrdParam = "PASTEROW"
			ElseIf DataType = DataTypeEnum.ColumnData Then
				DesignerClpBrdParam = "PASTECOLUMN"
			ElseIf DataType = DataTypeEnum.FilterData Then
				DesignerClpBrdParam = "PASTEFILTER"
			ElseIf DataType = DataTypeEnum.MeasureData Then
				DesignerClpBrdParam = "PASTEMEASURE"
			Else
				Exit Sub
			End If

			' The array must match the dispatcher's four parameters in order: sender,
			' EventArgs.Empty in place of the mouse args, the ListView carrying items, and the
			' command string.
			Try
				methodinfoClpBrdDsptchr.Invoke(frmPrnt, {sender, EventArgs.Empty, lvClpBrdData, DesignerClpBrdParam})
			Catch exp As Exception
				MessageBox.Show(exp.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End Try
		End Sub


		''' <summary>
		''' Sends the selected items to the host as rebuilt clones with COPY. If one of three
		''' selected tags cannot be resolved, two items are sent. With nothing selected the
		''' dispatcher is still invoked, with an empty list and an empty command string.
		''' </summary>
		Public Sub OnMenuCopyToClipboard_External(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuCopyToClipboard.MouseUp
			Dim frmm As Form = Me.FindForm
			Dim frmPrnt As Form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)

			If frmPrnt Is Nothing Then Exit Sub

			Dim methodinfoClpBrdDsptchr As Reflection.MethodInfo = frmPrnt.GetType.GetMethod("DesignerClipboardDispatcher")
			Dim ReturnedWith As String = ""
			Dim ReturnedWiths As String = ""
			Dim DesignerClpBrdParam As String = ""
			Dim retdWith As String = ""

			Dim lvClpBrdData As New ListView

			Try
				If Me.ListViewControl.SelectedItems.Count > 0 Then
					For Each lvitm As ListViewItem In ListViewControl.SelectedItems
						Dim lvCopyItm As New ListViewItem
						lvCopyItm = CloneListViewItem(lvitm)
						' CloneListViewItem returns an untagged item after a failed lookup or an
						' exception, so this Tag test is what drops those from the copy.
						If lvCopyItm Is Nothing OrElse lvCopyItm.Tag Is Nothing Then Continue For
						lvClpBrdData.Items.Add(lvCopyItm)
					Next
					DesignerClpBrdParam = "COPY"
				End If
				methodinfoClpBrdDsptchr.Invoke(frmPrnt, {sender, EventArgs.Empty, lvClpBrdData, DesignerClpBrdParam})
			Catch exp As Exception
				MessageBox.Show(exp.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End Try
		End Sub

		''' <summary>
		''' Selects every item in the list without involving the host, and swallows any exception
		''' without a message.
		''' </summary>
		Public Sub OnMenuSelectAll_External(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim frmm As Form = Me.FindForm
			Dim frmPrnt As Form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)

			If frmPrnt Is Nothing Then Exit Sub

			Dim methodinfoClpBrdDsptchr As Reflection.MethodInfo = frmPrnt.GetType.GetMethod("DesignerClipboardDispatcher")
			Dim ReturnedWith As String = ""
			Dim ReturnedWiths As String = ""
			Dim DesignerClpBrdParam As String = ""
			Dim retdWith As String = ""

			Dim lvClpBrdData As New ListView

			Try
				If Me.ListViewControl.SelectedItems.Count > 0 Then
					' Clearing first and then selecting each item leaves every item selected,
					' whatever was selected before.
					Me.ListViewControl.SelectedItems.Clear()
				End If
				For Each lvitm As ListViewItem In ListViewControl.Items
					lvitm.Selected = True
				Next
				Me.Refresh()
			Catch exp As Exception

			End Try
		End Sub

		''' <summary>
		''' Builds a new item whose Text is a caption and whose Tag matches the source Tag. Types
		''' are compared exactly with GetType Is, so a subclass of a listed type matches no branch
		''' and gets an empty item. Cube-backed objects are looked up again by UniqueName in the
		''' current Cube; calculated and derived objects are cloned. A Nothing Tag, a failed lookup
		''' or any exception returns an item with no Tag.
		''' </summary>
		Private Function CloneListViewItem(ByVal lv As ListViewItem) As ListViewItem
			Dim lvItm As New ListViewItem
			Dim mbr As Member
			Try
				If lv.Tag.GetType Is GetType(Member) Then
					' The Member is fetched again from Cube rather than reused, and the source's
					' IsIncluded flag is written onto the object the lookup returns.
					mbr = Cube.MemberFromUniqueName(CType(lv.Tag, Member).UniqueName)
					If mbr Is Nothing Then Return lvItm
					mbr.IsIncluded = CType(lv.Tag, Member).IsIncluded
					lvItm.Text = mbr.Caption
					lvItm.Tag = mbr
				ElseIf lv.Tag.GetType Is GetType(LocalCalculatedSet) Then
					Dim lclst As LocalCalculatedSet

					Dim hr As Heirarchy = CType(lv.Tag, LocalCalculatedSet).Heirarchy
					lclst = New LocalCalculatedSet(hr)
					' Clone runs on a fresh set built on the source's hierarchy and takes the
					' source and its Name; its result replaces that fresh instance.
					lclst = lclst.Clone(CType(lv.Tag, LocalCalculatedSet), CType(lv.Tag, LocalCalculatedSet).Name)
					If lclst Is Nothing Then Return lvItm
					lclst.IsIncluded = CType(lv.Tag, LocalCalculatedSet).IsIncluded
					lvItm.Text = lclst.Caption
					lvItm.Tag = lclst
				ElseIf lv.Tag.GetType Is GetType(NamedSet) Then
					Dim nmst As NamedSet
					Dim nmstgr As NamedSetGroup = CType(lv.Tag, NamedSet).NamedSetGroup

					nmst = New NamedSet(nmstgr)
					nmst = nmst.Clone(CType(lv.Tag, NamedSet), CType(lv.Tag, NamedSet).Name)
					If nmst Is Nothing Then Return lvItm
					nmst.IsIncluded = CType(lv.Tag, NamedSet).IsIncluded
					lvItm.Text = nmst.Caption
					lvItm.Tag = nmst
				ElseIf lv.Tag.GetType Is GetType(LocalCalculatedMember) Then
					Dim lmbr As LocalCalculatedMember
					Dim pmbr As Member = CType(lv.Tag, LocalCalculatedMember).ParentMember

					lmbr = New LocalCalculatedMember(pmbr)
					lmbr = lmbr.Clone(CType(lv.Tag, LocalCalculatedMember), CType(lv.Tag, LocalCalculatedMember).Name)
					If lmbr Is Nothing Then Return lvItm
					lmbr.IsIncluded = CType(lv.Tag, LocalCalculatedMember).IsIncluded
					lvItm.Text = lmbr.Caption
					lvItm.Tag = lmbr
				ElseIf lv.Tag.GetType Is GetType(Heirarchy) Then
					Dim hr As Heirarchy

					hr = Cube.HeirarchyFromUniqueName(CType(lv.Tag, Heirarchy).UniqueName)
					If hr Is Nothing Then Return lvItm
					hr.IsIncluded = CType(lv.Tag, Heirarchy).IsIncluded
					lvItm.Text = hr.Caption
					lvItm.Tag = hr
				ElseIf lv.Tag.GetType Is GetType(Dimension) Then
					Dim dim1 As Dimension
					' Unlike the other branches, Dimension carries no IsIncluded flag over.
					dim1 = Cube.DimensionFromUniqueName(CType(lv.Tag, Dimension).UniqueName)
					If dim1 Is Nothing Then Return lvItm
					lvItm.Text = dim1.Caption
					lvItm.Tag = dim1
				ElseIf lv.Tag.GetType Is GetType(CPMember) Then
					Dim mbr1 As CPMember = CType(lv.Tag, CPMember)
					If mbr1 Is Nothing Then
						Return lvItm
					End If
					' A CPMember is cloned from itself rather than looked up in Cube.
					Dim cln As CPMember = mbr1.Clone(mbr1)
					If cln Is Nothing Then
						Return lvItm
					End If
					cln.IsIncluded = CType(lv.Tag, CPMember).IsIncluded
					lvItm.Text = cln.Caption
					lvItm.Tag = cln
				ElseIf lv.Tag.GetType Is GetType(Level) Then
					Dim lev As Level


					lev = Cube.LevelFromUniqueName(CType(lv.Tag, Level).UniqueName)
					If lev Is Nothing Then Return lvItm

					lev.IsIncluded = CType(lv.Tag, Level).IsIncluded
					lvItm.Text = lev.Caption
					lvItm.Tag = lev
				ElseIf lv.Tag.GetType Is GetType(CPLevel) Then
					Dim blev As Level
					Dim lev As CPLevel

					' A CPLevel is re-parented: its base Level is found in Cube by the CPLevel's
					' UniqueName, and CloneSetNewParent attaches the clone to that Level. If the
					' base level is not found, the item stays untagged.
					blev = Cube.LevelFromUniqueName(CType(lv.Tag, CPLevel).UniqueName)
					If blev Is Nothing Then Return lvItm
					Dim mbr1 As CPLevel = CType(lv.Tag, CPLevel)
					Dim cln As CPLevel = mbr1.CloneSetNewParent(mbr1, blev)
					If cln Is Nothing Then
						Return lvItm
					End If
					cln.IsIncluded = CType(lv.Tag, CPLevel).IsIncluded
					lvItm.Text = cln.Caption
					lvItm.Tag = cln
				ElseIf lv.Tag.GetType Is GetType(Measure) Then
					Dim msr As Measure

					msr = Cube.MeasureFromUniqueName(CType(lv.Tag, Measure).UniqueName)
					' Only Measure falls back to the original object when the Cube lookup returns
					' Nothing, so a measure missing from the current cube is still copied.
					If msr Is Nothing Then
						lvItm.Text = CType(lv.Tag, Measure).Caption
						lvItm.Tag = CType(lv.Tag, Measure)
					Else
						msr.IsIncluded = CType(lv.Tag, Measure).IsIncluded
						lvItm.Text = msr.Caption
						lvItm.Tag = msr
					End If
				ElseIf lv.Tag.GetType Is GetType(RangeMember) Then
					Dim rng As RangeMember = CType(lv.Tag, RangeMember)
					If rng Is Nothing Then
						Return lvItm
					End If
					' The range is rebuilt on the same start and end members. Each periods-to-date
					' entry is recreated on EndMember with only its Level carried over. Each
					' parallel period is recreated with the new range as its owner, so the copy
					' shares no period objects with the source.
					Dim newrng As RangeMember = New RangeMember(rng.StartMember, rng.EndMember)
					For Each prd1 As CPPeriodsToDate In rng.CPPeriodsToDates
						Dim prd As CPPeriodsToDate = New CPPeriodsToDate(rng.EndMember, Nothing)
						prd.Level = prd1.Level
						newrng.CPPeriodsToDates.Add(prd)
					Next

					For Each prd1 As CPParallelPeriod In rng.CPParallelPeriods
						With prd1
							Dim prd As New CPParallelPeriod(newrng, .Level, prd1.Lag, prd1.CPParallelPeriodOption)
							newrng.CPParallelPeriods.Add(prd)
						End With
					Next

					newrng.DefaultAction = rng.DefaultAction()
					newrng.IsIncluded = CType(lv.Tag, RangeMember).IsIncluded
					lvItm.Text = newrng.Caption
					lvItm.Tag = newrng
				ElseIf lv.Tag.GetType Is GetType(TimeMember) Then
					Dim tmb As TimeMember = CType(lv.Tag, TimeMember)
					If tmb Is Nothing Then
						Return lvItm
					End If
					Dim lev As Level = tmb.Level
					Dim id As Boolean = TypeOf tmb.MCPBaseElement Is CPMember
					Dim ttm As TimeMember
					Dim bventruemember As Member
					Dim ppperiodtodate As CPPeriodsToDate
					' When the time member wraps a CPMember, the copy is built on that element's
					' TimeMember_Member and keeps the same MCPBaseElement object. Otherwise the
					' plain member is fetched again from Cube by UniqueName.
					If TypeOf tmb.MCPBaseElement Is CPMember Then
						If tmb.MCPBaseElement.TimeMember_Member Is Nothing Then Return lvItm
						bventruemember = tmb.MCPBaseElement.TimeMember_Member

						Dim cmpmbr As CPMember = tmb.MCPBaseElement
						Dim MojFormat As String = ""
						Dim MojPomak As String = ""
						Dim kaust As CPMember
						Dim ispert As Boolean = False
						If cmpmbr.CPMemberOption = CPMember.CPOption.HorizontalDifferenceParallelPeriod Then
							MojFormat = cmpmbr.MojFormat
							MojPomak = cmpmbr.MojPomak
							kaust = cmpmbr
							ispert = True
						End If
						If Not cmpmbr.ParentCPMember Is Nothing Then
							kaust = cmpmbr
							Do While Not kaust.ParentCPMember Is Nothing

								If kaust.ParentCPMember.CPMemberOption = CPMember.CPOption.HorizontalDifferenceParallelPeriod Then
									MojFormat = kaust.ParentCPMember.MojFormat
									MojPomak = kaust.ParentCPMember.MojPomak
									ispert = True
									Exit Do
								Else
									kaust = kaust.ParentCPMember
								End If
							Loop
						End If

						Dim clpmbrold As CPMember = tmb.MCPBaseElement
						Dim ttprd As New CPPeriodsToDate(clpmbrold.TimeMember_Member, lev)
						ttm = New TimeMember(clpmbrold.TimeMember_Member, Nothing)
						ttm.MCPBaseElement = cmpmbr
					Else
						Dim tmmbr As Member
						tmmbr = Cube.MemberFromUniqueName(tmb.Member.UniqueName)
						ttm = New TimeMember(tmmbr, Nothing)
					End If

					' One periods-to-date entry is rebuilt per source entry. In the CPMember case
					' it is built on the underlying member with the time member's Level, otherwise
					' on the copy's Member with no level. It is then given the source entry's
					' Level.
					For Each ppp1 As CPPeriodsToDate In tmb.CPPeriodsToDates
						If TypeOf tmb.MCPBaseElement Is CPMember Then
							ppperiodtodate = New CPPeriodsToDate(bventruemember, lev)
						Else
							ppperiodtodate = New CPPeriodsToDate(ttm.Member, Nothing)
						End If
						ppperiodtodate.Level = ppp1.Level
						ttm.CPPeriodsToDates.Add(ppperiodtodate)
					Next
					ttm.CPParallelPeriods = tmb.CPParallelPeriods.Clone
					ttm.DefaultAction = tmb.DefaultAction
					ttm.IsIncluded = CType(lv.Tag, TimeMember).IsIncluded
					lvItm.Text = ttm.Caption
					lvItm.Tag = ttm
				End If
			Catch ex As Exception
			End Try
			Return lvItm

		End Function


		''' <summary>
		''' Asks the host whether the clipboard holds data for this area, sending for example
		''' CHECKCLIPBOARDFILTER for FilterData. Unlike paste, any exception is swallowed without
		''' telling the user.
		''' </summary>
		Private Sub OnMenuCheckClipboard_External(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim frmm As Form = Me.FindForm
			Dim frmPrnt As Form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)

			If frmPrnt Is Nothing Then Exit Sub

			Dim methodinfoClpBrdDsptchr As Reflection.MethodInfo = frmPrnt.GetType.GetMethod("DesignerClipboardDispatcher")
			Dim ReturnedWith As String = ""
			Dim ReturnedWiths As String = ""
			Dim DesignerClpBrdParam As String = ""
			Dim retdWith As String = ""

			Dim lvClpBrdData As New ListView

			If DataType = DataTypeEnum.RowData Then
				DesignerClpBrdParam = "CHECKCLIPBOARDROW"
			ElseIf DataType = DataTypeEnum.ColumnData Then
				DesignerClpBrdParam = "CHECKCLIPBOARDCOLUMN"
			ElseIf DataType = DataTypeEnum.FilterData Then
				DesignerClpBrdParam = "CHECKCLIPBOARDFILTER"
			ElseIf DataType = DataTypeEnum.MeasureData Then
				DesignerClpBrdParam = "CHECKCLIPBOARDMEASURE"
			Else
				Exit Sub
			End If

			Try
				methodinfoClpBrdDsptchr.Invoke(frmPrnt, {sender, EventArgs.Empty, lvClpBrdData, DesignerClpBrdParam})
			Catch exp As Exception

			End Try
		End Sub

		''' <summary>
		''' Returns the first CPtempCP_n, for n from 0 to 100000, whose text after ".[" appears in
		''' neither the designer's MdxCommand nor WithMDXx. If the query holds .[CPtempCP_0] and
		''' .[CPtempCP_1], the result is CPtempCP_2. The test is a substring match, so
		''' .[CPtempCP_12] also marks 1 as taken. If every n is taken, cnt ends at 100001 and
		''' CPtempCP_100001CPtemp is returned.
		''' </summary>
		Private Function CheckAndReturnWithName(ByVal inputname As String) As String
			Dim cnt As Integer
			Dim cpstr As String = "CPtempCP_"
			Dim mdxstr As String = mvarQueryDesigner.MdxCommand
			cnt = 0
			For cnt = 0 To 100000
				If Not (mdxstr.Contains(".[" & cpstr & cnt.ToString) OrElse Me.WithMDXx.Contains(".[" & cpstr & cnt.ToString)) Then
					Return cpstr & cnt.ToString
				End If
			Next
			Return cpstr & cnt.ToString & "CPtemp"
		End Function
		''' <summary>
		''' Shows FrmTupleMeasureDetails modally with an empty name and format and solve order 0.
		''' CPParentForm owns it when one is set, and this control owns it otherwise. MathCaption,
		''' MathSoleOrder (from the dialog's Index) and MathFormat change only when DialogOk is set;
		''' a cancel leaves them as they were. The dialog is closed and disposed either way.
		''' </summary>
		Private Sub ReturnNameFormatScope()
			Dim ind As Integer = 0
			Dim scope As String = ""
			Dim checkedmember As Boolean = False
			Dim frmdet As New FrmTupleMeasureDetails("", "")
			frmdet.ImageList16 = ImageList16
			frmdet.ImageList16Olap = ImageList16Olap
			frmdet.SetButtonIcons()
			frmdet.SolveOrder = 0
			frmdet.FormatString = ""
			frmdet.MeasureName = ""
			If Not CPParentForm Is Nothing Then
				frmdet.ShowDialog(CPParentForm)
				' Once the modal call returns, the dialog is sent back and its owner raised so the
				' owner is on top again.
				frmdet.SendToBack()
				CPParentForm.BringToFront()
			Else
				frmdet.ShowDialog(Me)
				frmdet.SendToBack()
				Me.BringToFront()
			End If

			If frmdet.DialogOk Then
				checkedmember = True
				ind = frmdet.Index
				MathCaption = frmdet.txtMeasureName.Text
				MathSoleOrder = frmdet.Index
				MathFormat = frmdet.cboFormatString.Text
			End If
			Me.BringToFront()
			frmdet.Close()
			frmdet.Dispose()
			frmdet = Nothing
			If Not checkedmember Then

			End If
		End Sub


	End Class

End Namespace
