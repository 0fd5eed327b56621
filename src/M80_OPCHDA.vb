' Wraps an OPC Historical Data Access automation server for the rest of the program. It connects
' to servers, lists servers and item IDs, reads raw, processed and attribute history, and writes,
' replaces and deletes values; it also has time, machine-name and Excel workbook helpers. The
' module-wide OPC variable holds the current server object, and ConnectOPCHDA,
' GetAllOPCHDAServers, SaveOPCVal and ListOPCServerTags each reassign it. The read, write and
' delete routines act on every item currently in the server's OPCHDAItems collection, so the
' caller fills that collection first. SaveOPCVal shows the order: ReleaseHDAItemHandle, then
' GetHDAItem, then InsertReplaceHDA or DeleteHDARaw. Item and error arrays exchanged with the
' server are filled from index 1.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Module M80_OPCHDA
	''' <summary>
	''' Bundles the server object with its name, node and handle values; SaveOPCVal stores the
	''' client and server handles of the item it adds here.
	''' </summary>
	Structure TypeOPC
		Dim HDAServer As GBHDAAutomation.OPCHDAServer
		Dim ServerName As String
		Dim NodeName As String
		Dim ServerHandle As Integer
		Dim ItemHandle As Integer
	End Structure
	''' <summary>
	''' Single shared instance; because several routines reassign OPC.HDAServer, DisconnectOPCHDA
	''' acts on whichever server was stored last.
	''' </summary>
	Public OPC As TypeOPC

	' OPC HISTORICAL AGGREGATES
	Public Const OPCHDA_NOAGGREGATE As Integer = 0
	''' <summary>
	''' These IDs are sent unchanged as the per-item aggregate in ReadHDAProcessedItemValues;
	''' RetrieveOPCValue uses OPCHDA_TIMEAVERAGE, and HDAAggregates lists the IDs a given server
	''' reports.
	''' </summary>
	Public Const OPCHDA_INTERPOLATIVE As Integer = 1

	Public Const OPCHDA_TOTAL As Integer = 2
	Public Const OPCHDA_AVERAGE As Integer = 3
	Public Const OPCHDA_TIMEAVERAGE As Integer = 4
	Public Const OPCHDA_COUNT As Integer = 5
	Public Const OPCHDA_STDEV As Integer = 6
	Public Const OPCHDA_MINIMUMACTUALTIME As Integer = 7
	Public Const OPCHDA_MINIMUM As Integer = 8
	Public Const OPCHDA_MAXIMUMACTUALTIME As Integer = 9
	Public Const OPCHDA_MAXIMUM As Integer = 10
	Public Const OPCHDA_START As Integer = 11
	Public Const OPCHDA_END As Integer = 12
	Public Const OPCHDA_DELTA As Integer = 13
	Public Const OPCHDA_REGSLOPE As Integer = 14
	Public Const OPCHDA_REGCONST As Integer = 15
	Public Const OPCHDA_REGDEV As Integer = 16
	Public Const OPCHDA_VARIANCE As Integer = 17
	Public Const OPCHDA_RANGE As Integer = 18
	Public Const OPCHDA_DURATIONGOOD As Integer = 19
	Public Const OPCHDA_DURATIONBAD As Integer = 20
	Public Const OPCHDA_PERCENTGOOD As Integer = 21
	Public Const OPCHDA_PERCENTBAD As Integer = 22
	Public Const OPCHDA_WORSTQUALITY As Integer = 23
	Public Const OPCHDA_ANNOTATIONS As Integer = 24

	'----------------------------------------------------------------------------------------
	' ROUTINE:	    ConnectOPCHDA
	'
	' DESCRIPTION:	Connect to the OPC HISTORICAL DATA ACCESS Server
	'
	' PARAMETERS:	ProgID (I) -
	'               Node (I) -
	'----------------------------------------------------------------------------------------
	Public Function ConnectOPCHDA(ProdID As String, Node As String) As Integer

		Dim strMsg As String = ""
		' Starts at -1 and becomes 1 only when Connect returns and the server then reports a
		' non-empty ServerName; an exception shows a critical message box titled with the ProgID
		' and leaves -1. The new object is stored in OPC.HDAServer before connecting, so it
		' replaces the previous one even when the connection fails.
		ConnectOPCHDA = -1  'failure

		Try
			OPC.HDAServer = New GBHDAAutomation.OPCHDAServer

			' An empty node passes Missing.Value, so the optional node argument is left out of the
			' COM call instead of being sent as an empty string.
			If Node = "" Then
				DirectCast(OPC.HDAServer, GBHDAAutomation.IOPCHDAAutoServer).Connect(ProdID, System.Reflection.Missing.Value)
			Else
				DirectCast(OPC.HDAServer, GBHDAAutomation.IOPCHDAAutoServer).Connect(ProdID, Node)

			End If

			' Verify the connection has succeeded by checking the Server Name
			If OPC.HDAServer.ServerName <> "" Then     'success
				ConnectOPCHDA = 1
			End If
		Catch ex As Exception
			strMsg = ex.Message
			' The connection failed
			MsgBox("OPC HDA Server: Connection failed !", vbCritical, ProdID)
		End Try
	End Function
	'----------------------------------------------------------------------------------------
	' ROUTINE:	    DisconnectOPCHDA
	'
	' DESCRIPTION:	Disconnect from the OPC HDA Server
	'----------------------------------------------------------------------------------------
	Public Sub DisconnectOPCHDA(ByRef ServerHandle As Integer)

		' Disconnect the Automation object
		OPC.HDAServer.Disconnect()
		' The ByRef handle is only reset to -1 for the caller; the Disconnect above targets
		' OPC.HDAServer, not a server looked up from the handle. Disconnect runs before
		' CloseObject so the call is made while OPC.HDAServer still refers to the server.
		ServerHandle = -1
		CloseObject(OPC.HDAServer)

	End Sub
	'----------------------------------------------------------------------------------------
	' ROUTINE:	    GetAllOPCHDAServers
	'
	' DESCRIPTION:	Retreives a list of OPC Servers
	'
	' PARAMETERS:	MachineName (I) -
	'----------------------------------------------------------------------------------------
	Private Function GetAllOPCHDAServers(ByVal NodeName As String)

		' Any error jumps straight to the label, which returns tempArray as it stands, so a failed
		' query returns Nothing instead of raising.
		On Error GoTo err_get_all_server_list

		Dim strServerList As String

		' Creates a fresh server object just to query the node's server list, and stores it in
		' OPC.HDAServer, replacing the current one.
		OPC.HDAServer = New GBHDAAutomation.OPCHDAServer

		Dim tempArray As Object = Nothing
		tempArray = DirectCast(OPC.HDAServer, GBHDAAutomation.IOPCHDAAutoServer).GetOPCHDAServers(NodeName)
		strServerList = ""

err_get_all_server_list:

		Return tempArray

	End Function

	'----------------------------------------------------------------------------------------
	' ROUTINE:	    GetAllOPCHDAItemsOld
	'----------------------------------------------------------------------------------------
	Public Function GetAllOPCHDAItemsOld(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
							  ByRef NumItems As Integer)

		Dim i As Integer
		Dim n As Integer
		Dim tmpItemNameVect As Object = Nothing
		Dim tmpRootItemNameVect As Object = Nothing

		Dim HDAServerBrowser As GBHDAAutomation.OPCHDABrowser

		Dim objItemNames As Object = Nothing


		' Browses only two levels: the root leaves when the root has no branches, otherwise the
		' leaves one level under each root branch. Returns a vector of full item IDs indexed from
		' 1, or Nothing with NumItems 0 when nothing is found.
		GetAllOPCHDAItemsOld = Nothing
		NumItems = 0

		'Create HDA Browser and Populate the Root Branch List
		HDAServerBrowser = HDAServer.CreateBrowser(0,
			Missing.Value,
			Missing.Value,
			"*",
			Missing.Value)

		'Retreive a list of all Branches at this Level
		tmpRootItemNameVect = HDAServerBrowser.OPCHDABranches() ' THIS LIST CONTAIN A LIST OF ALL GROUP NAMES

		'Handle case where there are no Root Branches
		If UBound(tmpRootItemNameVect) < 1 Then
			'Retreive a list of all Leaves (Items) at this Level
			objItemNames = HDAServerBrowser.OPCHDALeaves() ' THIS LIST CONTAIN A LIST OF ALL ITEM NAMES

			' No root branches (upper bound below 1): each root leaf name is replaced in place by
			' its full item ID from GetItemID.
			For i = LBound(objItemNames) To UBound(objItemNames)
				objItemNames(i) = HDAServerBrowser.GetItemID(CStr(objItemNames(i)))
			Next

		Else
			' For each root branch the browser moves down, converts that branch's leaves to item
			' IDs, appends them, and returns to the root so the next MoveDown starts from the top
			' again.
			For i = 1 To UBound(tmpRootItemNameVect)

				'Move Down into the Branch
				HDAServerBrowser.MoveDown(CStr(tmpRootItemNameVect(i)))

				'Retreive a list of all Leaves (Items) at this Level
				tmpItemNameVect = HDAServerBrowser.OPCHDALeaves()
				If Not IsNothing(tmpItemNameVect) Then

					'Loop through and get Item ID for each returned Item
					For n = 1 To UBound(tmpItemNameVect)
						tmpItemNameVect(n) = HDAServerBrowser.GetItemID(CStr(tmpItemNameVect(n)))
					Next n

				End If

				If IsNothing(objItemNames) Then
					objItemNames = tmpItemNameVect
				ElseIf Not IsNothing(tmpItemNameVect) Then
					'increase the size of the array to accomodate the tags
					Dim nPrev As Integer = UBound(objItemNames)
					' Grows the vector by the new branch's count while keeping earlier IDs.
					' Example: existing upper bound 3 and 2 new IDs give upper bound 5, with the
					' new IDs written to slots 4 and 5.
					ReDim Preserve objItemNames(nPrev + UBound(tmpItemNameVect))
					For n = 1 To UBound(tmpItemNameVect)
						objItemNames(nPrev + n) = tmpItemNameVect(n)
					Next n
				End If

				'Return to the Root Level of the namespace hierarchy
				HDAServerBrowser.MoveToRoot()
			Next i

		End If

		' With 1-based vectors the upper bound equals the number of IDs collected.
		If Not IsNothing(objItemNames) Then NumItems = UBound(objItemNames)

		GetAllOPCHDAItemsOld = objItemNames

	End Function


	'----------------------------------------------------------------------------------------
	' ROUTINE:	    GetAllOPCHDAItems
	'----------------------------------------------------------------------------------------
	Public Function GetAllOPCHDAItems(ByVal HDAServer As GBHDAAutomation.OPCHDAServer, ByRef NumItems As Long) As Object

		Dim HDAServerBrowser As GBHDAAutomation.OPCHDABrowser
		Dim colLeaves As New Collection
		Dim varItem As Object
		Dim objItemNames As Object = Nothing
		Dim n As Long

		NumItems = 0
		'Create HDA Browser and Populate the Root Branch List
		HDAServerBrowser = HDAServer.CreateBrowser(0,
		Missing.Value,
		Missing.Value,
		"*",
		Missing.Value)

		' Resets the browser to the root so the recursive walk in GetLeaves starts from the top of
		' the namespace.
		HDAServerBrowser.MoveToRoot()

		' An empty start position makes GetLeaves begin at the root and then recurse through the
		' branches it finds there.
		Call GetLeaves(HDAServerBrowser, "", colLeaves)

		If colLeaves.Count > 0 Then
			NumItems = colLeaves.Count
			' Sizing to NumItems gives slots 0..NumItems; slot 0 stays empty so the 1-based
			' Collection indexes copy straight across. Example: 4 leaves give 5 slots with IDs in
			' 1..4.
			ReDim objItemNames(NumItems)

			For n = 1 To NumItems
				objItemNames(n) = colLeaves(n)
			Next
		End If
		' When no leaves are found the function returns Nothing and NumItems stays 0.
		GetAllOPCHDAItems = objItemNames

	End Function

	''' <summary>
	''' Recursive walk used by GetAllOPCHDAItems: moves the browser to position bn, adds the item ID
	''' of each leaf there to colLeaves, then calls itself for each branch name listed at that
	''' position. A position that cannot be reached adds nothing and recurses nowhere, because
	''' colBranches stays empty.
	''' </summary>
	Public Sub GetLeaves(ByRef HDAServerBrowser As GBHDAAutomation.OPCHDABrowser, ByVal bn As Object,
			ByRef colLeaves As Collection)


		Dim colBranches As Collection = New Collection
		Dim CurPos As String
		Dim varItem As Object
		Dim numLeaves As Long
		Dim numBranches As Long

		' Resume Next lets any failing browser call be skipped; the Err.Number test right after
		' MoveTo decides whether this position is read at all.
		On Error Resume Next

		' CurPos is the position before the move, so an empty value means the browser was at the
		' root when this call began.
		CurPos = HDAServerBrowser.CurrentPosition
		HDAServerBrowser.MoveTo(CStr(bn))

		If Err.Number = 0 Then

			numLeaves = UBound(HDAServerBrowser.OPCHDALeaves)

			For Each varItem In HDAServerBrowser.OPCHDALeaves
				' When the browser started at the root and the leaf list has upper bound 1, the
				' loop exits before adding anything, so that single root leaf is not collected.
				If CurPos = "" And numLeaves = 1 Then
					Exit For
				Else
					colLeaves.Add(HDAServerBrowser.GetItemID(CStr(varItem)))
				End If
			Next varItem

			numBranches = UBound(HDAServerBrowser.OPCHDABranches)

			For Each bn In HDAServerBrowser.OPCHDABranches
				colBranches.Add(bn)
			Next bn

			' When branches exist the browser also moves down into the first one; the recursive
			' calls below each begin with their own MoveTo.
			If numBranches > 0 Then
				bn = HDAServerBrowser.OPCHDABranches(1)
				HDAServerBrowser.MoveDown(CStr(bn))
			End If


		End If

		' Clearing the error state before recursing keeps a leftover error number from this level
		' away from the next call's Err.Number test.
		Err.Clear()

		On Error GoTo 0

		' Iterates the saved names in colBranches instead of the live browser list, since each
		' recursive call moves the browser elsewhere.
		For Each varItem In colBranches
			Call GetLeaves(HDAServerBrowser, varItem, colLeaves)
		Next

	End Sub

	'----------------------------------------------------------------------------------------
	' ROUTINE:	    ReleaseHDAItemHandle
	'
	' DESCRIPTION:	Clears the opchdaitems collection if the number of items is greater than 0
	'----------------------------------------------------------------------------------------
	Public Function ReleaseHDAItemHandle(ByRef HDAServer As GBHDAAutomation.OPCHDAServer) As Integer

		On Error GoTo err_release_handles_failed
		' Returns 0 when the collection was cleared or already empty, otherwise the error number
		' raised by Count or RemoveAll; the success path falls through the label with Err.Number
		' 0.
		ReleaseHDAItemHandle = 0

		If HDAServer.OPCHDAItems.Count > 0 Then
			HDAServer.OPCHDAItems.RemoveAll()
		End If

err_release_handles_failed:
		If Err.Number Then
			ReleaseHDAItemHandle = Err.Number
		End If
		Exit Function
	End Function

	Public Function GetHDAItem(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
			ByVal SomeItemID As String, ByVal ClientHandle As Integer,
			ByRef ItemHandle As Integer) As GBHDAAutomation.OPCHDAItem


		On Error GoTo err_hda_add_item_to_server

		' ItemHandle is preset to -1 so it stays -1 if AddItem fails; the error then jumps to the
		' end and the function returns Nothing.
		ItemHandle = -1
		GetHDAItem = HDAServer.OPCHDAItems.AddItem(SomeItemID, ClientHandle)
		' On success ItemHandle receives the ClientHandle read back from the new item.
		ItemHandle = GetHDAItem.ClientHandle

		Exit Function

err_hda_add_item_to_server:

	End Function


	Public Function QualityCheck(ByVal iQualCode As Integer) As String
		' Only bits 6 and 7 of the quality word (&HC0 = 192) are tested. Example: 216 And 192 =
		' 192 gives "Good"; 68 And 192 = 64 gives "Uncertain"; 128 falls to "Unknown"; 0 gives
		' "Bad".
		Select Case (iQualCode And &HC0)
			Case 192 'OPC_Quality_Good
				QualityCheck = "Good"
			Case 64  'OPC_Quality_Uncertain
				QualityCheck = "Uncertain"
			Case 0   'OPC_Quality_Bad
				QualityCheck = "Bad"
			Case Else
				QualityCheck = "Unknown"
		End Select
	End Function


	Public Function GetErrorCode(ByVal iErrorCode As Integer) As String
		' Keeps the low 12 bits (4095 = &HFFF), dropping the severity and facility bits of the
		' HRESULT. Example: &HC0040007 And 4095 = 7 gives "OPC_E_UNKNOWNITEMID"; 0 gives
		' "UNKNOWN".
		Select Case (iErrorCode And 4095)
			Case 1    'OPC_E_INVALIDHANDLE does not appear to be defined in OPC Constants
				GetErrorCode = "OPC_E_INVALIDHANDLE"
			Case 4    'OPC_E_BADTYPE
				GetErrorCode = "OPC_E_BADTYPE"
			Case 5    'OPC_E_PUBLIC
				GetErrorCode = "OPC_E_PUBLIC"
			Case 6    'OPC_E_BADRIGHTS
				GetErrorCode = "OPC_E_BADRIGHTS"
			Case 7    'OPC_E_UNKNOWNITEMID
				GetErrorCode = "OPC_E_UNKNOWNITEMID"
			Case 8    'OPC_E_INVALIDITEMID
				GetErrorCode = "OPC_E_INVALIDITEMID"
			Case 9    'OPC_E_INVALIDFILTER
				GetErrorCode = "OPC_E_INVALIDFILTER"
			Case 10   'OPC_E_UNKNOWNPATH
				GetErrorCode = "OPC_E_UNKNOWNPATH"
			Case 11   'OPC_E_RANGE
				GetErrorCode = "OPC_E_RANGE"
			Case 12   'OPC_E_DUPLICATENAME
				GetErrorCode = "OPC_E_DUPLICATENAME"
			Case 13   'OPC_S_UNSUPPORTEDRATE
				GetErrorCode = "OPC_S_UNSUPPORTEDRATE"
			Case 14   'OPC_S_CLAMP
				GetErrorCode = "OPC_S_CLAMP"
			Case 15   'OPC_S_INUSE
				GetErrorCode = "OPC_S_INUSE"
			Case 16   'OPC_E_INVALIDCONFIGFILE
				GetErrorCode = "OPC_E_INVALIDCONFIGFILE"
			Case 17   'OPC_E_NOTFOUND
				GetErrorCode = "OPC_E_NOTFOUND"
			Case 515  'OPC_E_INVALID_PID
				GetErrorCode = "OPC_E_INVALID_PID"
			Case Else
				GetErrorCode = "UNKNOWN"
		End Select
	End Function

	''' <summary>
	''' Reads one aggregate for every item in OPCHDAItems over StartTime..EndTime, with
	''' ResampleInterval as the interval length and the same Aggregate ID for each item. Results
	''' land in ItemValues and Errors at the item's position, 1..Count.
	''' </summary>
	Public Sub ReadHDAProcessedItemValues(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
						  ByVal StartTime As Object,
						  ByVal EndTime As Object,
						  ByVal ResampleInterval As Date,
						  ByVal Aggregate As Integer,
						  ByRef ItemValues() As GBHDAAutomation.OPCHDAHistory,
						  ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim HDAReadItems As GBHDAAutomation.OPCHDAItems
		Dim ServerHandles() As Integer
		Dim AggregateArr() As Integer
		Dim dwCount As Integer
		Dim ArrSize As Integer
		Dim Index As Integer
		Dim strMsg As String
		Dim tmpErrorsArr As Array
		Dim tmpItemValsArr As Array
		Dim arrSvrHdl As Array
		Dim arrAggregates As Array

		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare arrays to hold data to be returned
		ReDim ItemValues(dwCount)
		' Outputs are sized before the empty check, so with no items the caller still gets
		' one-slot arrays (index 0) alongside the beep.
		ReDim Errors(dwCount)

		If dwCount = 0 Then
			ErrBeep()
			Exit Sub
		End If

		' Server handles are taken in collection order, which fixes which result index belongs to
		' which item.
		ReDim ServerHandles(dwCount)
		ReDim AggregateArr(dwCount)

		'Fill ServerHandle and Aggregate arrays
		For Index = 1 To dwCount
			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			AggregateArr(Index) = Aggregate
		Next Index

		strMsg = ""

		HDAReadItems = HDAServer.OPCHDAItems
		' CreateInstance with length Count+1 and lower bound 0 gives indexes 0..Count, so the
		' 1-based data copies straight in and element 0 stays 0. Example: 3 items give a length-4
		' array using indexes 1..3.
		ArrSize = dwCount + 1
		arrSvrHdl = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		arrAggregates = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		For Index = 1 To dwCount
			arrSvrHdl(Index) = ServerHandles(Index)
			arrAggregates(Index) = AggregateArr(Index)
		Next Index

		Try
			'Read the Item values

			HDAReadItems.SyncReadProcessed(StartTime, EndTime, ResampleInterval, dwCount, arrSvrHdl, arrAggregates, tmpItemValsArr, tmpErrorsArr)

			For Index = 1 To dwCount

				Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)

				Try
					' A result that cannot be cast leaves that ItemValues slot Nothing while its
					' error code is already stored.
					ItemValues(Index) = CType(tmpItemValsArr.GetValue(Index), GBHDAAutomation.OPCHDAHistory)
				Catch ex As Exception
					strMsg = ex.Message
				End Try

			Next Index

		Catch ex As Exception
			' If the server call or reading the error array throws, the routine returns with the
			' remaining ItemValues slots Nothing and Errors slots 0.
			strMsg = ex.Message
			Exit Sub
		End Try

	End Sub

	''' <summary>
	''' Reads attribute histories for exactly one item, the single entry in OPCHDAItems;
	''' AttributeIDs are read from index 1 to their upper bound, and results come back at those same
	''' indexes.
	''' </summary>
	Public Sub ReadHDAAttributes(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
						  ByVal StartTime As Object,
						  ByVal EndTime As Object,
						  ByVal AttributeIDs() As Integer,
						  ByRef AttributeValues() As GBHDAAutomation.OPCHDAHistory,
						  ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim Index As Integer
		Dim dwCount As Integer
		Dim dwServerHandle As Integer
		Dim dwNumAttr As Integer
		Dim ArrSize As Integer

		Dim arrIDs As Array
		Dim tmpErrorsArr As Array
		Dim tmpAttrValsArr As Array
		Dim strMsg As String


		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		' Both zero and several items are rejected, since the attribute read takes one server
		' handle; the caller gets one-slot arrays.
		If dwCount = 0 Or dwCount > 1 Then
			'must be a single item value read of attributes

			ErrBeep()
			ReDim AttributeValues(0)
			ReDim Errors(0)
			Exit Sub
		End If


		'Retrieve item server handle
		dwServerHandle = HDAItem.Item(1).ServerHandle
		' The attribute count is the array's upper bound, so slot 0 of AttributeIDs is ignored.
		' Example: IDs in slots 1..4 give dwNumAttr 4.
		dwNumAttr = UBound(AttributeIDs)

		'declare arrays to hold data to be returned
		ReDim AttributeValues(dwNumAttr)
		ReDim Errors(dwNumAttr)

		ArrSize = dwNumAttr + 1
		arrIDs = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		For Index = 1 To dwNumAttr
			arrIDs(Index) = AttributeIDs(Index)
		Next Index

		'declare two dummy arrays to be passed to function
		tmpAttrValsArr = Array.CreateInstance(GetType(Object), 0)
		tmpErrorsArr = Array.CreateInstance(GetType(Integer), 0)

		strMsg = ""

		Try
			'Read the Item values
			HDAItem.SyncReadAttribute(StartTime, EndTime, dwServerHandle, dwNumAttr, arrIDs, tmpAttrValsArr, tmpErrorsArr)

		Catch ex As Exception
			' An exception from the read is caught and the loop below still runs; each slot that
			' cannot be read keeps Errors 0 and AttributeValues Nothing.
			strMsg = ex.Message
		End Try

		For Index = 1 To dwNumAttr
			'Load errors
			Try
				Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)
			Catch ex As Exception
				strMsg = ex.Message
			End Try

			'Load attribute values
			Try
				AttributeValues(Index) = CType(tmpAttrValsArr.GetValue(Index), GBHDAAutomation.OPCHDAHistory)
			Catch ex As Exception
				strMsg = ex.Message
			End Try
		Next Index

	End Sub

	''' <summary>
	''' Writes one value per item: item i of OPCHDAItems gets TimeStamps(i), DataValues(i) and
	''' Qualities(i), and the server inserts it or replaces a value already stored at that time.
	''' Per-item codes come back in Errors(1..Count).
	''' </summary>
	Public Sub InsertReplaceHDA(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
						  ByVal TimeStamps() As Date,
						  ByVal DataValues() As Object,
						  ByVal Qualities() As Integer,
						  ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim Index As Integer
		Dim dwCount As Integer
		Dim ArrSize As Integer
		Dim ServerHandles() As Integer
		Dim msdtStamps As Array
		Dim vaDataVal As Array
		Dim Quality As Array
		Dim tmpErrorsArr As Array
		Dim arrHandles As Array
		Dim arrStamps As Array
		Dim arrValues As Array
		Dim arrQualities As Array


		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare array to hold data to be returned
		ReDim Errors(dwCount)
		' Errors is sized before this check, so with no items it returns as a one-slot array
		' holding 0.
		If dwCount = 0 Then
			Exit Sub
		End If

		ReDim ServerHandles(dwCount)
		' ReDim Preserve allocates new arrays, so these resizes affect only the local parameters:
		' inputs shorter than the item count are padded with defaults and longer ones are cut to
		' Count. Example: 2 items with TimeStamps filled only at 1 leave TimeStamps(2) = Nothing,
		' which ends the call at the check below.
		ReDim Preserve TimeStamps(dwCount)
		ReDim Preserve DataValues(dwCount)
		ReDim Preserve Qualities(dwCount)

		ArrSize = dwCount + 1
		arrHandles = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		arrStamps = Array.CreateInstance(GetType(Date), {ArrSize}, {0})
		arrValues = Array.CreateInstance(GetType(Object), {ArrSize}, {0})
		arrQualities = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})

		'Fill ServerHandle and TimeStamp arrays
		For Index = 1 To dwCount

			' The first unset time stamp returns before anything is sent to the server, leaving
			' every Errors slot 0.
			If TimeStamps(Index) = Nothing Then
				Exit Sub
			End If

			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			arrHandles(Index) = ServerHandles(Index)
			arrStamps(Index) = TimeStamps(Index)
			arrValues(Index) = DataValues(Index)
			arrQualities(Index) = Qualities(Index)

		Next Index

		'Insert or Replace Values
		HDAItem = HDAServer.OPCHDAItems
		Call HDAItem.SyncInsertReplace(dwCount, arrHandles, arrStamps,
														arrValues, arrQualities, tmpErrorsArr)

		For Index = 1 To dwCount
			' A negative code marks a failed item; SaveOPCVal treats any value of 0 or more as
			' success.
			Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)
		Next Index

	End Sub
	''' <summary>
	''' Same steps as InsertReplaceHDA, with the same padding and unset-stamp rules, except that
	''' SyncInsert adds values without replacing ones already stored.
	''' </summary>
	Public Sub InsertHDA(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
						  ByVal TimeStamps() As Date,
						  ByVal DataValues() As Object,
						  ByVal Qualities() As Integer, ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim Index As Integer
		Dim dwCount As Integer
		Dim ArrSize As Integer
		Dim ServerHandles() As Integer
		Dim tmpErrorsArr As Array
		Dim arrHandles As Array
		Dim arrStamps As Array
		Dim arrValues As Array
		Dim arrQualities As Array

		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare array to hold data to be returned
		ReDim Errors(dwCount)

		If dwCount = 0 Then
			Exit Sub
		End If

		ReDim ServerHandles(dwCount)
		ReDim Preserve TimeStamps(dwCount)
		ReDim Preserve DataValues(dwCount)
		ReDim Preserve Qualities(dwCount)

		ArrSize = dwCount + 1
		arrHandles = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		arrStamps = Array.CreateInstance(GetType(Date), {ArrSize}, {0})
		arrValues = Array.CreateInstance(GetType(Object), {ArrSize}, {0})
		arrQualities = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})

		'Fill ServerHandle and TimeStamp arrays
		For Index = 1 To dwCount

			If TimeStamps(Index) = Nothing Then
				Exit Sub
			End If

			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			arrHandles(Index) = ServerHandles(Index)
			arrStamps(Index) = TimeStamps(Index)
			arrValues(Index) = DataValues(Index)
			arrQualities(Index) = Qualities(Index)

		Next Index

		'Insert  Values
		HDAItem = HDAServer.OPCHDAItems

		Call HDAItem.SyncInsert(dwCount, arrHandles, arrStamps,
										 arrValues, arrQualities, tmpErrorsArr)

		For Index = 1 To dwCount
			Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)
		Next Index

	End Sub

	''' <summary>
	''' Same steps as InsertReplaceHDA but calls SyncReplace, which changes values already stored at
	''' the given times; the stamp check below also stops on a second kind of unset stamp.
	''' </summary>
	Public Sub ReplaceHDA(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
					ByVal TimeStamps() As Date, ByVal DataValues() As Object,
					ByVal Qualities() As Integer, ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim Index As Integer
		Dim dwCount As Integer
		Dim ArrSize As Integer
		Dim ServerHandles() As Integer
		Dim tmpErrorsArr As Array
		Dim arrHandles As Array
		Dim arrStamps As Array
		Dim arrValues As Array
		Dim arrQualities As Array

		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare array to hold data to be returned
		ReDim Errors(dwCount)

		If dwCount = 0 Then
			Exit Sub
		End If

		ReDim ServerHandles(dwCount)
		ReDim Preserve TimeStamps(dwCount)
		ReDim Preserve DataValues(dwCount)
		ReDim Preserve Qualities(dwCount)

		ArrSize = dwCount + 1
		arrHandles = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		arrStamps = Array.CreateInstance(GetType(Date), {ArrSize}, {0})
		arrValues = Array.CreateInstance(GetType(Object), {ArrSize}, {0})
		arrQualities = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})

		'Fill ServerHandle and TimeStamp arrays
		For Index = 1 To dwCount

			' Here an unset stamp is the Date default, as tested by InsertHDA, or the OADate zero
			' date. The first such stamp ends the call before anything is sent, and Errors
			' stays all zeros.
			If TimeStamps(Index) = Nothing OrElse TimeStamps(Index) = #12/30/1899# Then
				Exit Sub
			End If

			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			arrHandles(Index) = ServerHandles(Index)
			arrStamps(Index) = TimeStamps(Index)
			arrValues(Index) = DataValues(Index)
			arrQualities(Index) = Qualities(Index)

		Next Index

		'Replace Values
		HDAItem = HDAServer.OPCHDAItems
		Call HDAItem.SyncReplace(dwCount, arrHandles, arrStamps,
										 arrValues, arrQualities, tmpErrorsArr)

		For Index = 1 To dwCount
			Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)
		Next Index
	End Sub

	''' <summary>
	''' Deletes raw values between StartTime and EndTime for every item in OPCHDAItems, using one
	''' shared range; SaveOPCVal passes the same time for both ends to remove the value at a single
	''' stamp.
	''' </summary>
	Public Sub DeleteHDARaw(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
				  ByVal StartTime As Object, ByVal EndTime As Object, ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim Index As Integer
		Dim dwCount As Integer
		Dim ArrSize As Integer
		Dim ServerHandles() As Integer
		Dim tmpErrorsArr As Array
		Dim arrHandles As Array

		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare arrays to hold data to be returned
		ReDim Errors(dwCount)

		If dwCount = 0 Then
			ErrBeep()
			Exit Sub
		End If

		ReDim ServerHandles(dwCount)

		ArrSize = dwCount + 1
		arrHandles = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})

		'Fill ServerHandle array
		For Index = 1 To dwCount
			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			arrHandles(Index) = ServerHandles(Index)

		Next Index

		'Delete Values
		HDAItem = HDAServer.OPCHDAItems
		Call HDAItem.SyncDeleteRaw(StartTime, EndTime, dwCount, arrHandles, tmpErrorsArr)

		For Index = 1 To dwCount
			Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)
		Next Index

	End Sub
	''' <summary>
	''' Deletes the value at TimeStamps(i) for item i. Unlike the write routines, TimeStamps is
	''' neither resized nor checked for unset entries, so it must hold an element at every index up
	''' to the item count.
	''' </summary>
	Public Sub DeleteHDAAtTime(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
				  ByVal TimeStamps() As Date, ByRef Errors() As Integer)

		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim Index As Integer
		Dim dwCount As Integer
		Dim ArrSize As Integer
		Dim ServerHandles() As Integer
		Dim tmpErrorsArr As Array
		Dim arrHandles As Array
		Dim arrStamps As Array

		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare arrays to hold data to be returned
		ReDim Errors(dwCount)
		If dwCount = 0 Then
			ErrBeep()
			Exit Sub
		End If

		ReDim ServerHandles(dwCount)

		ArrSize = dwCount + 1
		arrHandles = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})
		arrStamps = Array.CreateInstance(GetType(Date), {ArrSize}, {0})

		'Fill ServerHandle and TimeStamp arrays
		For Index = 1 To dwCount
			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			arrHandles(Index) = ServerHandles(Index)
			arrStamps(Index) = TimeStamps(Index)
		Next Index

		'Delete Values
		HDAItem = HDAServer.OPCHDAItems
		Call HDAItem.SyncDeleteAtTime(dwCount, arrHandles, arrStamps, tmpErrorsArr)

		For Index = 1 To dwCount
			Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)
		Next Index

	End Sub

	''' <summary>
	''' Fills AggregateID, AggregateName and AggregateDesc with the aggregates the server reports,
	''' at indexes 1..Count with slot 0 unused. Any error jumps to the end label, leaving the
	''' outputs as far as they were filled.
	''' </summary>
	Public Sub HDAAggregates(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
				   ByRef Count As Integer,
				  ByRef AggregateID() As Integer,
				  ByRef AggregateName() As String,
				  ByRef AggregateDesc() As String)

		On Error GoTo err_enum_hda_aggregates

		Dim szAggregateID As Array
		Dim szAggregateName As Array
		Dim szAggregateDesc As Array
		Dim myint As Integer

		myint = 1

		' One-element arrays are passed as output placeholders; the loop below reads indexes
		' 1..Count from what GetAggregates leaves in them.
		szAggregateID = Array.CreateInstance(GetType(Integer), {myint}, {0})
		szAggregateName = Array.CreateInstance(GetType(String), {myint}, {0})
		szAggregateDesc = Array.CreateInstance(GetType(String), {myint}, {0})

		' Nothing on an Integer is 0, so Count reads 0 unless the server sets it.
		Count = Nothing

		HDAServer.GetAggregates(Count, szAggregateID, szAggregateName, szAggregateDesc)

		ReDim AggregateID(Count)
		ReDim AggregateName(Count)
		ReDim AggregateDesc(Count)

		For Index As Integer = 1 To Count
			AggregateID(Index) = CInt(szAggregateID.GetValue(Index))
			AggregateName(Index) = CStr(szAggregateName.GetValue(Index))
			AggregateDesc(Index) = CStr(szAggregateDesc.GetValue(Index))
		Next Index

err_enum_hda_aggregates:

	End Sub

	Public Function LocalTimeToUTC(ByVal the_date As DateTime) As DateTime
		' ConvertTimeToUtc treats a value of Unspecified kind as local time and returns a Utc-kind
		' value unchanged; an invalid local time, such as one skipped by a daylight-saving change,
		' throws ArgumentException.
		Return TimeZoneInfo.ConvertTimeToUtc(the_date)
	End Function

	Public Function UTCToLocalTime(ByVal the_date As DateTime) As DateTime
		' ToLocalTime treats an Unspecified value as UTC and leaves a Local value unchanged, so it
		' is not an exact inverse of LocalTimeToUTC for Unspecified inputs.
		Return the_date.ToLocalTime
	End Function

	Public Function ComputerName() As String
		Return Environment.MachineName
	End Function

	''' <summary>
	''' Reads raw values for every item over StartTime..EndTime; NumValues and Bounds go to
	''' SyncReadRaw unchanged, and results are stored by item position 1..Count.
	''' </summary>
	Public Sub ReadHDAItemValues(ByRef HDAServer As GBHDAAutomation.OPCHDAServer,
						  ByVal StartTime As Object,
						  ByVal EndTime As Object,
						  ByVal NumValues As Integer,
						  ByVal Bounds As Boolean,
						  ByRef ItemValues() As GBHDAAutomation.OPCHDAHistory,
						  ByRef Errors() As Integer)


		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim ServerHandles() As Integer
		Dim Index As Integer
		Dim dwCount As Integer = 0
		Dim ArrSize As Integer
		Dim arrSvrHdl As Array
		Dim arrValues As Array
		Dim tmpErrorsArr As Array
		Dim strMsg As String

		HDAItem = HDAServer.OPCHDAItems
		dwCount = HDAItem.Count

		'declare arrays to hold data to be returned
		ReDim ItemValues(dwCount)
		ReDim Errors(dwCount)

		If dwCount = 0 Then
			ErrBeep()
			Exit Sub
		End If

		ReDim ServerHandles(dwCount)

		ArrSize = dwCount + 1
		arrSvrHdl = Array.CreateInstance(GetType(Integer), {ArrSize}, {0})

		'Fill ServerHandle array
		For Index = 1 To dwCount
			ServerHandles(Index) = HDAItem.Item(Index).ServerHandle
			arrSvrHdl(Index) = ServerHandles(Index)
		Next Index


		'Read the values
		Call HDAItem.SyncReadRaw(StartTime, EndTime, NumValues, Bounds, dwCount,
		arrSvrHdl, arrValues, tmpErrorsArr)

		' Unlike ReadHDAProcessedItemValues, the server call itself is not inside a Try, so its
		' exceptions reach the caller; only the per-item casts are guarded.
		strMsg = ""

		For Index = 1 To dwCount

			Errors(Index) = CType(tmpErrorsArr.GetValue(Index), Integer)

			Try
				ItemValues(Index) = CType(arrValues.GetValue(Index), GBHDAAutomation.OPCHDAHistory)
			Catch ex As Exception
				strMsg = ex.Message
			End Try

		Next Index

	End Sub

	''' <summary>
	''' Reads the time-weighted average of item 1 in OPCHDAItems over DTM1..DTM2 as one interval and
	''' returns its first value as text, with its quality and the item's error name in the ByRef
	''' strings. Returns "" when there are no items, no history object or no values.
	''' </summary>
	Function RetrieveOPCValue(ByRef HDAServer As GBHDAAutomation.OPCHDAServer, ByVal IdxS As Integer, ByVal strTag As String, ByVal DTM1 As Date,
							  ByVal DTM2 As Date, Optional ByRef strQuality As String = "", Optional ByRef strError As String = "") As String
		Dim HDAItem As GBHDAAutomation.OPCHDAItems
		Dim ItemValues() As GBHDAAutomation.OPCHDAHistory
		Dim Errors() As Integer
		Dim i As Integer
		Dim RetDate As Date
		Dim RetVal As String
		Dim ResampleInterval As Date
		Dim timeInSec As Integer

		' Defaults before any read: QualityCheck(0) gives "Bad" and GetErrorCode(0) gives
		' "UNKNOWN", and these stand when the function returns early.
		strQuality = QualityCheck(0)
		strError = GetErrorCode(0)

		RetrieveOPCValue = ""
		HDAItem = HDAServer.OPCHDAItems

		If HDAItem.Count = 0 Then
			RetrieveOPCValue = ""
			Exit Function
		End If

		' The interval equals the whole span, giving a single average. Example: 10:00 to 11:00 is
		' 3600 s, and 3600 / 86400 = 0.0416667 days, which FromOADate turns into a Date one hour
		' past the OADate zero.
		timeInSec = DateDiff("s", DTM1, DTM2)
		ResampleInterval = DateTime.FromOADate(timeInSec / 86400)

		ReadHDAProcessedItemValues(HDAServer, DTM1, DTM2, ResampleInterval, OPCHDA_TIMEAVERAGE, ItemValues, Errors)

		' Only the first item's result is examined, so the returned value belongs to whichever
		' item is first in the collection.
		If IsNothing(ItemValues(1)) Then
			RetrieveOPCValue = ""
			Exit Function
		End If

		Dim tmpCnt As Integer = ItemValues(1).Count

		If tmpCnt < 1 Then
			RetrieveOPCValue = ""
			Exit Function
		End If

		Dim dates(tmpCnt) As Date
		Dim Values(tmpCnt) As Object
		Dim iQual(tmpCnt) As Integer
		For i = 1 To tmpCnt

			strError = GetErrorCode(Errors(1))

			iQual(i) = ItemValues(1).Item(i).Quality

			strQuality = QualityCheck(iQual(i))

			dates(i) = ItemValues(1).Item(i).TimeStamp

			RetDate = dates(i)
			Values(i) = ItemValues(1).Item(i).DataValue

			If IsNothing(Values(i)) Then
				RetVal = ""
			ElseIf TypeOf Values(i) Is DateTime Then
				RetVal = Values(i).ToString()
			Else
				' Str formats with a period as decimal separator and a leading space for
				' non-negative numbers, which Trim removes. Example: 12.5 becomes " 12.5", then
				' "12.5".
				RetVal = Trim(Str(Values(i)))

			End If

			' The loop always exits after its first pass, so only the first returned value,
			' quality and time stamp are used.
			Exit For

		Next i

		RetrieveOPCValue = RetVal

	End Function

	''' <summary>
	''' Writes VarVal for tag VarID at the time GetBegDtm(DTM2) returns, or deletes the value at
	''' that time when the value counts as missing, on the server src.obj(IdxS). blnSuccess becomes
	''' True only when the per-item code is 0 or more.
	''' </summary>
	Sub SaveOPCVal(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal VarID As String, ByVal DTM2 As DateTime,
				   ByVal VarVal As Double, ByRef blnSuccess As Boolean)
		Dim Result As Integer
		Dim tmpBegDtm As DateTime
		Dim strQuality As String = ""

		' Any error, and an empty VarID sent here directly, skips to the label with blnSuccess
		' still False.
		On Error GoTo err_save_opcvals

		blnSuccess = False
		VarID = Trim(VarID)

		If VarID = "" Then GoTo err_save_opcvals

		tmpBegDtm = GetBegDtm(DTM2)			 'get the opc datavalues read start

		'method for adding, reading, and removing tags from the server
		'set up time and value arrays
		Dim Errors() As Integer

		Dim ServerHandles() As Integer
		Dim TimeStamps() As Date
		Dim DataValues() As Object
		Dim Qualities() As Integer

		' One entry each at index 1; InsertReplaceHDA reads from index 1 and pads or trims these
		' to the item count.
		ReDim ServerHandles(0)
		ReDim TimeStamps(1)
		ReDim DataValues(1)
		ReDim Qualities(1)

		TimeStamps(1) = tmpBegDtm
		' The value is sent as its trimmed Str text, so the decimal separator is a period whatever
		' the culture.
		DataValues(1) = Trim(Str(VarVal))
		Qualities(1) = GetOPCHDAStatus()

		'get the server instance
		OPC.HDAServer = src.obj(IdxS)


		'release all handles currently addressing the opchdaitems collection
		Result = ReleaseHDAItemHandle(OPC.HDAServer)

		'assign value to itemhandle property
		'this property is used as the ClientHandle property when adding an item to the OPCDAItems collection
		'leading to the item's ServerHandle value
		OPC.ItemHandle = -1

		'add a new item to the OPCHDAItems collection
		'This adds items to the opchdaitems collection and returns the reference to that item
		Dim tmpHDAItem As GBHDAAutomation.OPCHDAItem
		' The collection was just cleared, so this tag is the only item and the write or delete
		' below affects just it; client handle 1 is passed in.
		tmpHDAItem = GetHDAItem(OPC.HDAServer, VarID, 1, OPC.ItemHandle)
		OPC.ServerHandle = tmpHDAItem.ServerHandle

		'test for empty value
		If IsValMissing(VarVal) Then
			'delete value
			Call DeleteHDARaw(OPC.HDAServer, tmpBegDtm, tmpBegDtm, Errors)
			' Start and end are both tmpBegDtm, limiting the delete to that one stamp; a
			' non-negative code means success, as for an HRESULT.
			blnSuccess = (Errors(1) >= 0)

		Else

			'replace value
			Call InsertReplaceHDA(OPC.HDAServer, TimeStamps, DataValues, Qualities, Errors)
			blnSuccess = (Errors(1) >= 0)

		End If

err_save_opcvals:


	End Sub


	''' <summary>
	''' Fills TagList with every item ID GetAllOPCHDAItems finds on server src.obj(Idx), sorted, and
	''' returns 0 on success or the error number, which is also logged through SaveDebug.
	''' </summary>
	Function ListOPCServerTags(ByVal Idx As Integer, ByRef TagList() As String) As Integer

		On Error GoTo err_list_server_tags

		Dim i As Integer
		Dim NumTags As Integer
		Dim ItemNames As Object
		Dim strProcName As String = "ListOPCServerTags"
		Dim num As Long

		' TagList starts as a one-element array so the caller gets a valid array even when no tags
		' are found or an error occurs.
		ReDim TagList(0)
		OPC.HDAServer = src.obj(Idx)
		ItemNames = GetAllOPCHDAItems(OPC.HDAServer, num)
		NumTags = num

		If NumTags > 0 Then
			' Copies the 1-based browse result into a 0-based list; & "" turns a Nothing entry
			' into an empty string. Example: 3 IDs in ItemNames(1..3) fill TagList(0..2).
			ReDim TagList(NumTags - 1)
			For i = 0 To NumTags - 1
				TagList(i) = ItemNames(i + 1) & ""
			Next i
		End If

		'Sort the list
		SortAndOrderVector(0, TagList)

' Success falls through the label too, with Err.Number 0, so no log line is written.
err_list_server_tags:
		If Err.Number Then
			SaveDebug(Err.Number & " - " & Err.Description & ": " & strProcName)
		End If

		ListOPCServerTags = Err.Number

	End Function

	''' <summary>
	''' Counts items with a full browse through GetAllOPCHDAItems; on error it shows a message box
	''' and returns 0, since Exit Function runs before the result is assigned.
	''' </summary>
	Function NumberOfOPCHDAItems(ByRef HDAServer As GBHDAAutomation.OPCHDAServer) As Integer

		On Error GoTo err_num_of_hda_items

		Dim NumTags As Integer
		Dim NumItems As Integer
		Dim objItemNames As Object
		Dim num As Long

		objItemNames = GetAllOPCHDAItems(HDAServer, num)
		NumTags = num

err_num_of_hda_items:
		If Err.Number Then
			MsgBox("Error: " & Err.Description, vbCritical, "NumberOfOPCHDAItems")
			Exit Function
		End If

		NumberOfOPCHDAItems = NumTags

	End Function

	''' <summary>
	''' Returns the upper bound of the server list from GetAllOPCHDAServers; when that list is
	''' Nothing, UBound raises and the error path returns 0.
	''' </summary>
	Public Function NumberOfOPCHDAServers(ByVal MachineName As String) As Integer

		On Error GoTo err_num_of_hda_servers

		Dim objServers As Object
		Dim i, objCount As Integer
		Dim strLine As String

		objServers = GetAllOPCHDAServers(MachineName)

		objCount = UBound(objServers)

err_num_of_hda_servers:

		NumberOfOPCHDAServers = objCount

	End Function

	''' <summary>
	''' Returns True at once when BookFullName does not exist, without touching Excel. Otherwise it
	''' writes title lines into the sheet named by SheetNameAct and freezes the rows above the data.
	''' It then saves and closes the active workbook, releases objExc, and returns whether the file
	''' exists afterwards.
	''' </summary>
	Public Function IsExcelTemplate(ByVal objExc As Microsoft.Office.Interop.Excel.Application,
	ByVal BookFullName As String, ByVal SheetName As String) As Boolean
		Dim DataStartRow As Integer
		Dim R As Object = Nothing
		Dim C As Object

		If Not FilePresent(BookFullName) Then
			IsExcelTemplate = True
			Exit Function
		End If

		DataStartRow = 2
		CursorWait2Current()

		objExc.Sheets(SheetNameAct).Range("A1").Value = GetAppCapt(True)
		objExc.Sheets(SheetNameAct).Range("A2").Value = GetTaskCapt(True, False)

		' A non-empty BDT.BalTime2 adds a third header row, moving the data start to row 3.
		If Trim(BDT.BalTime2) <> "" Then
			objExc.Sheets(SheetNameAct).Range("A3").Value = Msg(482, -1) & ": " 'Time Period
			objExc.Sheets(SheetNameAct).Range("B3").Value = "#D:BTS"
			DataStartRow = 3
		End If

		' R and C are the same cell, the first cell below the header rows; freezing panes there
		' fixes every row above it. Example: with the row-3 header the selection is A4 and rows 1
		' to 3 stay fixed.
		R = objExc.Cells(DataStartRow + 1, 1)
		C = objExc.Cells(DataStartRow + 1, 1).Offset(0, 0)
		objExc.Range(R, C).Select()
		objExc.ActiveWindow.FreezePanes = True

		objExc.Application.Visible = False
		objExc.Application.ScreenUpdating = True
		objExc.Application.ActiveWorkbook.Save()

		CloseWBooks(objExc)
		CloseObject(objExc)

		IsExcelTemplate = FilePresent(BookFullName)

		CursorDefault2Current()

	End Function

	''' <summary>
	''' Records the file and sheet in BookFullNameAct and SheetNameAct, then opens the file if
	''' present. With G_EPPlus set it goes to StartExcelViewer whatever G_Bits is; otherwise a
	''' 32-bit setting uses ViewWorkbook32, and any other case only beeps.
	''' </summary>
	Sub ShowWorkbook(ByVal FileName As String, ByVal SheetName As String)

		BookFullNameAct = FileName
		SheetNameAct = SheetName

		'If the BookFullNameAct exists - open it
		Dim FileFound As Boolean = FilePresent(BookFullNameAct)

		If Not FileFound Then Exit Sub

		If G_Bits <> 32 AndAlso Not G_EPPlus Then

			ErrBeep()
		Else
			If G_EPPlus Then

				StartExcelViewer(BookFullNameAct, ".XLSX")
			Else
				ViewWorkbook32(BookFullNameAct, SheetName)
			End If
		End If

	End Sub

	''' <summary>
	''' Acts only when G_Bits is 32. It closes open workbooks, quits Excel and creates a new
	''' instance in G_Excel. It then opens the file into G_Wkb minimized, makes it visible,
	''' activates the sheet and maximizes the window.
	''' </summary>
	Sub ViewWorkbook32(ByVal FileName As String, ByVal SheetName As String)

		Dim ProcStep, Workbookname As String

		If G_Bits = 32 Then
			BookFullNameAct = FileName
			SheetNameAct = SheetName

			'If the BookFullNameAct exists - open it
			Dim FileFound As Boolean = FilePresent(BookFullNameAct)

			If Not FileFound Then Exit Sub

			' ProcStep records the last stage reached and is shown in the message box title when
			' an error is reported.
			ProcStep = "1"
			' Closing and quitting first means G_Excel refers to a new instance rather than one
			' left from an earlier view.
			CloseWBooks(G_Excel)
			QuitExcel()
			CreateExcel(G_Excel, "")

			If G_Excel Is Nothing Then
				ErrBeep()
			Else

				ProcStep = "2"
				G_Wkb = G_Excel.Application.Workbooks.Open(BookFullNameAct)

				ProcStep = "3"
				G_Wkb.Application.DisplayAlerts = True
				G_Wkb.Application.WindowState = Excel.XlWindowState.xlMinimized

				Workbookname = G_Wkb.Application.ActiveWorkbook.Name
				G_Wkb.Application.Visible = True
				G_Wkb.Application.ScreenUpdating = True

				ProcStep = "4"
				ActivateSheet(G_Wkb, SheetNameAct)
				G_Wkb.Application.WindowState = Excel.XlWindowState.xlMaximized

				If Err.Number Then
					MsgBox(Err.Description, vbCritical, "ShowWorkbook32: " & ProcStep)
					Err.Clear()
					Resume Next
				End If

			End If
		End If

	End Sub

End Module
End Namespace
