' Stand-in for the Honeywell PHD automation object (ProgID "VisualPHD.Data", reached late-bound): no PHD server can be had
' here. HostName names the historian data file (stubs/Servers.vb) and fills Tags with the host's tags; Fetch reduces the samples of each tag to one value per
' reduction period (average, first, last, minimum, maximum) placed before, around or after each time from StartTime to
' EndTime; Modify and Remove write to the data.
Imports System.Runtime.InteropServices
Imports StandIns

Namespace VisualPHD
    <ProgId("VisualPHD.Data"), ComVisible(True), Serializable>
    Public Class Data
        Friend Hist As ServerStandIn.HistData
        Private mHost As String = ""
        Public UseRemoteAPI As Boolean
        Public SampleFrequency As Long = 60
        Public SampleMethod As String = ""
        Public ReductionFrequency As Long = 60
        Public ReductionOffset As String = "BEFORE"
        Public UseSampleFrequency As Boolean = True
        Public MinimumConfidence As Integer
        Public StartTime As Date
        Public EndTime As Date
        Public ReadOnly Tags As PHDTags

        Public Sub New()
            Tags = New PHDTags(Me)
        End Sub

        Public Property HostName As String
            Get
                Return mHost
            End Get
            Set(value As String)
                Hist = ServerStandIn.ReadHistorian(value)
                If Hist Is Nothing Then Throw New COMException("PHD host '" & value & "' not reachable")
                mHost = value
                ' On connecting, the tag collection holds the tags of the host.
                Tags.RemoveAll()
                For Each t In Hist.Samples.Keys
                    Tags.Add(t)
                Next
            End Set
        End Property

        ''' <summary>
        ''' User and Password are not checked in this stub, so any login on a host whose data file
        ''' exists succeeds, whereas a PHD server authenticates the login.
        ''' </summary>
        Public Sub Login(User As String, Password As String)
            If Hist Is Nothing Then Throw New COMException("No host")
        End Sub
        Public Sub Logout()
        End Sub
        Public Sub RemoveAll()
            Tags.RemoveAll()
        End Sub
        Public Sub Clear()
            Tags.RemoveAll()
        End Sub

        Public Sub Fetch()
            If Hist Is Nothing Then Throw New COMException("No host")
            For Each t In Tags.All
                t.Reduce(Me)
            Next
        End Sub
    End Class

    <Serializable>
    Public Class PHDTags
        Private ReadOnly mOwner As Data
        Friend ReadOnly All As New List(Of PHDTag)
        Friend Sub New(owner As Data)
            mOwner = owner
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return All.Count
            End Get
        End Property
        ''' <summary>By name, or by 1-based position.</summary>
        Default Public ReadOnly Property Item(key As Object) As PHDTag
            Get
                If TypeOf key Is String Then Return All.Find(Function(x) String.Equals(x.TagName, CStr(key), StringComparison.OrdinalIgnoreCase))
                Return All(CInt(key) - 1)
            End Get
        End Property
        Public Function Add(TagName As String) As PHDTag
            Dim t As New PHDTag(mOwner, TagName)
            All.Add(t)
            Return t
        End Function
        Public Sub RemoveAll()
            All.Clear()
        End Sub
    End Class

    <Serializable>
    Public Class PHDTag
        Private ReadOnly mOwner As Data
        Public ReadOnly TagName As String
        Public NullValue As Object = Nothing
        Public ReductionType As String = "Average"
        Private mValues As Object() = {}, mTimes As Object() = {}, mStatus As Object() = {}

        Friend Sub New(owner As Data, name As String)
            mOwner = owner : TagName = name
        End Sub

        Public ReadOnly Property Units As String
            Get
                Dim u As String = ""
                If mOwner.Hist IsNot Nothing Then mOwner.Hist.Units.TryGetValue(TagName, u)
                Return If(u, "")
            End Get
        End Property

        ''' <summary>The check of the tag on the host: 0 for a tag the host knows, -1 for one it does not.</summary>
        Public ReadOnly Property CheckError As Object
            Get
                If mOwner.Hist IsNot Nothing AndAlso mOwner.Hist.Has(TagName) Then Return 0
                Return -1
            End Get
        End Property

        Friend Sub Reduce(d As Data)
            Dim vals As New List(Of Object), times As New List(Of Object), stat As New List(Of Object)
            Dim f As Double = If(d.ReductionFrequency > 0, d.ReductionFrequency, 60)
            Dim t As Date = d.StartTime
            Do
                Dim t1 As Date, t2 As Date
                Select Case UCase(d.ReductionOffset)
                    Case "AFTER" : t1 = t : t2 = t.AddSeconds(f)
                    Case "AROUND" : t1 = t.AddSeconds(-f / 2) : t2 = t.AddSeconds(f / 2)
                    Case Else : t1 = t.AddSeconds(-f) : t2 = t
                End Select
                Dim v As Object = Nothing
                If d.Hist.Has(TagName) Then
                    Dim raw = d.Hist.Recorded(TagName, t1, t2)
                    Select Case LCase(ReductionType)
                        Case "first" : If raw.Count > 0 Then v = raw.First().Value
                        Case "last" : If raw.Count > 0 Then v = raw.Last().Value
                        Case "minimum", "min" : If raw.Count > 0 Then v = raw.Min(Function(x) x.Value)
                        Case "maximum", "max" : If raw.Count > 0 Then v = raw.Max(Function(x) x.Value)
                        Case Else
                            Dim a = d.Hist.TimeAverage(TagName, t1, t2)
                            If a.HasValue Then v = a.Value
                    End Select
                End If
                ' Confidences are fixed in this stub at 100 where a value was found and -1 where
                ' none was, whereas PHD returns the confidence stored with each value.
                vals.Add(If(v, NullValue)) : times.Add(t) : stat.Add(If(v Is Nothing, -1, 100))
                t = t.AddSeconds(f)
            Loop While t <= d.EndTime
            mValues = vals.ToArray() : mTimes = times.ToArray() : mStatus = stat.ToArray()
        End Sub

        Public Sub UnpackData(ByRef Values As Object(), ByRef Times As Object(), ByRef Confidences As Object())
            Values = mValues : Times = mTimes : Confidences = mStatus
        End Sub

        ''' <summary>
        ''' Confidence is dropped and Value must convert to a Double in this stub, whereas PHD
        ''' stores the confidence along with the value.
        ''' </summary>
        Public Sub Modify(Value As Object, TimeStamp As Date, Confidence As Integer)
            mOwner.Hist.Put(TagName, TimeStamp, CDbl(Value))
        End Sub

        Public Sub Remove(TimeStamp As Date)
            mOwner.Hist.Remove(TagName, TimeStamp, TimeStamp)
        End Sub
    End Class
End Namespace
