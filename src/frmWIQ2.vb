' Lets the user pick output variables from a checked list and keep them in the OUTPUTS table of an
' Access database that sits beside the work file. Loading restores the BDT structures, applies a
' stored variant if the CFG file names one, builds Source2D from the known parameters, opens the
' table into ds2 through da2 and bs2, and fills the list, checking items already stored. The Add,
' Add All, Remove and Remove All buttons only change rows in ds2 and the check marks. Nothing
' reaches the database until OK pushes deletions, modifications and additions through da2. Each
' close that goes through runs CleanUpMess, which releases ds2 and cnn2 and puts BDT and BDT_Base
' back from their saved copies.
Imports System.ComponentModel
Imports System.Data.OleDb

'====================
Namespace Torlafen.Net
'====================

 '======================================
 Partial Public Class frmWIQ2
 '======================================
 Inherits System.Windows.Forms.Form

 '+++++++++++++++++++++++++++++
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/9ab7f040-07bd-449b-976d-89249418bfc1.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/63fad836-1b63-4aff-98e2-e2ca30a00284.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/ad8ceb11-2c0e-4fdd-968d-7ae011112b7a.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/54ae47a7-db14-41c7-a67c-c3e810e384e1.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/6674290d-a7f6-4fa2-8520-5a826a0f8f9e.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_bdada/html/1793210f-2109-4de5-9b3b-b0638990d109.htm
 '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/effcde67-f9ee-4e0b-b878-49dfb1e814d1.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_eppp/html/8b690f0c-a24d-446a-9bcb-dacef7ae24d3.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/6df4ba84-699c-4462-9610-3f6588820998.htm
 '+++++++++++++++++++++++++
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/f94d9a6f-8c57-4410-87b1-b570c122bcf1.htm
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/6f991253-caf0-44b8-8c71-f6f84544e208.htm
 '++++++++++++++++++++++++++++++++++++++++
 'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/ef889d89-5a73-48dd-93dd-d77212f6cebe.htm

 Dim bs2 As BindingSource = New BindingSource
 ''' <summary>
 ''' Replaced by a fresh adapter in OpenWiqOutputs; its Delete, Update and Insert commands are the
 ''' ones cmdOK_Click uses to write ds2 back.
 ''' </summary>
 Dim da2 As OleDbDataAdapter = New OleDbDataAdapter
 ''' <summary>
 ''' Stays Nothing until OpenWiqOutputs fills it, which happens only when the parameters are known
 ''' and the database exists; frmWIQ2_Closing and FillListbox test for Nothing before reading it.
 ''' </summary>
 Dim ds2 As DataSet
 ''' <summary>
 ''' Passed ByRef to OpenWiqOutputs, which creates and opens it; InsertCommand, UpdateCommand and
 ''' DeleteCommand read this field directly, so it must be set before they run.
 ''' </summary>
 Dim cnn2 As OleDbConnection
 Dim WiqACCDB As String
 Dim FileCFG As String
 Dim DtbID As String
 Dim VariID As String

 ''' <summary>
 ''' Set only by FilterParams during load; while it is False, frmWIQ2_Activated hides and unloads
 ''' the form with an error.
 ''' </summary>
 Dim ParamsKnown As Boolean

  Dim FullArr(,) As Object ' (Field, Value)
  ''' <summary>
  ''' One row per candidate variable: column 0 is the type and column 1 the name, the pair used to
  ''' match rows in ds2. FillListbox appends one more column for the stored value read back from the
  ''' table.
  ''' </summary>
  Dim Source2D(,) As String
  ''' <summary>
  ''' Display width per column of Source2D, set through MeasureLength in FillListbox and reused for
  ''' the list header in DescForm and for the grid in ResizeGrid2.
  ''' </summary>
  Dim MaxLen() As Integer
  Dim DeletedRow As Integer
  Dim KeyDownTxt As String
  Dim KeyUpTxt As String

  Dim OrigOut2D(,) As String
  '---------------------------------------------------------------------------------------
  ' Procedure : Form_Load
  ' Purpose   : Initialization
  '---------------------------------------------------------------------------------------
  Private Sub frmWIQ2_Load(sender As Object,e As EventArgs) Handles Me.Load

   'Create new object array:
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/6674290d-a7f6-4fa2-8520-5a826a0f8f9e.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/6674290d-a7f6-4fa2-8520-5a826a0f8f9e.htm#local_highlight_8309eb7d-0d69-4dfd-8131-97d7cdcaef6a
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_bdada/html/1793210f-2109-4de5-9b3b-b0638990d109.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/13c00458-f8f2-4d37-a8ce-f0c37d16128c.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/b7e22bbd-3aae-4fca-b1c5-3278e37293af.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/cpref12/html/T_System_Data_DataRow.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/vbcon/html/vbconconvertingaccessingarraytypes.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/vbcon/html/vbconusingdatasets.htm

   Dim Succeeded As Boolean
   ' Holds the name of the current stage, so the message box in the Catch tells which step failed.
   Dim Msg_ As String
   Dim StartID As Integer
   Dim ErrKod As Integer
   ' Always set True below, so Source2D is sorted before the list is filled.
   Dim SortOnlyTwo As Boolean

   'NOTE: SORT the grid elements.
   '+++++++++++++++++++++++++++++
   '
   SortOnlyTwo = True
   ' ParamsKnown starts False so that any early exit from load leaves frmWIQ2_Activated to reject
   ' the form.
   ParamsKnown = False
   IgnoreClick = False
   ' FullArr is erased so ProvideParams starts from nothing; Source2D and Grid2D get one empty row
   ' of five columns as placeholders.
   Erase FullArr
   ReDim Source2D(0,4)
   ReDim Grid2D(0,4)
   GridEdit = False

   Me.BackColor = Color.FromArgb(255,255,240,236)

   '=====================
   Call CursorWait2Current
   '=====================
   Msg_ = ""
   Try
    '======================================
    ' new structure for subsequent undoing:
    '======================================
    ' Backup of flags and parameters:
    BDT = CloneObj(BDT_Start)

    FileCFG = WRK.Path & WRK.JustName & ".CFG"
    ' A failed read only beeps; loading goes on with whatever DtbID and VariID hold.
    Msg_ = "CFG" : Succeeded = CFG_FromWiq(FileCFG, DtbID, VariID)
    If Not Succeeded Then
     ErrBeep()
    End If

    ' Val yields 0 for an empty or non-numeric identifier, e.g. "" gives 0 and "12" gives 12, so
    ' only a positive number applies a variant.
    StartID = Val(VariID)

    'Re-define the table before variant table is opened!
    'Otherwise program erases variant table (Access index!)
    'This structure replaces BDT by input data structure!
    BDT_Base = CloneObj(BDT_Start)

    ' If the variant can't be applied, BDT is put back and the sub exits with ParamsKnown still
    ' False, so frmWIQ2_Activated closes the form.
    If StartID>0 Then
     Msg_="Variant" : Succeeded=IsVariantApplied(Nothing,StartID,False)
     If Not Succeeded Then
      '=============================
      ' structure before this form:
      '=============================
      BDT = CloneObj(BDT_Start)
      ' old original settings without variant:
      Exit Sub
     End If
    End If

    ' A nonzero ErrKod leaves ParamsKnown False; otherwise FilterParams moves the usable fields of
    ' FullArr into Source2D and reports whether the parameters are known.
    ErrKod = ProvideParams(FullArr)
    If ErrKod<>0 Then
     ErrBeep()
    Else
     ParamsKnown = FilterParams(False,FullArr,Source2D)
    End If 'ErrKod (FullArr())

    '============
    Msg_="WiqACCDB"
    '============

    If ParamsKnown Then
     ' When the database is missing or AreWiqCreated fails, ds2 stays Nothing and only the list is
     ' filled.
     WiqACCDB=WRK.Path & WRK.JustName & "@W.ACCDB"
     '===========
     If AreWiqCreated (WiqACCDB, cnn2, False) Then

      OpenWiqOutputs (cnn2,WiqACCDB,"OUTPUTS")

      ReadAllCols(ds2,OrigOut2D)

     End If 'AreWiqCreated()
    '==========================================
     If SortOnlyTwo Then Call SortAndOrderArray (0,Source2D,0)

     ' MaxLen gets one slot per column of Source2D before FillListbox measures the column widths.
     ReDim MaxLen(UBound(Source2D,2))
     FillListbox(Source2D)
    Else
     ErrBeep()
     MsgBox("Unnown parameters",vbCritical,Text)
    End If

    Msg_="End"
    ' DescForm runs whether or not the parameters are known, and builds the list header from
    ' MaxLen.
    DescForm()

   Catch ex As Exception
    ' Any exception ends the load: the stage in Msg_ is shown, ds2, cnn2 and BDT are reset through
    ' CleanUpMess, and the form is unloaded with a Cancel result.
    ErrBeep()
    MsgBox(Msg_, vbCritical, Text)
    CleanUpMess()
    Call UnloadForm (Me)
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
   Finally
   End Try
   '=======================================================================
   Call frmWIQ2_Resize(Nothing,Nothing) ' otherwise scroll bars are visible
   '=======================================================================
  End Sub 'Form_Load

  '===============================================================================
  Private Sub frmWIQ2_Activated (sender As Object,e As EventArgs) Handles Me.Activated
  '===============================================================================
   '=====
   ' Me.Hide: Hides immediately
   '++++++++++++++++++++++++++
   ' PARAMS defined during the load of all modules as global variables: WRK, PAR, VAR
   '------------------------------------------------------------------
   Dim Msg_ As String

   ' Load only records the failure in ParamsKnown; the form is rejected here once it is shown. It
   ' is hidden first so the message appears without the half-filled dialog behind it.
   If Not ParamsKnown Then
    Msg_=Msg(1174, -1) 'Invalid input format: Unknown fields.
    Me.Hide()
    ShowError (Msg_,Me.Text & ":")
    Call UnloadForm (Me)
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
   Else
    'OK, do nothing.
   End If
  End Sub 'Form_Activated
  '//----------------------------------------

  Private Sub frmWIQ2_Resize (sender As Object,e As EventArgs) Handles Me.Resize
   '///----------------------------------------------------------------------
   ' RESIZE WHOLE FORM + ELEMENTS WHEN USER CHANGES SCREEN RESOLUTION.
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
   ' ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/9eee26dc-825c-46d8-85cb-bef63acf7ddf.htm
   '------------------------------------------------------------------
   Dim MinWidth As Integer, MinHeight As Integer
   Dim FormWH As Integer
   Dim WMem As Integer, HMem As Integer
   Dim Msg_ As String

   'Nothing to do (e.g. after creating dynamic buttons):
   '----------------------------------------------------
   If WindowState = FormWindowState.Minimized Then Exit Sub

   Msg_=""
   Try
    Msg_="Start"
    ' The form is held at no less than 1000 by 430 pixels; setting Width or Height here raises
    ' Resize again, and that nested pass then finds the size in range.
    MinWidth = 1000
    MinHeight = 430
    'Version A: remove smaller size
    '++++++++++++++++++++++++++++++
    If Me.Width<MinWidth Then Me.Width = MinWidth
    If Me.Height<MinHeight Then Me.Height = MinHeight

    ' HMem is the usable height above the status bar with 4 pixels spare; WMem is the width left
    ' of the button panel less a 37-pixel margin.
    HMem = Me.ClientRectangle.Height - sbrHelp.Height -4

    WMem = Me.ClientRectangle.Width - pctButtons.Width - 37
    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/76546177-6ce3-4893-ac32-fb86d7418e31.htm
    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/185c349c-c23b-4927-8b1e-1e2a6f132741.htm
    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/1a8eb6c0-aa4a-4fd1-acb2-2b1cf120207d.htm
    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_basic/html/e6ff9fe8-b755-4698-8110-1cc428ee93f4.htm

    'Width change due to higher resolution of screen:
    '--------------------------------------------------------
    ' ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/lrdevwpf/html/
    ' 5f3cbcde-fb07-4a86-995b-ecb1e57b5cbb.htm
    ' Chapter: Testing the Intended Resolution.
    '--------------------------------------------------------
    FormWH = (WMem-4*lstCheck.Left-cmdAddAll.Width-32)\2
    ' FormWH splits what remains after four left margins, the arrow buttons and 32 spare pixels;
    ' list and grid each get FormWH+32. Example: WMem 863, lstCheck.Left 8 and buttons 40 wide
    ' give (863-32-40-32)\2 = 379, so both are 411 wide. The list then spans 8 to 419, the buttons
    ' start at 427 and the grid at 475.
    lblCheck.Width=FormWH+32
    lstCheck.Width=lblCheck.Width
    grdEdit2.Width=lblCheck.Width

    lblCheck.Left=lstCheck.Left
    '-----------------------------------
    cmdAddAll.Left=lstCheck.Left+lstCheck.Width+lstCheck.Left
    cmdAdd.Left=cmdAddAll.Left
    cmdRemove.Left=cmdAddAll.Left
    cmdRemoveAll.Left=cmdAddAll.Left
    grdEdit2.Left=cmdAddAll.Left+cmdAddAll.Width+lstCheck.Left
    lblSelectTitle.Left=grdEdit2.Left
    'Reduce front list height:
    '-------------------------------------------------------------------
    lstCheck.Height=HMem-lstCheck.Top
    grdEdit2.Height=lstCheck.Height + lblCheck.Height

    Msg_="Resize grid"
    call ResizeGrid2()
    Msg_="Grid resized"

    ' The status bar is split at the middle of the arrow buttons: Panels1 covers the list side and
    ' Panels2 the rest of the client width.
    Panels1.Width = cmdAddAll.Left + cmdAddAll.Width \2
    Panels2.Width = Me.ClientRectangle.Width - Panels1.Width

   Catch Ex As Exception
    ErrBeep()
    ' A layout failure ends the whole application through App_End, not just this form.
    MsgBox(Ex.Message,MsgBoxStyle.Critical,Text & " - Form_Resize")
    Call App_End()
   End Try
  End Sub 'Form_Resize

  ''' <summary>
  ''' Skipped when cmdOK_Click has just saved (IgnoreClick True). Otherwise pending rows in ds2 or
  ''' an earlier grid edit raise a yes/no prompt; any answer but Yes cancels the close and clears
  ''' the DialogResult. When the close goes ahead, CleanUpMess runs.
  ''' </summary>
  Private  Sub frmWIQ2_Closing(sender As Object,e As CancelEventArgs) Handles Me.Closing
   '///==================================================================================
   Dim ans As MsgBoxResult

   If Not IgnoreClick Then
    ' GetChanges returns Nothing when ds2 holds no added, modified or deleted rows, so only real
    ' pending changes set GridEdit here.
    Dim changes As DataSet = If(ds2 Is Nothing, Nothing, ds2.GetChanges)
    If changes IsNot Nothing Then GridEdit = True
    If GridEdit Then
     ans=MsgBox (Msg(894, -1) & VbCrLf & Msg(938, -1), vbQuestion+vbYesNo,Text)

     If ans<>vbYes Then
      e.Cancel = True
      Me.DialogResult = System.Windows.Forms.DialogResult.None
      Exit Sub
     End If
    End If
   End If 'Close button
   ' ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/1028204b-9e37-4ebb-b2c5-71826790c8e7.htm
   CleanUpMess()
  End Sub 'frmWIQ2_Closing
  '+++++++++++++++++++++++++++++++++++++++++++++++

  Private Sub cmdOK_Click(sender As Object,e As EventArgs) Handles cmdOK.Click
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/4343c8db-e3c5-405e-adb8-ed2fe792fc2c.htm
   '    ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/vbcon98/html/vbobjgetobjectsenabled.htm
   ' ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/vbcon98/html/vbobjgetobjectthatwillrespondtoevents.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/f5124dc5-56d8-4973-ac76-6bd4dbcf7161.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/5efd4f74-c3fc-4e92-ab15-827c348cb4dc.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/d9e13590-b5f9-4c7c-8842-5cd32e99f8ca.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/c0ff9938-3db1-442b-8b99-2b349a133b8a.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/1bf3021b-468c-4193-b76f-7b8131fe2fbd.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/2975af5c-9ea4-4a58-8e74-7ded3da3b551.htm
   ' 	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/0de5ef63-1e6a-4e26-9f1e-c3b8c437caf8.htm
   '	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_office/html/3040ed7a-7c15-4b40-8af8-4dff57f9ed9d.htm
   '	ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/3af90ff9-0bd1-44e6-b178-d0073592991f.htm
   '    ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/47557909-8a3f-419b-ba21-2613b1f264cf.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/c12b5d89-5db2-428d-b897-c61f3750ffad.htm
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++
   '
   ' COMMIT CHANGES:
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/tsqlref10/html/aae43ff1-bf39-4fce-8b73-9d1e0ae4509f.htm


   '-----------------------------------------
   Dim dtbl As DataTable = ds2.Tables(0)
   '-----------------------------------------

   da2.Update(dtbl.Select(Nothing,Nothing,DataViewRowState.Deleted))

   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/dde3d420-a6ab-46ce-83cc-34ddb8e0f996.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/e54a458b-6fd0-4488-8ab9-5e979bc6e96b.htm
   '------------------------------------------------------------------------------------------------------
   da2.Update(dtbl.Select(Nothing,Nothing,DataViewRowState.ModifiedCurrent))
   ' Deleted rows go first, then modified, then added. The delete statement matches on type and
   ' name alone, so if it ran after the inserts, a pair removed and added again would lose its new
   ' record as well.
   da2.Update(dtbl.Select(Nothing,Nothing,DataViewRowState.Added))

   ' IgnoreClick True makes frmWIQ2_Closing skip the unsaved-changes prompt, since the changes
   ' were just written.
   IgnoreClick = True
   Me.Close()
  End Sub 'cmdOK_Click
  '===============================
  Private Sub cmdCancel_Click (sender As Object, e As EventArgs) Handles cmdCancel.Click
  '===============================
   IgnoreClick = False
   ' On a modal form, setting DialogResult closes it; frmWIQ2_Closing then asks about unsaved
   ' changes because IgnoreClick is False.
   Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
  End Sub 'cmdCancel_Click
  '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

  Private Sub cmdAddAll_Click(sender As Object, e As EventArgs) Handles cmdAddAll.Click
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
   '++++++++
   '
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/ead1c065-2096-4bbd-822a-ab04b9ac70c0.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/d4b0536a-8e02-4b35-9a8f-140b38934d88.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/0d2a3110-f907-4a5c-8e9c-a68de41f7f84.htm
   '-----------------------------
   Dim i_ As Integer, j_ As Integer
   Dim max1 As Integer

   ' Grid2D gets a one-row placeholder with Source2D's column count before the empty-list exit, so
   ' even an empty list leaves it in that shape.
   ReDim Grid2D(0,UBound(Source2D,2))
   If lstCheck.Items.Count=0 Then Exit Sub

   max1=lstCheck.Items.Count-1
   ' Sized for the case of every item being checked; unused rows are trimmed after the loop.
   ReDim Grid2D(max1,UBound(Source2D,2))
   Dim jindex_ As Integer
   Dim max2 As Integer = UBound(Grid2D,2)

   'In case of grid2:
   '=================
   j_ = -1 'like this the initial value will be =0
   ' Checked items are copied in list order, and the list index doubles as the Source2D row
   ' because FillListbox added one item per row in order. Example: five items with items 1 and 3
   ' checked fill Grid2D rows 0 and 1 and leave j_ = 1.
   For i_ = 0 To max1
    If lstCheck.GetItemChecked(i_)=True Then
     j_ = j_ + 1
     For jindex_ = 0 To max2
      Grid2D(j_, jindex_) = Source2D(i_,jindex_)
     Next
    End If
   Next
   ' With j_ and max2 as the new bounds, Grid2D drops its unused rows. With nothing checked, a
   ' blank row remains, which UpdateWiqTable ignores because its first cell is empty.
   If j_>-1 Then
    'Resize the actual array:
    '========================
    Call RedimPreserveStr2(Grid2D,j_,max2)
   Else
    'Assign an empty row with the default size:
    '================================================
    j_=0
    ReDim Grid2D(0, max2)
   End If

   ' Only pairs not already in ds2 are added, so pressing Add All again adds no duplicates; the
   ' database is unchanged until OK.
   UpdateWiqTable(cnn2,WiqACCDB,"OUTPUTS",Grid2D)
   GridEdit = True
  End Sub 'cmdAddAll_Click

  ''' <summary>
  ''' Checks the selected list item and adds it to ds2 unless a row with the same Type and Name is
  ''' already there, then selects that row in the grid. The list index addresses Source2D directly,
  ''' since FillListbox built one item per row in order.
  ''' </summary>
  Private Sub cmdAdd_Click(sender As Object,e As EventArgs) Handles cmdAdd.Click
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
   '++++++++
   Dim i As Integer
   Dim Itm As String
   Dim ItmAr() As String

   Dim Typ As String
   Dim Key As String

   Dim found() As DataRow
   Dim wrow As DataRow

   '-------------------
   i = lstCheck.SelectedIndex
   '-------------------
   If i<0 Then Exit Sub
   lstCheck.SetItemChecked(i,True)

   ReDim ItmAr(-1)
   Itm = lstCheck.Text
   LineDemount(Itm,ItmAr," ","")
   Typ = Source2D(i, 0)
   Key = Source2D(i, 1)

   '--------------------------------------------------
   found = ds2.Tables(0).Select("Type = '" & Typ _
   & "' And Name = '" &  Key & "'")
   '--------------------------------------------------
   If found.Length = 0 Then
     ' Columns 3 and 5 are assigned only when the source cell is non-empty; otherwise they stay at
     ' the column default instead of receiving an empty string.
     wrow = ds2.Tables(0).NewRow
     wrow(0) = Typ
     wrow(1) = Key
     wrow(2) = Source2D(i, 2) 'descr
     If Source2D(i, 3)<>"" Then
      wrow(3) = Source2D(i, 3)
     End If
     wrow(4) = Source2D(i, 4) 'Old value
     If Source2D(i,5)<>"" Then
      wrow(5) = Source2D(i, 5)
     End If
     'Add a new row (Not a new record):
     '=================================
     ds2.Tables(0).Rows.Add (wrow)

     '------------------------
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/5c2e11e6-3217-4859-aeb7-fd22a639ab5b.htm
     '-----------------
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/9944e954-ff01-435e-829f-9604f3b22b73.htm
    End If

   'IF CONDITION APPRROACH:
   '-----------------------
   ' ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/9d36932e-de2c-4da4-a145-4b804cd087c8.htm

   'https://msdn.microsoft.com/en-us/library/bindingsource-methods_vstud05(v=vs.90).aspx
   bs2.DataSource = ds2.Tables(0)
   ' Resetting bs2.DataSource rebinds the grid so the new row is present before the search below.
   grdEdit2.DataSource = bs2

   '----------------------------------------------------------------------------------
   'https://msdn.microsoft.com/en-us/library/bindingsource-methods_vstud08(v=vs.90).aspx
   grdEdit2.EndEdit()

   'Clear a selection due to paint in the difference cell:
   '------------------------------------------------------
   grdEdit2.ClearSelection()

   'Highlight a row:
   '----------------
   For i = 0 To grdEdit2.Rows.Count - 1
    ' Values are trimmed before comparing, so trailing blanks in a stored type or name still
    ' match; the first row matching both is selected.
    If grdEdit2.Rows(i).Cells("TYPE").Value.ToString.Trim = Typ Then
     If grdEdit2.Rows(i).Cells("NAME").Value.ToString.Trim = Key Then
      grdEdit2.Rows(i).Selected = True
      Exit For
     End If
    End If
   Next i

   grdEdit2.Update()
   Call ResizeGrid2()
   GridEdit = True
  End Sub 'cmdAdd_Click
  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  Private Sub cmdRemove_Click (sender As Object,e As EventArgs) Handles cmdRemove.Click
  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
   Dim Typ As String
   Dim Key As String
   Dim row0 As Integer
   Dim pos As Integer = 0
   Dim wrow As DataRow
   Dim i_ As Integer

   '-------------------------
   If grdEdit2.Rows.Count=0 Then
    ErrBeep()
    Exit Sub
   End If

   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/c1d36bb2-739d-4394-aa73-af428f3c5671.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/cpref12/html/M_System_DBNull_op_Equality.htm
   If grdEdit2.CurrentRow.Cells(0).Value.Equals(DBNull.Value) Then
    ErrBeep()
    Exit Sub
   End If

   Typ=grdEdit2.CurrentRow.Cells(0).Value.ToString()
   Key=grdEdit2.CurrentRow.Cells(1).Value.ToString()

   '--------------------------------------------------
   row0=ds2.Tables(0).Rows.Count-1
   ' Only the first row matching Type and Name is deleted. A row still in the Added state leaves
   ' Rows as soon as it is deleted, which would shift the indexes this loop walks. A row removed
   ' before stays in Rows as Deleted until OK writes it, and its values can't be read.
   For pos=0 To row0
    wrow=ds2.Tables(0).Rows(pos)
    If wrow.RowState = DataRowState.Deleted Then Continue For
    If (wrow(0).ToString()=Typ)And(wrow(1).ToString()=Key)Then
     wrow.Delete()
     '------------------------
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/5e227fe4-2f18-4bc7-83e1-b949605106f0.htm
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/4b082e08-9368-4755-9c44-5ef8d17e09c6.htm
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/bd6f66ce-64d2-4662-992b-3e17639164a0.htm
     '------------------------------------------------------------------------------------------------
     Try
      ' The list item with the same pair is unchecked so the list mirrors ds2; only checked items
      ' are looked at.
      For Each i_ In lstCheck.CheckedIndices
       If Typ = Source2D(i_, 0) Then
        If Key = Source2D(i_, 1) Then
         lstCheck.SetItemChecked(i_,False)
         Exit For
        End If
       End If
      Next
     Finally

     End Try
     Exit For
    End If
   Next pos
   '=====================================================================================
   grdEdit2.DataSource = ds2.Tables(0)
   ' The grid is rebound straight to the table rather than through bs2; the table's default view
   ' hides rows in the Deleted state.
   grdEdit2.Update()
   Call ResizeGrid2()
   GridEdit = True
  End Sub 'cmdRemove_Click
  '===============================
  Private Sub cmdRemoveAll_Click (sender As Object,e As EventArgs) Handles cmdRemoveAll.Click
  '===============================
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/c1d36bb2-739d-4394-aa73-af428f3c5671.htm
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/bccc6a45-5f23-4eac-a0bf-3f1a9396cd8f.htm
   '-----------------------------------------------------------------------------------------------------
   Dim Lmax As Integer
   Dim Typ_ As String
   Dim Key_ As String
   Dim L001 As Integer
   Dim found() As DataRow

   If grdEdit2.Rows.Count=0 Then
    ErrBeep()
    Exit Sub
   End If

   ' The grid is walked from its last row upward: each delete drops a row from the bound view, so
   ' walking down would skip the row that moves into the freed index.
   Lmax=grdEdit2.Rows.Count-1
   Typ_=""
   Key_=""

   '------------------------------------
   For L001=Lmax To 0 Step-1
    Typ_=grdEdit2.Rows(L001).Cells("type").Value.ToString()
    Key_=grdEdit2.Rows(L001).Cells("name").Value.ToString()

    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/532b3510-3ef9-4ed4-8268-0d688e8ef2e6.htm
    'Roughly the same problem:
    'https://www.experts-exchange.com/questions/20842257/Is-there-a-faster-way-to-search-for-data.html
    'https://www.experts-exchange.com/questions/23523541/Looping-in-datatable.html
    '---------------------------------------------------------------------------------------------------------------
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'DO NOT USE "FOR ALL" in RemoveAll command!
    '-----------------------------------------------------
    ' "bs2.Find (Key_,...)" gives the closest value
    ' (not appropriate).
    'NOTE: User can MANUALLY change ANY string in the grid.
    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/a54fa240-f247-44ce-87f0-239717db956f.htm
    'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_fxfundamentals/html/a657e02a-6f48-4a71-9df4-df71c382f68a.htm
    '-------------------------------------------------------
    found = ds2.Tables(0).Select("Type = '" & Typ_ _
    & "' And Name = '" &  Key_ & "'")

    '-------------------------------------------------------------------------------
    If Not found.Length = 0 Then
     ' Select skips rows already marked Deleted, so when two grid rows carry the same pair, each
     ' pass removes a different one; a missing match only beeps.
     found(0).Delete()

     '------------------------
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vblr/html/5e227fe4-2f18-4bc7-83e1-b949605106f0.htm
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/4b082e08-9368-4755-9c44-5ef8d17e09c6.htm
     'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/bd6f66ce-64d2-4662-992b-3e17639164a0.htm
     '------------------------------------------------------------------------------------------------
    Else
     ErrBeep()
    End If
   Next
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/c9fcb73b-28ae-4404-ae31-d5fb43e3bdd1.htm

   grdEdit2.DataSource = ds2.Tables(0)
   grdEdit2.Update()
   Call ResizeGrid2()
   GridEdit = True

   'Remove all checkings in the Listbox despite the fact that
   'a row is not always added again in the grid:
   '-------------------------------------------------------------------
   Try
    For Each i_ As Integer In lstCheck.CheckedIndices
     lstCheck.SetItemChecked(i_,False)
    Next i_
   Finally
   End Try
  End Sub 'cmdRemoveAll_Click
  '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  Private Sub lstCheck_SelectedIndexChanged(sender As Object,e As EventArgs) Handles lstCheck.SelectedIndexChanged
  End Sub
  '-----------------------------------------------------------------------------------------
  Private Sub lstCheck_Click(sender As Object,e As EventArgs)Handles lstCheck.Click
  End Sub 'lstCheck_Click
  '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  Private Sub grdEdit2_CellContentClick(sender As Object,e As DataGridViewCellEventArgs) Handles grdEdit2.CellContentClick
  End Sub 'grdEdit_CellContentClick
   '------------------------------------------------------------------------------------------------------
  Private Sub grdEdit2_CurrentCellDirtyStateChanged(sender As Object,e As EventArgs)Handles grdEdit2.CurrentCellDirtyStateChanged
   '----------------------------------------------------------------
   'If grid is changed turn GridEdit to TRUE and check all changes.
   '==================================================================================
   If grdEdit2.IsCurrentCellDirty Then GridEdit=True
  End Sub 'grdEdit_CurrentCellDirtyStateChanged
  '---------------------------------------------


  '--------------------
  Sub ResizeGrid2()
  '--------------------
   Dim i As Integer
   ' Nothing is sized until the grid is bound and has columns. ResizeWiqGrid sets widths from
   ' MaxLen, and the sixth column (index 5) is then retitled, which needs at least six columns.
   If grdEdit2.Columns.Count = 0 then Exit Sub
   i = grdEdit2.Columns.Count - 1

  Call ResizeWiqGrid(grdEdit2,MaxLen)

  grdEdit2.Columns(5).HeaderText = "MaxDif"
 End Sub  'ResizeGrid2

 '+++++++++++++++++++++
 Sub DescForm()
  '+++++++++++++++++++++
   Dim i As Integer 'control variables in For loop
   Dim strHelp As String
   Dim length As Integer
   Dim Itm As String

  ' Builds the list header from five localized column titles, each padded or cut to MaxLen(i)+1
  ' characters, the same cell width FillListbox writes.
  Text = "Output (influenced) variables"
   'length of each field descr. (see below)
   Dim ary() As Object = {Msg(121, -1),Msg(184, -1),Msg(124, -1),Msg(1626, -1),Msg(205, -1)}

  strHelp = Space(2)
  ' If MaxLen was never sized, every width is 0 and each title shrinks to its first character,
  ' e.g. a title "Name" becomes "N".
  If MaxLen Is Nothing Then ReDim MaxLen(UBound(ary))
  For i = 0 To UBound(ary)
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
   strHelp = strHelp & (Strings.Left(CStr(ary(i)) & Space(MaxLen(i)), MaxLen(i) + 1))
   '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  Next i
  ' MaxLen is widened to six slots with the last fixed at 8; ReDim Preserve keeps the first five
  ' widths.
  ReDim Preserve MaxLen(UBound(ary)+1)
  MaxLen(UBound(ary)+1)=8
  '+++++++++++++++++++++++++++++++++++++++++++++
  length = GetVectSum(0,MaxLen,0)
  '+++++++++++++++++++++++++++++++++++++++++++++

  lblCheck.Text = strHelp

  cmdOK.ToolTipText = "Accept settings"
  cmdCancel.ToolTipText = "Forget and leave"
  Call SetTooltipText (Me.lstCheck,"Check to select",True)

  Itm = WRK.JustName
  ' The variant number is appended only when a variant is active, e.g. work name W with variant 3
  ' shows "W /#3".
  If BDT.Vari.ID <> 0 Then Itm = Itm & " /#" & BDT.Vari.ID
  lblTitle.Text = Msg(12, -1) & " '" & Itm & "': Creating output table"

  lblCheckTitle.Text = "Output (influenced) variables"
  lblSelectTitle.Text = "Selected outputs"
  Panels1.Text = "On the Left: Check items and then apply blue arrows..."
  Panels2.Text = "On the Right: Click the row and then apply red arrows..."
 End Sub 'frmWIQ2_DescForm

 '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
  '++++++++++++++++++++++++++++++++++++++++++++++++++++
  Sub FillListbox (ByRef Arr2D(,) As String)
   '++++++++++++++++++++++++++++++++++++++++++++++++++++
   Dim i As Integer
   Dim j As Integer
   Dim imax As Integer
   Dim jmax As Integer
   Dim Itm As String
   Dim fld As String
   Dim ds3 As DataSet
   Dim Typ As String
   Dim Key As String
   Dim found() As DataRow
   Dim dbl As Double

   'Get values:
   '------------------------
   imax = UBound(Arr2D, 1)
   jmax = UBound(Arr2D, 2)

   ' Widths are measured on the array before the extra column is added.
   MeasureLength (Arr2D,MaxLen,True)
   'Reserve space for a check box and current longer strings in this column:
   ReDim Preserve Arr2D (imax, jmax+1)

   ' ds3 only signals that a dataset exists; the lookup below queries ds2.Tables(0) directly, and
   ' the copy is disposed at the end.
   If ds2 IsNot Nothing Then ds3 = ds2.Copy
   lstCheck.Items.Clear()
   'Fill list box columns and check changes
   For i = 0 To imax
    Itm = ""
    ' The loop stops at the original jmax, so the appended column never appears in the list text.
    For j = 0 To jmax
     ' Each cell is padded to MaxLen(j)+1 characters so the columns line up; e.g. width 5 turns
     ' "ab" into "ab" plus four blanks.
     fld = Strings.Left(Arr2D(i,j) & Space(MaxLen(j)),MaxLen(j)+1)

     'IMPORTANT ALIGNMENTS AND TEST FOR LENGTH:
     '-----------------------------------------
     If j=3 Then
      ' Column 3 is right-aligned in exactly MaxLen(3) characters with no trailing blank, so
      ' numbers line up on their last digit; a longer value keeps only its last MaxLen(3)
      ' characters.
      fld = Strings.Right(Space(MaxLen(3)+1) & Arr2D(i,3),MaxLen(3))
     Else
      ' Too-long text keeps MaxLen(j)-3 characters plus "... ", so the width stays MaxLen(j)+1;
      ' e.g. width 5 turns "abcdefgh" into "ab... ".
      If Len(Arr2D(i, j)) > MaxLen(j) Then fld = Strings.Left(fld, MaxLen(j)-3) & "... "
     End If
     '-----------------------------------------
     Itm = Itm & fld
    Next j
    '===========================
    lstCheck.Items.Add (Itm)

    Typ = Arr2D(i, 0)
    Key = Arr2D(i, 1)

    'check if dataset is provided and the current variable is defined here:
    '++++++++++++++
    If (ds3 IsNot Nothing) Then
     found = ds2.Tables(0).Select("Type = '" & Typ _
               & "' And Name = '" & Key & "'")
     If found.Length > 0 Then
      ' The new item's index is Items.Count-1, which equals i because the list was cleared above;
      ' an item is pre-checked when ds2 already holds its pair.
      lstCheck.SetItemChecked(lstCheck.Items.Count-1,True)
      ' The extra column gets the stored value from table column jmax+1 when IsAppDbl reads it as
      ' a number, otherwise it stays empty; Str puts a leading blank before a positive number,
      ' e.g. 0.5 becomes " .5".
      Arr2D(i, jmax+1) = ""
      'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/f495163f-cc64-417b-b0f6-1f17c22a41a2.htm
      If IsAppDbl (found(0)(jmax+1).ToString,dbl) Then Arr2D(i, jmax+1) = Str(dbl)
     End If
    End If
   Next i

   lstCheck.Visible = True
   If ds3 IsNot Nothing Then ds3.Dispose()
  End Sub 'FillListbox
  '++++++++++++++++++++++++++++++++++++++++++++++++++++

 '=========================================================================================
  Sub UpdateWiqTable (byRef cnn As OleDbConnection,FileWiqMDB As String,
  WiqTable As String,byRef Arr2D(,) As String)
 '=========================================================================================
   'Insert all selected rows into the data set
   'and show them in the grid:
   '----------------------------------------------------------------------------------------
   Dim imax, jmax As Integer
   Dim Typ As String
   Dim Key As String
   Dim found() As DataRow
   Dim i As Integer

   '==================
   If Not FilePresent(FileWiqMDB) Then Exit Sub
   '==================

   If Arr2D.Length=0 Then Exit Sub
   'Problem for dynamic array with a default empty row always registered:
   If String.IsNullOrEmpty(Arr2D(0,0))Then Exit Sub
   ' Exits without a message when the database file is gone, the array has no cells, or its first
   ' cell is empty, which is how the placeholder row from cmdAddAll is recognized.
   imax =Arr2D.GetUpperBound(0) '1st dimension = max row
   jmax =Arr2D.GetUpperBound(1)

   Typ=""
   Key=""

   'Update the data set:
   '======================
   For i=0 To imax
    ' A row is added to ds2 only for a pair not already present; rows that exist are left as they
    ' are.
    Typ = Arr2D(i,0)
    Key = Arr2D(i,1)
    '----------------------------------------------------------------------------------
    found = ds2.Tables(0).Select("Type = '" & Typ & "' And Name = '" &  Key & "'")
    '----------------------------------------------------------------------------------
    If found.Length = 0 Then
     Dim row As DataRow = ds2.Tables(0).NewRow
     row(0) = Typ
     row(1) = Key
     row(2) = Arr2D(i, 2) 'descr
     If Arr2D(i, 3)<>"" Then
      row(3) = Arr2D(i, 3)
     End If
     row(4) = Arr2D(i, 4) 'Old value
     If Arr2D(i,5)<>"" Then
      row(5) = Arr2D(i, 5)
     End If

     ds2.Tables(0).Rows.Add (row)
    End If
   Next i
   bs2.DataSource = ds2.Tables(0)
   grdEdit2.DataSource = bs2

   '----------------------------------------------------------------------------------
   'https://msdn.microsoft.com/en-us/library/bindingsource-methods_vstud08(v=vs.90).aspx
   grdEdit2.EndEdit()
   grdEdit2.Update()

   'Clear a selection due to paint in the difference cell:
   '------------------------------------------------------
   grdEdit2.ClearSelection()

   'Update the grid:
   '----------------
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/5c8f297a-3dd3-4993-b881-b78a092b253b.htm
   Dim row0 As Integer = grdEdit2.Rows.Count-1
   Dim typ0,key0 as String
   Dim pos As Integer

   ' After rebinding through bs2, the last array row Arr2D(imax, ...) is searched from the bottom
   ' of the grid and selected; in an unsorted grid, added rows follow the loaded ones, so they are
   ' met first.
   For pos = row0 To 0 Step - 1
    typ0 = grdEdit2.Rows(pos).Cells("TYPE").Value.ToString.Trim
    key0 = grdEdit2.Rows(pos).Cells("NAME").Value.ToString.Trim
    If typ0 = Arr2D(imax,0) Then
     If key0 = Arr2D(imax,1) Then
      grdEdit2.Rows(pos).Selected = True
      Exit For
     End If
    End If
   Next pos

   Call ResizeGrid2()
  End Sub  'UpdateWiqTable
  '======================
  Sub CleanUpMess()
  '======================
   If ds2 IsNot Nothing Then ds2.Dispose()
   ' Called from the Catch in load and from frmWIQ2_Closing, when ds2 or cnn2 may still be
   ' Nothing, so both are tested before use.
   If cnn2 IsNot Nothing Then cnn2.Close()
   cnn2=Nothing

   ' GridEdit and IgnoreClick go back to False and Grid2D to a single cell, so the next use of the
   ' form starts from that state.
   GridEdit = False

   ReDim Grid2D(0,0)
   IgnoreClick = False

   '++++++++++++++++++++++++++
   ' Flag has been already
   ' reassigned if Cancel:
   '++++++++++++++++++++++++++
   FrmCanceled = True
   'Original data:
   '==============
   BDT = CloneObj(BDT_Start)
   ' BDT is restored from BDT_Start and BDT_Base from BDT_Init, undoing any variant the load
   ' applied; FrmCanceled is set True on every call, including the close after OK.
   BDT_Base = CloneObj(BDT_Init) 'restore original
  End Sub 'CleanupMess
  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  Sub OpenWiqOutputs(byRef cnn As OleDbConnection,FileWiqMDB As String,WiqTable As String)
 '++++++++++++++++++++
  'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/356b37e8-7c74-498e-90ce-1d5406314232.htm
  '----------------------------------------------------------------------------------------------
       'Customers are cnn2, ds2, bs2, da2

   'https://msdn.microsoft.com/en-us/library/bindingsource-methods_vstud05(v=vs.90).aspx
   Dim SQLselect As String
   '=======================

   If Not FilePresent(FileWiqMDB) Then Exit Sub
   '=======================

   If cnn Is Nothing Then cnn = GetOleDbConnection ("MDB",FileWiqMDB)
   ' cnn is ByRef and is called with cnn2, so a connection made here is kept in cnn2, which the
   ' command methods read directly. If no connection can be made, the table is not opened and ds2
   ' keeps its previous value.
   If cnn Is Nothing Then Exit Sub

  'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/67cf29fe-8173-4850-b359-0774d53d5f2f.htm

   SQLselect=GetWiqSQL(WiqTable)

   ' The connection stays open for the life of the form, until CleanUpMess closes it.
   If cnn.State <> ConnectionState.Open Then cnn.Open()
   ' A new adapter replaces the field's initial one. The OleDbCommandBuilder only supplies
   ' commands the adapter lacks, so the three explicit commands set at the end take precedence.
   da2 = New OleDbDataAdapter
   da2.SelectCommand = New OleDbCommand (SQLselect)
   da2.SelectCommand.Connection = cnn
   'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/26a3ca8f-1ed1-4278-83d6-9b7a40507b7e.htm
   Dim builder As OleDbCommandBuilder = New OleDbCommandBuilder(da2)

   Dim ds As DataSet = New DataSet
     da2.Fill(ds)

   ds2 = ds
   ' AcceptChanges marks every loaded row Unchanged, so GetChanges in frmWIQ2_Closing reports only
   ' what the user did afterwards.
   ds2.AcceptChanges()

   bs2.DataSource = ds2.Tables(0)
   grdEdit2.DataSource = bs2
   grdEdit2.Update()

   ' These methods need da2 and cnn2 set, which is why they run last.
   DeleteCommand()
   UpdateCommand()
   InsertCommand()
  End Sub 'OpenWiqOutputs
  '----------------
  Sub InsertCommand()
  '----------------

   'ms-help://MS.VPDT.v100/MS.MSDNQTR.v100.en/tsqlref10/html/aae43ff1-bf39-4fce-8b73-9d1e0ae4509f.htm
   'ms-help://MS.VPDT.v100/MS.MSDNQTR.v100.en/e1tt51x5/html/15b9f4ab-6ac3-43d5-8c56-1d3f82f44801.htm

   Dim Sql As String

   '++++++++
   Try
    ' OLE DB binds parameters by position, not by name, so the order of the Add calls must match
    ' the placeholders in the statement; the last argument names the DataTable column each value
    ' is read from.
    Sql = "INSERT INTO OUTPUTS (type,name,descr,oldval,unit,maxdif) " _
    & "VALUES (@type,@name,@descr,@oldval,@unit,@maxdif) "
    da2.InsertCommand = New OleDbCommand(Sql)
    da2.InsertCommand.Connection = cnn2

    da2.InsertCommand.Parameters.Add("@type",
    OleDbType.VarChar, 4, "type")
    da2.InsertCommand.Parameters.Add("@name",
    OleDbType.VarChar, 16, "name")
    da2.InsertCommand.Parameters.Add("@descr",
    OleDbType.VarChar, 64, "descr")
    da2.InsertCommand.Parameters.Add("@oldval",
    OleDbType.Double, 8, "oldval")
    da2.InsertCommand.Parameters.Add("@unit",
    OleDbType.VarChar, 16, "unit")
    da2.InsertCommand.Parameters.Add("@maxdif",
    OleDbType.Double, 8, "maxdif")
   Catch ex As Exception
    ErrBeep()
    MessageBox.Show(ex.Message)
   Finally
  '----------------------
  'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/5c2e11e6-3217-4859-aeb7-fd22a639ab5b.htm
  '-----------------------
  'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/9944e954-ff01-435e-829f-9604f3b22b73.htm
   End Try
  End Sub 'InsertCommand
  '----------------
  Sub UpdateCommand()
  '----------------
   'ms-help://MS.VPDT.v100/MS.MSDNQTR.v100.en/tsqlref10/html/aae43ff1-bf39-4fce-8b73-9d1e0ae4509f.htm
   'ms-help://MS.VPDT.v100/MS.MSDNQTR.v100.en/e1tt51x5/html/15b9f4ab-6ac3-43d5-8c56-1d3f82f44801.htm
   '-------------------------------------------------------------------------------------------------
   Dim Sql As String


   '++++++++
   Try
    ' The WHERE clause uses the row's original type and name, so a row whose pair was edited in
    ' the grid still finds its stored record.
    Sql = "UPDATE OUTPUTS SET type = @type,name = @name" _
    & ",descr = @descr,oldval = @oldval,unit = @unit,maxdif = @maxdif" _
    & " WHERE type = @oldtype AND name = @oldname "

    da2.UpdateCommand = New OleDbCommand(Sql)
    da2.UpdateCommand.Connection = cnn2
    da2.UpdateCommand.Parameters.Add("@type", OleDbType.VarChar, 4, "type")
    da2.UpdateCommand.Parameters.Add("@name", OleDbType.VarChar, 16, "name")
    da2.UpdateCommand.Parameters.Add("@descr", OleDbType.VarChar, 64, "descr")
    da2.UpdateCommand.Parameters.Add("@oldval", OleDbType.Double, 8, "oldval")
    da2.UpdateCommand.Parameters.Add("@unit", OleDbType.VarChar, 16, "unit")
    da2.UpdateCommand.Parameters.Add("@maxdif", OleDbType.Double, 8, "maxdif")
    ' @oldtype and @oldname read DataRowVersion.Original and are added last, matching their place
    ' at the end of the statement.
    da2.UpdateCommand.Parameters.Add("@oldtype", OleDbType.VarChar, 4, "type").SourceVersion = DataRowVersion.Original
    da2.UpdateCommand.Parameters.Add("@oldname", OleDbType.VarChar, 16, "name").SourceVersion = DataRowVersion.Original
   Catch ex As Exception
    ErrBeep()
    MessageBox.Show(ex.Message)
   Finally
  '----------------------
  'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_vbcon/html/5c2e11e6-3217-4859-aeb7-fd22a639ab5b.htm
  '-----------------------
  'ms-help://MS.VSCC.v90/MS.MSDNQTR.v90.en/dv_commoner/html/9944e954-ff01-435e-829f-9604f3b22b73.htm
   End Try
  End Sub 'UpdateCommand
  '----------------
  Sub DeleteCommand()
  '----------------
   Dim Sql As String

   ' For deleted rows, the adapter fills these parameters from the original type and name; every
   ' stored record with that pair is removed.
   Sql = "DELETE FROM OUTPUTS WHERE type = @type " _
    & "AND name = @name "

   da2.DeleteCommand = New OleDbCommand(Sql)
  da2.DeleteCommand.Connection = cnn2
  da2.DeleteCommand.Parameters.Add("@type", OleDbType.VarChar, 4, "type")
  da2.DeleteCommand.Parameters.Add("@name", OleDbType.VarChar, 16, "name")

 End Sub 'DeleteCommand

 End Class 'frmWIQ2
End Namespace
