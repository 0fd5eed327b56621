' Stand-in for the OPC HDA automation wrapper (GBHDAAutomation): no OPC HDA server can be had here. Connect(ProgID, node)
' finds the historian data file named after the ProgID (stubs/Servers.vb); items, processed reads (time average and the
' other aggregates), attributes (data type, description, engineering units), browsing and writes work on that data.
Imports StandIns

Namespace GBHDAAutomation
    ''' <summary>
    ''' Imitates an OPC HDA automation client over historian data loaded for each ProgID. Connect
    ''' loads the data and OPCHDAItems hands out server handles. The Sync read, write and delete
    ''' methods look items up by those handles and work on the loaded data, with 1-based arrays.
    ''' </summary>
    Public Interface IOPCHDAAutoServer
        Sub Connect(ProgID As String, Optional Node As Object = Nothing)
        Function GetOPCHDAServers(Optional Node As Object = Nothing) As Object
    End Interface

    <Serializable>
    Public Class OPCHDAServer
        Implements IOPCHDAAutoServer
        Friend Data As ServerStandIn.HistData
        Private mName As String = ""
        Private mItems As OPCHDAItems

        Public Sub Connect(ProgID As String, Optional Node As Object = Nothing) Implements IOPCHDAAutoServer.Connect
            Data = ServerStandIn.ReadHistorian(ProgID)
            If Data Is Nothing Then Throw New Runtime.InteropServices.COMException("OPC HDA server '" & ProgID & "' not found")
            mName = ProgID
            mItems = New OPCHDAItems(Me)
        End Sub

        ''' <summary>
        ''' Lists the data file names found in the data folder and ignores Node, where the real call
        ''' lists the OPC HDA servers registered on that node.
        ''' </summary>
        Public Function GetOPCHDAServers(Optional Node As Object = Nothing) As Object Implements IOPCHDAAutoServer.GetOPCHDAServers
            Dim names As New List(Of String) From {""}
            If IO.Directory.Exists(ServerStandIn.DataFolder) Then
                For Each f In IO.Directory.GetFiles(ServerStandIn.DataFolder, "*.CSV")
                    names.Add(IO.Path.GetFileNameWithoutExtension(f))
                Next
            End If
            Return names.ToArray()
        End Function

        Public ReadOnly Property ServerName As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property OPCHDAItems As OPCHDAItems
            Get
                Return mItems
            End Get
        End Property

        Public Sub Disconnect()
            Data = Nothing : mName = "" : mItems = Nothing
        End Sub

        ''' <summary>
        ''' Every argument is ignored here, so no filter narrows the browse as it would on a real
        ''' server.
        ''' </summary>
        Public Function CreateBrowser(BrowseType As Integer, Optional Attributes As Object = Nothing, Optional Operators As Object = Nothing,
                                      Optional Values As Object = Nothing, Optional Errors As Object = Nothing) As OPCHDABrowser
            Return New OPCHDABrowser(Me)
        End Function

        ''' <summary>The aggregates this server computes (1-based arrays).</summary>
        Public Sub GetAggregates(ByRef Count As Integer, ByRef AggregateIDs As Array, ByRef Names As Array, ByRef Descriptions As Array)
            Dim ids() As Integer = {0, 3, 4, 5, 8, 10, 11, 12}
            Dim nm() As String = {"", "Average", "TimeAverage", "Count", "Minimum", "Maximum", "Start", "End"}
            Count = ids.Length - 1
            AggregateIDs = ids : Names = nm : Descriptions = nm
        End Sub
    End Class

    ''' <summary>The tags of the server as one branch-less level of leaves.</summary>
    Public Class OPCHDABrowser
        Private ReadOnly mSrv As OPCHDAServer
        Friend Sub New(srv As OPCHDAServer)
            mSrv = srv
        End Sub
        Public ReadOnly Property CurrentPosition As String
            Get
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' MoveToRoot, MoveTo and MoveDown do nothing here and CurrentPosition is always empty,
        ''' because this stub has no branch hierarchy to move through.
        ''' </summary>
        Public Sub MoveToRoot()
        End Sub
        Public Sub MoveTo(Position As String)
        End Sub
        Public Sub MoveDown(Branch As String)
        End Sub
        ''' <summary>Names of the branches and leaves as the automation server gives them: arrays that start at 1.</summary>
        Public ReadOnly Property OPCHDABranches As Object
            Get
                Return Array.CreateInstance(GetType(Object), {0}, {1})
            End Get
        End Property
        Public ReadOnly Property OPCHDALeaves As Object
            Get
                Dim l As Array = Array.CreateInstance(GetType(Object), {mSrv.Data.Samples.Count}, {1})
                Dim i As Integer = 1
                For Each k In mSrv.Data.Samples.Keys
                    l.SetValue(k, i) : i += 1
                Next
                Return l
            End Get
        End Property
        Public Function GetItemID(Leaf As String) As String
            Return Leaf
        End Function
    End Class

    Public Class OPCHDAValue
        Public DataValue As Object
        Public Quality As Integer
        Public TimeStamp As Date
    End Class

    Public Class OPCHDAHistory
        Private ReadOnly mValues As New List(Of OPCHDAValue)
        Friend Sub Add(v As Object, t As Date, Optional q As Integer = 192)
            mValues.Add(New OPCHDAValue With {.DataValue = v, .TimeStamp = t, .Quality = q})
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return mValues.Count
            End Get
        End Property
        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(i As Integer) As OPCHDAValue
            Get
                Return mValues(i - 1)
            End Get
        End Property
    End Class

    <Serializable>
    Public Class OPCHDAItem
        Public ItemID As String
        Public ClientHandle As Integer
        Public ServerHandle As Integer
    End Class

    <Serializable>
    Public Class OPCHDAItems
        Private ReadOnly mSrv As OPCHDAServer
        Private ReadOnly mItems As New List(Of OPCHDAItem)
        Private mNextHandle As Integer = 1
        Friend Sub New(srv As OPCHDAServer)
            mSrv = srv
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property
        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(i As Integer) As OPCHDAItem
            Get
                Return mItems(i - 1)
            End Get
        End Property

        Public Function AddItem(ItemID As String, ClientHandle As Integer) As OPCHDAItem
            If Not mSrv.Data.Has(ItemID) Then Throw New Runtime.InteropServices.COMException("OPC_E_UNKNOWNITEMID")
            Dim it As New OPCHDAItem With {.ItemID = ItemID, .ClientHandle = ClientHandle, .ServerHandle = mNextHandle}
            mNextHandle += 1
            mItems.Add(it)
            Return it
        End Function

        Public Sub RemoveAll()
            mItems.Clear()
        End Sub

        Private Function ByHandle(h As Object) As OPCHDAItem
            Return mItems.Find(Function(x) x.ServerHandle = CInt(h))
        End Function

        Private Shared Function ToTime(t As Object) As Date
            If TypeOf t Is Date Then Return CDate(t)
            Dim s As String = CStr(t).Trim().ToUpperInvariant()
            ' Relative times: NOW, NOW-1D, -1Y ...
            Dim base As Date = Date.Now
            ' Only NOW is read as a base, and a bare offset counts from the current time. The OPC
            ' HDA relative time format also has bases such as DAY or MONTH and the MO offset, and
            ' this code does not read them as that format means them.
            If s.StartsWith("NOW") Then s = s.Substring(3)
            If s = "" Then Return base
            Dim n As Integer = CInt(Val(s.Substring(0, s.Length - 1)))
            Select Case s.Substring(s.Length - 1)
                Case "S" : Return base.AddSeconds(n)
                Case "M" : Return base.AddMinutes(n)
                Case "H" : Return base.AddHours(n)
                Case "D" : Return base.AddDays(n)
                Case "W" : Return base.AddDays(7 * n)
                Case "Y" : Return base.AddYears(n)
            End Select
            Return CDate(t)
        End Function

        Private Function Aggregate(tag As String, t1 As Date, t2 As Date, agr As Integer) As Object
            Dim d = mSrv.Data
            Dim raw = d.Recorded(tag, t1, t2)
            Select Case agr
                Case 4 : Return d.TimeAverage(tag, t1, t2)
                Case 3 : If raw.Count = 0 Then Return Nothing Else Return raw.Average(Function(x) x.Value)
                Case 5 : Return raw.Count
                Case 8 : If raw.Count = 0 Then Return Nothing Else Return raw.Min(Function(x) x.Value)
                Case 10 : If raw.Count = 0 Then Return Nothing Else Return raw.Max(Function(x) x.Value)
                Case 11 : If raw.Count = 0 Then Return Nothing Else Return raw.First().Value
                Case 12 : If raw.Count = 0 Then Return Nothing Else Return raw.Last().Value
                Case 2 : Dim a = d.TimeAverage(tag, t1, t2) : If a Is Nothing Then Return Nothing Else Return a.Value * (t2 - t1).TotalSeconds
                Case Else : Throw New Runtime.InteropServices.COMException("OPC_E_NOT_AVAIL")
            End Select
        End Function

        ''' <summary>One value per resample interval between start and end, for each item (arrays 1-based).</summary>
        Public Sub SyncReadProcessed(StartTime As Object, EndTime As Object, ResampleInterval As Date, NumItems As Integer,
                                     ServerHandles As Array, Aggregates As Array, ByRef ItemValues As Array, ByRef Errors As Array)
            Dim t1 As Date = ToTime(StartTime), t2 As Date = ToTime(EndTime)
            Dim stp As Double = ResampleInterval.ToOADate() * 86400
            If stp <= 0 Then stp = (t2 - t1).TotalSeconds
            Dim vals(NumItems) As Object, errs(NumItems) As Integer
            For i As Integer = 1 To NumItems
                Dim it = ByHandle(ServerHandles.GetValue(i))
                Dim h As New OPCHDAHistory
                If it Is Nothing Then errs(i) = 1 : vals(i) = h : Continue For
                Dim ta As Date = t1
                Do While ta < t2
                    Dim tb As Date = ta.AddSeconds(stp)
                    If tb > t2 Then tb = t2
                    Dim v = Aggregate(it.ItemID, ta, tb, CInt(Aggregates.GetValue(i)))
                    h.Add(v, ta, If(v Is Nothing, 0, 192))
                    ta = tb
                Loop
                vals(i) = h
            Next
            ItemValues = vals : Errors = errs
        End Sub

        ''' <summary>
        ''' Bounds is ignored here, so no bounding values before or after the range are added, as an
        ''' OPC HDA server adds them when Bounds is true.
        ''' </summary>
        Public Sub SyncReadRaw(StartTime As Object, EndTime As Object, NumValues As Integer, Bounds As Boolean, NumItems As Integer,
                               ServerHandles As Array, ByRef ItemValues As Array, ByRef Errors As Array)
            Dim t1 As Date = ToTime(StartTime), t2 As Date = ToTime(EndTime)
            Dim vals(NumItems) As Object, errs(NumItems) As Integer
            For i As Integer = 1 To NumItems
                Dim it = ByHandle(ServerHandles.GetValue(i))
                Dim h As New OPCHDAHistory
                If it IsNot Nothing Then
                    For Each s In mSrv.Data.Recorded(it.ItemID, t1, t2)
                        If NumValues > 0 AndAlso h.Count >= NumValues Then Exit For
                        h.Add(s.Value, s.Time)
                    Next
                Else
                    errs(i) = 1
                End If
                vals(i) = h
            Next
            ItemValues = vals : Errors = errs
        End Sub

        ''' <summary>The value in effect at each of the time stamps (1-based), for each item.</summary>
        Public Sub SyncReadAtTime(NumTimeStamps As Integer, TimeStamps As Object, NumItems As Integer, ServerHandles As Array,
                                  ByRef ItemValues As Object, ByRef Errors As Object)
            Dim vals(NumItems) As Object, errs(NumItems) As Integer
            Dim stamps As Array = CType(TimeStamps, Array)
            For i As Integer = 1 To NumItems
                Dim it = ByHandle(ServerHandles.GetValue(i))
                Dim h As New OPCHDAHistory
                If it Is Nothing Then errs(i) = 1 : vals(i) = h : Continue For
                For k As Integer = 1 To NumTimeStamps
                    Dim t As Date = ToTime(stamps.GetValue(k))
                    Dim s = mSrv.Data.AtOrBefore(it.ItemID, t)
                    h.Add(If(s Is Nothing, Nothing, CObj(s.Value)), t, If(s Is Nothing, 0, 192))
                Next k
                vals(i) = h
            Next i
            ItemValues = vals : Errors = errs
        End Sub

        ''' <summary>Attributes of one item: 1 data type, 2 description, 3 engineering units (arrays 1-based).</summary>
        Public Sub SyncReadAttribute(StartTime As Object, EndTime As Object, ServerHandle As Integer, NumAttributes As Integer,
                                     AttributeIDs As Array, ByRef AttributeValues As Array, ByRef Errors As Array)
            Dim it = ByHandle(ServerHandle)
            Dim vals(NumAttributes) As Object, errs(NumAttributes) As Integer
            For i As Integer = 1 To NumAttributes
                Dim h As New OPCHDAHistory, v As String = ""
                Select Case CInt(AttributeIDs.GetValue(i))
                    Case 1 : v = "R8"
                    Case 2 : mSrv.Data.Descriptions.TryGetValue(it.ItemID, v)
                    Case 3 : mSrv.Data.Units.TryGetValue(it.ItemID, v)
                    Case Else : errs(i) = 1
                End Select
                h.Add(If(v, ""), Date.Now)
                vals(i) = h
            Next
            AttributeValues = vals : Errors = errs
        End Sub

        ''' <summary>
        ''' The Qualities passed to the three write methods never reach this method, so written
        ''' values carry no quality. SyncInsert, SyncReplace and SyncInsertReplace all write the
        ''' same way here, while in OPC HDA Insert fails where a value already exists and Replace
        ''' fails where none exists.
        ''' </summary>
        Private Sub Write(NumItems As Integer, ServerHandles As Array, TimeStamps As Array, DataValues As Array, ByRef Errors As Array)
            Dim errs(NumItems) As Integer
            For i As Integer = 1 To NumItems
                Dim it = ByHandle(ServerHandles.GetValue(i))
                If it Is Nothing Then errs(i) = 1 : Continue For
                mSrv.Data.Put(it.ItemID, CDate(TimeStamps.GetValue(i)), Val(CStr(DataValues.GetValue(i))))
            Next
            Errors = errs
        End Sub

        Public Sub SyncInsertReplace(NumItems As Integer, ServerHandles As Array, TimeStamps As Array, DataValues As Array, Qualities As Array, ByRef Errors As Array)
            Write(NumItems, ServerHandles, TimeStamps, DataValues, Errors)
        End Sub
        Public Sub SyncInsert(NumItems As Integer, ServerHandles As Array, TimeStamps As Array, DataValues As Array, Qualities As Array, ByRef Errors As Array)
            Write(NumItems, ServerHandles, TimeStamps, DataValues, Errors)
        End Sub
        Public Sub SyncReplace(NumItems As Integer, ServerHandles As Array, TimeStamps As Array, DataValues As Array, Qualities As Array, ByRef Errors As Array)
            Write(NumItems, ServerHandles, TimeStamps, DataValues, Errors)
        End Sub

        Public Sub SyncDeleteRaw(StartTime As Object, EndTime As Object, NumItems As Integer, ServerHandles As Array, ByRef Errors As Array)
            Dim errs(NumItems) As Integer
            For i As Integer = 1 To NumItems
                Dim it = ByHandle(ServerHandles.GetValue(i))
                If it Is Nothing Then errs(i) = 1 Else mSrv.Data.Remove(it.ItemID, ToTime(StartTime), ToTime(EndTime))
            Next
            Errors = errs
        End Sub

        Public Sub SyncDeleteAtTime(NumItems As Integer, ServerHandles As Array, TimeStamps As Array, ByRef Errors As Array)
            Dim errs(NumItems) As Integer
            For i As Integer = 1 To NumItems
                Dim it = ByHandle(ServerHandles.GetValue(i))
                Dim t As Date = CDate(TimeStamps.GetValue(i))
                If it Is Nothing Then errs(i) = 1 Else mSrv.Data.Remove(it.ItemID, t, t)
            Next
            Errors = errs
        End Sub
    End Class
End Namespace
