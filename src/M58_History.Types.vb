Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M58_History   'PROCS FROM HISTORY AND TABLES IN DATABASE:

   <Serializable>
   Public Structure TypeEX      'EXCHANGES
      Dim TabM, TabR, Ut As String
      Dim NmQ, NmC As String                'COMMON NAME OF RESTRICTION VARIAB.
      Dim ID() As Integer                   'INDEX OF EXCHANGE ID IN THE VARIABLE LIST
      Dim Nm() As String                    'EXCHANGE NAMES - UNIQUE
      Dim UtG() As String                   'UNITS
      Dim InitDate As Date
      Dim DTM1(,) As Date
      Dim ValT() As Integer
      Dim ArrM(,) As String                 'ARRAY FOR EXPRESSIONS OF M
      Dim ArrR(,) As String                 'ARRAY FOR EXPRESSIONS OF R
   End Structure

   ''' <summary>
   ''' Returns the first row at or after StartRow whose type in column 0 equals Tp and whose name
   ''' matches, or -1 when there is none or the array is not usable.
   ''' </summary>
   Function GetValArrayRow(StartRow As Integer, Tp As String, Name As String, Name2 As String, ValArr(,) As Object) As Integer
      GetValArrayRow = -1
      If Not IsArrayOK(ValArr) Then Return GetValArrayRow
      ' Nothing becomes "", so the column 2 comparisons still work.
      Name2 = If(Name2, "").Trim
      Dim ArrInd As Integer = UBound(ValArr)
      If ArrInd > -1 Then
         Dim k As Integer, Msg As String = ""
         If StartRow < 0 Then StartRow = 0
         ' For QMIN only the type column and column 2 are compared. For C and RE the key becomes
         ' "Name2<Name>", e.g. "B1<X>", matched against column 1 with spaces removed.
         If Tp = tabQMin Then
            Name = Tp
         ElseIf Tp = "C" Then
            Name = Name2 & "<" & Name & ">"
         ElseIf Tp = tabRExtent Then
            Name = Name2 & "<" & Name & ">"
         End If
         For k = StartRow To ArrInd
            ' Rows with no name in column 1 are skipped for every type, QMIN included.
            If IsNothing(ValArr(k, 1)) Then Continue For
            ' A row whose cells fail to convert to String is skipped and the search goes on.
            Try
               Dim Tp1 As String = ValArr(k, 0)
               Dim Name1 As String = ValArr(k, 1)
               Dim Name21 As String = ""
               If Tp = tabQMin Then
                  Name1 = Tp1
                  Name21 = ValArr(k, 2)    'Lin
               ElseIf Tp = tabImbal Then
                  Name21 = ValArr(k, 2)    'Lin
               ElseIf Tp = "C" Then
                  Name21 = Name2        'Bnd
                  Name1 = Name1.Replace(" ", "")
               ElseIf Tp = tabRExtent Then
                  Name21 = Name2          'OaxHH of Bnd
                  Name1 = Name1.Replace(" ", "")
               Else
                  Name21 = Name2
               End If
               If Tp1 = Tp Then
                  If Name1 = Name AndAlso
                     Name21 = Name2 Then GetValArrayRow = k : Exit For
               End If
            Catch ex As Exception
               Msg = ex.Message
            End Try
         Next
      End If
   End Function

   Function ProvideParams(ByRef ValArr As Object(,)) As Integer
      ProvideParams = 0
      'COLLECT NECESSARY PARAMETERS:
      Dim intBilSlo As Integer = IIf(BDT.C.n > 1, 1, 0)
      Dim intBilTep As Integer = IIf(BDT.nEnS + BDT.HNode.n + BDT.Exch.n > 0, 1, 0)
      SetAutoRunParams(BDT.Vari.ID, intBilSlo, intBilTep)
      ProvideParams = RetrieveTaskParams(ValArr)
   End Function

   Function GetDateForHist(InitDate As String) As String
      PAR.TabIdx = 1
      Dim Capt As String = Msg(924, -1)                                'Choose initiation date of the calculation history
      Dim InDate As String = InitDate
      ' With no date passed, the default comes from BalTime2, or from the latest end date when
      ' BalTime2 is empty.
      If InDate = "" Then
         If BDT.BalTime2 = "" Then
            Dim ED As Date = GetLatestEndDtm(10, Date.MinValue)
            InDate = GetAppDateTime(ED, True)
            InDate = GetBalTime1(InDate)
         Else
            InDate = GetBalTime1(BDT.BalTime2)
         End If
      End If
      If DefineDate(Capt, BDT.BalStep = 1440, True, InDate) Then
         ' For a BalStep of 1440 the hour from DayHour1 is appended, e.g. "7" gives " 07:00".
         If BDT.BalStep = 1440 Then
            InDate = InDate & " " & Format(Val(BDT.DayHour1), "00") & ":00"
         End If
      Else
         ' A declined dialog returns the caller's value unchanged, even when it is empty.
         InDate = InitDate
      End If
      Return InDate
   End Function

#Region "Type declarations"

   ''' <summary>Work modes (WorkMode.wMode) in which results are not stored or exported.</summary>
   Public Enum APPMOD
      OPT = 6              'a variant is being calculated (frmGUI.ReportVariantsAndTask sets 6 for the run)
   End Enum

   ''' <summary>Numbers of the history messages (Msg).</summary>
   Public Enum MsgNum
      NoAdd = 273          'The record was not saved
      UpdateHist2 = 2359   'Saving the results to the history
   End Enum

   <Serializable>
   Public Structure TypeHST   'INPUT DATA FOR HISTORY
      Dim TabIdx, TpIdx, QtyIdx, CompIdx, GrpIdx, ExpIdx As Integer
      Dim InitDate, LastDate As Date
      Dim QLimit As Double
      Dim FullName As String
      Dim OK As Boolean
   End Structure

   <Serializable>
   Public Structure TypeHDB   'DATABASES WITH HISTORY
      Dim FullName As String
      Dim Ole As OleDbConnection
      Dim Dst As DataSet
      Dim Sql As String
      Dim Present As Boolean
      Dim Open As Boolean
      Dim Accessible As Boolean
      Dim Server As TypeSRC
      Dim TaskIdx As Integer
   End Structure

   <Serializable>
   Public Structure TypeFDB
      Dim FullName As String
      Dim Checked As Boolean
   End Structure

   <Serializable>
   Public Structure TypeDHCR   'DATE, HOUR, COUNTER, REMARK
      Dim DT() As String         'DAY OF THE YEAR (SEE GetDayHour(15,199...))
      Dim TM() As DateTime       'DATE WITH TIME (SEE GetAppDateTime)
      Dim RM() As String         'REMARK (NODE NAME)
   End Structure

#End Region

End Module
End Namespace
