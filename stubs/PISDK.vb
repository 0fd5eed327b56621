' Stand-in for the PI SDK (PISDK, PISDKCommon): no PI server can be had here. A server opens on the historian data file
' named after it (stubs/Servers.vb); its points give recorded values, the archive value at or before a time, and take
' writes and removals.
Imports StandIns

Namespace PISDK
    Public Enum BoundaryTypeConstants
        btInside = 0
    End Enum
    Public Enum FilteredViewConstants
        fvShowFilteredState = 1
    End Enum
    Public Enum RetrievalTypeConstants
        rtAtOrBefore = 1
    End Enum
    Public Enum DataMergeConstants
        dmReplaceDuplicates = 2
    End Enum
    Public Enum DataRemovalConstants
        drRemoveAll = 1
    End Enum

    Public Class PISDK
        Public Function Servers(Name As String) As Server
            Return New Server(Name)
        End Function
    End Class

    Public Interface IPICalculation
    End Interface

    Public Class Server
        Implements IPICalculation
        Private ReadOnly mName As String
        Private mData As ServerStandIn.HistData
        Friend Sub New(name As String)
            mName = name
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property
        ''' <summary>
        ''' ConnectionString is ignored in this stub and only the server's name picks the data,
        ''' whereas the PI SDK reads login details such as UID and PWD from it.
        ''' </summary>
        Public Sub Open(Optional ConnectionString As String = "")
            mData = ServerStandIn.ReadHistorian(mName)
            If mData Is Nothing Then Throw New Runtime.InteropServices.COMException("[-10722] PINET: Timeout on PI RPC or System Call (server " & mName & ")")
        End Sub
        Public ReadOnly Property Connected As Boolean
            Get
                Return mData IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property PIPoints As PIPoints
            Get
                If mData Is Nothing Then Throw New Runtime.InteropServices.COMException("Not connected")
                Return New PIPoints(mData)
            End Get
        End Property
    End Class

    Public Class PIPoints
        Implements IEnumerable
        Private ReadOnly mData As ServerStandIn.HistData
        Friend Sub New(d As ServerStandIn.HistData)
            mData = d
        End Sub
        Public Function Item(Name As String) As PIPoint
            If Not mData.Has(Name) Then Throw New Runtime.InteropServices.COMException("[-5] Tag not found: " & Name)
            Return New PIPoint(mData, Name)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim l As New List(Of PIPoint)
            For Each k In mData.Samples.Keys
                l.Add(New PIPoint(mData, k))
            Next
            Return l.GetEnumerator()
        End Function
    End Class

    Public Class PIPoint
        Public ReadOnly Name As String
        Private ReadOnly mData As ServerStandIn.HistData
        Friend Sub New(d As ServerStandIn.HistData, tag As String)
            mData = d : Name = tag
        End Sub
        Public ReadOnly Property Data As PIData
            Get
                Return New PIData(mData, Name)
            End Get
        End Property
    End Class

    Public Interface IPIData2
        Function RecordedValues(StartTime As Object, EndTime As Object, BoundaryType As BoundaryTypeConstants,
                                FilterExp As String, ShowFiltered As FilteredViewConstants) As PIValues
        Function ArcValue(TimeStamp As Object, Mode As RetrievalTypeConstants, Optional AsyncStatus As Object = Nothing) As PIValue
    End Interface

    Public Class PIData
        Implements IPIData2
        Private ReadOnly mData As ServerStandIn.HistData
        Private ReadOnly mTag As String
        Friend Sub New(d As ServerStandIn.HistData, tag As String)
            mData = d : mTag = tag
        End Sub

        ''' <summary>
        ''' BoundaryType, FilterExp and ShowFiltered are ignored, so every sample inside the range
        ''' comes back, whereas the PI SDK applies the filter expression and the boundary type.
        ''' </summary>
        Public Function RecordedValues(StartTime As Object, EndTime As Object, BoundaryType As BoundaryTypeConstants,
                                       FilterExp As String, ShowFiltered As FilteredViewConstants) As PIValues Implements IPIData2.RecordedValues
            Dim v As New PIValues
            For Each s In mData.Recorded(mTag, CDate(StartTime), CDate(EndTime))
                v.Add(New PIValue(s.Value, s.Time))
            Next
            Return v
        End Function

        ''' <summary>
        ''' Mode is ignored, so every call acts as rtAtOrBefore, whereas the PI SDK also retrieves
        ''' interpolated, after and other modes.
        ''' </summary>
        Public Function ArcValue(TimeStamp As Object, Mode As RetrievalTypeConstants, Optional AsyncStatus As Object = Nothing) As PIValue Implements IPIData2.ArcValue
            Dim s = mData.AtOrBefore(mTag, CDate(TimeStamp))
            If s Is Nothing Then Return New PIValue("No Data", CDate(TimeStamp))
            Return New PIValue(s.Value, s.Time)
        End Function

        ''' <summary>
        ''' MergeType is ignored and a value already at that time is always replaced, and Val turns
        ''' text that is not a number into 0.
        ''' </summary>
        Public Sub UpdateValue(NewValue As Object, TimeStamp As Object, MergeType As DataMergeConstants, Optional AsyncStatus As Object = Nothing)
            mData.Put(mTag, CDate(TimeStamp), Val(CStr(NewValue)))
        End Sub

        Public Sub RemoveValues(StartTime As Object, EndTime As Object, RemovalType As DataRemovalConstants, Optional AsyncStatus As Object = Nothing)
            mData.Remove(mTag, CDate(StartTime), CDate(EndTime))
        End Sub
    End Class

    Public Class PITime
        Public ReadOnly LocalDate As Date
        Friend Sub New(t As Date)
            LocalDate = t
        End Sub
    End Class

    Public Class PIValue
        Public ReadOnly Value As Object
        Public ReadOnly TimeStamp As PITime
        Friend Sub New(v As Object, t As Date)
            Value = v : TimeStamp = New PITime(t)
        End Sub
    End Class

    Public Class PIValues
        Inherits List(Of PIValue)
    End Class
End Namespace

Namespace PISDKCommon
    Public Class PIAsynchStatus
    End Class
End Namespace
