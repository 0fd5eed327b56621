' Wraps piapi32.dll so the rest of the program can connect to a server, look up points, read
' snapshots, archive summaries and exception events, and convert times and values. Each wrapper
' calls one DLL function and hands its status to CheckPIStatus, which logs any non-zero code and
' returns it, so zero means success throughout. The connection wrappers also trap runtime errors
' and return the error number instead. Text comes back through caller-allocated strings padded
' with Chr(0), which the wrappers cut at the first null or return as they are. Values travel in
' PIVAL, where a negative Status holds a digital state code and integer points keep their value in
' Status.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Module M79_PIApi
	
	'array indices
	'------------------------
	Public Const ARCTOTAL As Short = 0
	''' <summary>
	''' GetSummary passes these as the code argument of piar_summary; ARCAVERAGE is declared Integer
	''' while the rest are Short, but every value fits.
	''' </summary>
	Public Const ARCMINIMUM As Short = 1
	Public Const ARCMAXIMUM As Short = 2
	Public Const ARCSTDEV As Short = 3
	Public Const ARCRANGE As Short = 4
	Public Const ARCAVERAGE As Integer = 5
	Public Const ARCMEAN As Short = 6
	'------------------------
	Public Const ARCVALUEBEFORE As Short = 1
	Public Const ARCVALUEAFTER As Short = 2
	Public Const ARCVALUEINTERP As Short = 3
	Public Const ARCVALUECODE As Short = 4
	
	Public Const ELEQSEARCH As Short = 1
	Public Const ELGESEARCH As Short = 2
	Public Const ELLESEARCH As Short = 3
	Public Const ELGTSEARCH As Short = 4
	Public Const ELLTSEARCH As Short = 5
	Public Const ELEDIT As Short = 6
	Public Const ELDELETE As Short = 7
	
	Public Const MSGLOG As Short = 1
	Public Const STDOUTPUT As Short = 2
	
	Public Const NOTAGS As Short = 0
	Public Const POINTCREATE As Short = 1
	Public Const POINTEDIT As Short = 2
	Public Const POINTDELETE As Short = 3
	
	''' <summary>
	''' Each login flag is a distinct power of two, so several can be combined with Or and tested
	''' with And.
	''' </summary>
	Public Const PILOGINOK As Short = 1
	Public Const PIREADACCESS As Short = 2
	Public Const PIWRITEACCESS As Short = 4
	Public Const PILOGINREAD As Short = 8
	Public Const PILOGINWRITE As Short = 16
	Public Const PILOGINPIUSER As Short = 256 'indicates piuser connection
	Public Const PILOGINVMS As Short = 512 'indicates vms connection
	Public Const PILOGINUNIX As Short = 1024 'indicates unix connection
	
	Public Const PINO As Short = 0 '/* ignored */
	Public Const PIREAD As Short = 1 '/* open for read access */
	Public Const PIREADWRITE As Short = 2 '/* open for read and write access */
	
	''' <summary>
	''' ListPIServerTags passes GETFIRST for the first pipt_wildcardsearch call and GETNEXT for
	''' every later one.
	''' </summary>
	Public Const GETFIRST As Short = 0 '/* start the search at the "first" tag */
	Public Const GETNEXT As Short = 1 '/* start the search at the "next" tag */
	Public Const GETSAME As Short = 2 '/* start the search at the "same" tag */
	
	Public Const PI_NOMOREVALUES As Short = 100
	
	Public Const PI_M_AFLAG As Short = 1
	Public Const PI_M_QFLAG As Short = 2
	Public Const PI_M_SFLAG As Short = 4
	
	''' <summary>
	''' MAX_NODENAME_LEN and MAX_TAGNAME_LEN size the fixed-length strings in TagList.
	''' </summary>
	Public Const MAX_POINT_NUM_LEN As Short = 16
	Public Const MAX_NODENAME_LEN As Short = 30
	Public Const MAX_TAGNAME_LEN As Short = 256
	Public Const MAX_USERNAME_LEN As Short = 30
	
	Public Const PILOGIN_SERVER_TYPE_PI As Short = 1000
	
	' flag values to modify timestamp arrays
	'************************************************************************
	Public Const ARCflag_time As Short = &H4s '/* get time or value */
	'------------------------------------------------------------------------
	Public Const ARCFLAG_EVEN As Short = &H8s '/* array spacing */
	'------------------------------------------------------------------------
	Public Const ARCflag_filter As Short = &H10s '/* filter out identical tags */
	'------------------------------------------------------------------------
	Public Const ARCflag_mark As Short = &H20s '/* mark summary intervals */
	'------------------------------------------------------------------------
	Public Const ARCFLAG_COMP As Short = &H40s '/* compute summaries while updating */
	'************************************************************************
	
	
	'
	'Data types; one for each PI internal data type
	'
	Public Const PI_Type_null As Short = 0
	
	Public Const PI_Type_bool As Short = 1
	Public Const PI_Type_uint8 As Short = 2
	Public Const PI_Type_int8 As Short = 3
	
	Public Const PI_Type_char As Short = 4
	
	Public Const PI_Type_uint16 As Short = 5
	Public Const PI_Type_int16 As Short = 6
	
	Public Const PI_Type_uint32 As Short = 7
	Public Const PI_Type_int32 As Short = 8
	
	Public Const PI_Type_uint64 As Short = 9
	Public Const PI_Type_int64 As Short = 10
	
	Public Const PI_Type_float16 As Short = 11
	Public Const PI_Type_float32 As Short = 12
	Public Const PI_Type_float64 As Short = 13
	Public Const PI_Type_PI2 As Short = 14
	
	Public Const PI_Type_digital As Short = 101
	Public Const PI_Type_blob As Short = 102
	Public Const PI_Type_PIstring As Short = 105
	
	Public Const PI_Type_bad As Short = 255
	
	'  Flags that control how pushed values are processed.
	'  Select the desired value if values are pushed into the data archive
	'
	Public Const ARCNOREPLACE As Short = 3
	Public Const ARCAPPEND As Short = 4
	Public Const ARCREPLACE As Short = 5
	Public Const ARCREPLACEX As Short = 6
	Public Const ARCDELETE As Short = 7
	Public Const ARCAPPENDX As Short = 8
	
	Public Const MAXPI3PUTSNAP As Short = 255
	
	Public Const SWP_NOMOVE As Short = 2
	Public Const SWP_NOSIZE As Short = 1
	''' <summary>
	''' 2 Or 1 = 3, the pair of SetWindowPos flags that keeps a window's current position and size.
	''' </summary>
	Public Const FLAGS As Short = SWP_NOMOVE Or SWP_NOSIZE
	Public Const HWND_TOPMOST As Short = -1
	Public Const HWND_NOTOPMOST As Short = -2
	Public Const SWP_NOACTIVATE As Integer = &H10
	Public Const SWP_SHOWWINDOW As Integer = &H40

	Private Const PIApi32_dll As String = "piapi32.dll"
		
	''' <summary>
	''' Times are plain Integer values; PITime2xl treats them as seconds counted from 1970.
	''' </summary>
	Declare Function piar_deletevalue Lib "piapi32.dll" (ByVal pt As Integer, ByVal timedate As Integer) As Integer
	Declare Function piar_putvalue Lib "piapi32.dll" (ByVal pt As Integer, ByVal rval As Single, ByVal iStat As Integer, ByVal timedate As Integer, ByVal wait As Integer) As Integer
	Declare Function piar_replacevalue Lib "piapi32.dll" (ByVal pt As Integer, ByVal timedate As Integer, ByVal rval As Single, ByVal iStat As Integer) As Integer
	Declare Function piar_summary Lib "piapi32.dll" (ByVal pt As Integer, ByRef time1 As Integer, ByRef time2 As Integer, ByRef rval As Single, ByRef pctgood As Single, ByVal code As Integer) As Integer
	
	''' <summary>
	''' String parameters declared ByVal act as output buffers here: callers fill them with Chr(0)
	''' to a chosen length first and pass that same length as slen.
	''' </summary>
	Declare Function pipt_descriptor Lib "piapi32.dll" (ByVal pt As Integer, ByVal Desc As String, ByVal slen As Integer) As Integer
	Declare Function pipt_digcode Lib "piapi32.dll" (ByRef digcode As Integer, ByVal digstring As String) As Integer
	Declare Function pipt_digstate Lib "piapi32.dll" (ByVal digcode As Integer, ByVal digstate As String, ByVal slen As Integer) As Integer
	Declare Function pipt_engunitstring Lib "piapi32.dll" (ByVal pt As Integer, ByVal engunitstring As String, ByVal slen As Integer) As Integer
	Declare Function pipt_findpoint Lib "piapi32.dll" (ByVal tagname As String, ByRef pt As Integer) As Integer
	Declare Function pipt_pointsource Lib "piapi32.dll" (ByVal pt As Integer, ByVal source As String) As Integer
	Declare Function pipt_pointtype Lib "piapi32.dll" (ByVal pt As Integer, ByVal pttype As String) As Integer
	Declare Function pipt_ptexist Lib "piapi32.dll" (ByVal pt As Integer) As Integer
	Declare Function pipt_tag Lib "piapi32.dll" (ByVal pt As Integer, ByVal tag As String, ByVal slen As Integer) As Integer
	Declare Function pipt_wildcardsearch Lib "piapi32.dll" (ByVal tagmask As String, ByVal direction As Integer, ByRef found As Integer, ByVal tagname As String, ByVal slen As Integer, ByRef pt As Integer, ByRef numfound As Integer) As Integer
	
	''' <summary>
	''' Count and pts are both ByRef, so one Integer variable with Count set to 1 serves as a
	''' one-element point list, which is how ListenTo and StopListening call these.
	''' </summary>
	Declare Function pisn_evmdisestablish Lib "piapi32.dll" (ByRef Count As Integer, ByRef pts As Integer) As Integer
	Declare Function pisn_evmestablish Lib "piapi32.dll" (ByRef Count As Integer, ByRef pts As Integer) As Integer
	Declare Function pisn_evmexceptions Lib "piapi32.dll" (ByRef Count As Integer, ByRef pt As Integer, ByRef rval As Single, ByRef iStat As Integer, ByRef timedate As Integer) As Integer
	Declare Function pisn_getsnapshot Lib "piapi32.dll" (ByVal pt As Integer, ByRef rval As Single, ByRef iStat As Integer, ByRef timedate As Integer) As Integer
	
	Declare Sub pitm_formtime Lib "piapi32.dll" (ByVal timedate As Integer, ByVal timestring_Renamed As String, ByVal slen As Integer)
	''' <summary>
	''' Because timearray is ByRef, passing its first element, as MakePITime does, gives the DLL the
	''' address of the Integer array's storage.
	''' </summary>
	Declare Sub pitm_intsec Lib "piapi32.dll" (ByRef timedate As Integer, ByRef timearray As Integer)
	Declare Function pitm_parsetime Lib "piapi32.dll" (ByVal timestr As String, ByVal reltime As Integer, ByRef timedate As Integer) As Integer
	
	Declare Function piut_connect Lib "piapi32.dll" (ByVal ProcName As String) As Integer
	Declare Function piut_disconnect Lib "piapi32.dll" () As Integer
	Declare Function piut_login Lib "piapi32.dll" (ByVal username As String, ByVal password As String, ByRef valid As Integer) As Integer
	Declare Function piut_setservernode Lib "piapi32.dll" (ByVal servername As String) As Integer

	Declare Function SetWindowPos Lib "user32" (ByVal H As Integer, ByVal hb As Short, ByVal x As Short, ByVal Y As Short, ByVal cx As Short, ByVal cy As Short, ByVal f As Short) As Short
	
	''' <summary>
	''' One entry of QERRORS: a point and the error status reported for it.
	''' </summary>
	Public Structure QERROR 'needed by the QERRORS struct
		Dim Point As Integer
		Dim piapierror As Integer
	End Structure
	
	Public Structure QERRORS
		Dim syserror As Integer
		Dim numpterrs As Integer
		
		'the PI server has 256 errors max
		'<required by REDIM for UDTs>
		<VBFixedArray(255)>
        Dim qerr() As QERROR
		''' <summary>
		''' An array field of a Structure starts as Nothing, so Initialize must run before qerr is
		''' indexed; ReDim qerr(255) gives 256 elements, indices 0 to 255.
		''' </summary>
		Public Sub Initialize()
            ReDim qerr(255)
		End Sub
	End Structure
	
	
	Public Structure PI_EXCEPT
		
		'  These are the attributes of the pushed value
		Dim NewVal As Single
		Dim newstat As Integer
		Dim newTime As Integer
		
		'  These are the attributes of the old value
		Dim oldVal As Single
		Dim oldstat As Integer
		Dim oldTime As Integer
		
		'  These are the attributes of the previous value
		Dim prevVal As Single
		Dim prevstat As Integer
		Dim prevTime As Integer
		
		'  Exception information
		Dim ExcDevEng As Single
		Dim ExcMin As Integer
		Dim ExcMax As Integer
		
	End Structure
	
	Public Structure PI_VAL
		Dim bSize As Integer
		Dim iStat As Integer
		Dim Flags As Short
	End Structure
	
	''' <summary>
	''' Value, Status and TimeVal receive snapshot and event data; GetSummary also reads Timevalue1
	''' and Timevalue2 and fills PercGood.
	''' </summary>
	Public Structure PIVAL
		Dim Value As Single
		Dim Status As Integer
		Dim TimeVal As Integer
		'Arc Data
		Dim PercGood As Single
		Dim Timevalue1 As Integer
		Dim Timevalue2 As Integer
	End Structure
	
	Public Structure TagList
		
		'Server's Name
		<VBFixedString(MAX_NODENAME_LEN), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_NODENAME_LEN)> Dim server As String
		
		'Server's ID
		Dim NodeID As Integer
		
		'Tag
		<VBFixedString(MAX_TAGNAME_LEN), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_TAGNAME_LEN)> Dim tagname As String
		
		'PI Point or Pt's ID
		Dim Point As Integer
		
		'not filled
		Dim Reserved As Integer
		
	End Structure
	
    ''' <summary>
    ''' Central status check for every wrapper: a non-zero status is logged together with the
    ''' caller's label and returned unchanged, so callers compare the result with 0.
    ''' </summary>
    Public Function CheckPIStatus(ByRef piname As String, ByRef apistatus As Integer) As Integer


        If apistatus <> 0 Then

            SaveDebug("Error in " & piname & ": status = " & apistatus)

        End If

        CheckPIStatus = apistatus

    End Function

    Structure PITimeStamp
        Dim MonthNum, YearNum, DayNum, HourNum, MinuteNum, tzinfo As Integer
        Dim SecondNum As Double
    End Structure
	
    ''' <summary>
    ''' Zero means connected; a non-zero DLL status is passed through, and a runtime error returns
    ''' Err.Number.
    ''' </summary>
    Public Function ConnectPIServer(ByRef ProcName As String) As Integer
        Dim stcall As String
        Dim sts As Integer


        On Error GoTo Error_trapping

        stcall = "ConnectPIServer->piut_connect"

        sts = piut_connect(ProcName)
        ConnectPIServer = CheckPIStatus(stcall, sts)

        Exit Function


' Error 53 is the runtime's file-not-found error and 453 its missing-DLL-entry-point error, so
' these two cases separate a missing piapi32.dll from a missing function.
Error_trapping:
        Select Case Err.Number

            Case 53
                SaveDebug(Msg(1420) & ": piapi32.dll")

            Case 453
                SaveDebug(Msg(1421) & ": " & stcall)

            Case Else
                SaveDebug(Err.Number & " - " & Err.Description & ": " & stcall)

        End Select

        ' Err.Number is non-zero here, so the caller's test against 0 treats a trapped error as a
        ' failure.
        ConnectPIServer = Err.Number


        Exit Function


    End Function
	
    ''' <summary>
    ''' Follows the same status-and-trap pattern as ConnectPIServer.
    ''' </summary>
    Public Function DisconnectPIServer() As Integer
        Dim stcall As String
        Dim sts As Integer

        On Error GoTo Error_trapping

        stcall = "piut_disconnect"

        sts = piut_disconnect
        DisconnectPIServer = CheckPIStatus(stcall, sts)


        Exit Function


Error_trapping:

        Select Case Err.Number

            Case 53
                SaveDebug(Msg(1420) & ": piapi32.dll")

            Case 453
                SaveDebug(Msg(1421) & ": " & stcall)

            Case Else
                SaveDebug(Err.Number & " - " & Err.Description & ": " & stcall)

        End Select

        DisconnectPIServer = Err.Number


        Exit Function


    End Function
	
    ''' <summary>
    ''' valid is passed ByRef straight to piut_login, so the caller gets back whatever the DLL
    ''' writes there alongside the returned status.
    ''' </summary>
    Public Function LoginPIServer(ByRef username As String, ByRef password As String, ByRef valid As Integer) As Integer
        Dim stcall As String
        Dim sts As Integer


        On Error GoTo Error_trapping

        stcall = "piut_login"

        sts = piut_login(username, password, valid)
        LoginPIServer = CheckPIStatus(stcall, sts)

        Exit Function


Error_trapping:

        Select Case Err.Number

            Case 53
                SaveDebug(Msg(1420) & ": piapi32.dll")

            Case 453
                SaveDebug(Msg(1421) & ": " & stcall)


            Case Else
                SaveDebug(Err.Number & " - " & Err.Description & ": " & stcall)


        End Select


        LoginPIServer = Err.Number


        Exit Function


    End Function

    ''' <summary>
    ''' Follows the same status-and-trap pattern as ConnectPIServer, for the call that selects the
    ''' server node.
    ''' </summary>
    Public Function SetPIServer(ByRef servername As String) As Integer
        Dim stcall As String
        Dim sts As Integer


        On Error GoTo Error_trapping

        stcall = "piut_setservernode"

        sts = piut_setservernode(servername)
        SetPIServer = CheckPIStatus(stcall, sts)

        Exit Function


Error_trapping:

        Select Case Err.Number

            Case 53
                SaveDebug(Msg(1420) & ": piapi32.dll")

            Case 453
                SaveDebug(Msg(1421) & ": " & stcall)


            Case Else
                SaveDebug(Err.Number & " - " & Err.Description & ": " & stcall)


        End Select


        SetPIServer = Err.Number


        Exit Function


    End Function


	
	''' <summary>
	''' Returns the unit text cut at the first null, trimmed and upper-cased; the statuses -1 and
	''' -27 get their own log messages and return "".
	''' </summary>
	Public Function GetEngUnitString(ByRef ptno As Integer) As String
		Dim stcall As String
		Dim s As String
		Dim sts As Integer
		
		' The DLL writes into this buffer, so it must hold the 32 characters promised by slen.
		s = "".PadRight(32,Chr(0))
		
		sts = pipt_engunitstring(ptno, s, 32)
		Select Case sts
			
			Case -1
				SaveDebug("Point """ & ptno & """ not found.")
				GetEngUnitString = ""
			Case -27
				SaveDebug("Engineering unit code of """ & ptno & """ out of range.")
				GetEngUnitString = ""
			Case Else
				stcall = "pipt_engunitstring"
				If CheckPIStatus(stcall, (sts)) = 0 Then
					
                    ' Appending Chr(0) guarantees InStr finds a null: for "degc" followed by nulls
                    ' InStr gives 5 and Left keeps 4 characters, and for a full 32-character
                    ' buffer with no null InStr gives 33 and all 32 are kept.
                    GetEngUnitString = UCase(Trim(Left(s, InStr(s & Chr(0), Chr(0)) - 1)))
				End If
		End Select
	End Function
	
	''' <summary>
	''' Returns 0 for any failure, so 0 is the caller's "not found" value.
	''' </summary>
	Public Function GetPointNumber(ByRef PtName As String) As Integer
		Dim stcall As String
		Dim s As String
		Dim p As Integer
		Dim sts As Integer
		
		s = PtName
		
		sts = pipt_findpoint(s, p)
		Select Case sts
			
			' -5 gets its own "not found" message instead of the generic status log.
			Case -5
				SaveDebug("Point """ & PtName & """ not found.")
				GetPointNumber = 0
			Case Else
				stcall = "pipt_findpoint"
				If CheckPIStatus(stcall, (sts)) = 0 Then
					GetPointNumber = p
				Else
					GetPointNumber = 0
				End If
		End Select
	End Function
	
	
	''' <summary>
	''' The PIVAL fields are passed ByRef, so the DLL writes value, status and timestamp straight
	''' into the caller's structure.
	''' </summary>
	Public Function GetSnapshot(ByRef ptno As Integer, ByRef valu As PIVAL) As Integer
		Dim stcall As String
		Dim sts As Integer
		
		sts = pisn_getsnapshot(ptno, valu.Value, valu.Status, valu.TimeVal)
		stcall = "pisn_getsnapshot"
		GetSnapshot = CheckPIStatus(stcall, (sts))
	End Function


    Public Function GetSummary(ByRef AgrFun As String, ByRef ptno As Integer, ByRef valu As PIVAL) As Integer
        Dim stcall As String
        Dim sts As Integer
        Dim code As Integer


        ' A string matching none of these cases leaves code at its default 0, which equals
        ' ARCTOTAL, so the call requests a total.
        Select Case AgrFun
            Case "AVG"
                code = ARCAVERAGE
            Case "MIN"
                code = ARCMINIMUM
            Case "MAX"
                code = ARCMAXIMUM
            Case "SUM"
                code = ARCTOTAL
        End Select


        ' The caller sets Timevalue1 and Timevalue2 as the time range before the call; they go
        ' ByRef together with Value and PercGood, which receive the result.
        sts = piar_summary(ptno, valu.Timevalue1, valu.Timevalue2, valu.Value, valu.PercGood, code)
        stcall = "piar_summary"
        GetSummary = CheckPIStatus(stcall, (sts))

    End Function
	
	
	''' <summary>
	''' Converts the Integer array into one time value through pitm_intsec.
	''' </summary>
	Public Function MakePITime(ByRef timearray() As Integer) As Integer
		Dim timedate As Integer
		
		pitm_intsec(timedate, timearray(0))
		MakePITime = timedate
		
	End Function
	
	''' <summary>
	''' Turns seconds into days and shifts them to a spreadsheet-style serial date; for example
	''' pitime = 86400 gives 1 + 25569 = 25570.
	''' </summary>
	Public Function PITime2xl(ByRef pitime As Integer) As Double
		
		'25569. = 1970-01-01 00:00:00
		PITime2xl = pitime / 86400.0# + 25569.0#
		
	End Function
	
	
	''' <summary>
	''' Fills PITagList with the names of every tag matching "*", one per element, and returns the
	''' status of the last search call or a trapped runtime error number.
	''' </summary>
	Public Function ListPIServerTags(ByRef PITagList() As String) As Integer
		
		Dim sts As Integer
        Dim stcall As String
        On Error GoTo Error_trapping

		Dim LastElement As Integer
        Dim found, pt, numfound As Integer
        Dim foundtag, tagmask, Tag As String

		LastElement = -1
		' The list starts with one element so that index 0 exists even when nothing is found.
		ReDim PITagList(0)

        stcall = "pipt_wildcardsearch"

        tagmask = "*"
        Tag = "".PadRight(90, Chr(0))
        ' found, pt and numfound are ByRef outputs; found is compared with False, which under
        ' Option Strict Off means testing it against 0.
        sts = pipt_wildcardsearch(tagmask, GETFIRST, found, Tag, 90, pt, numfound)
        ListPIServerTags = CheckPIStatus(stcall, (sts))
        foundtag = Tag
        ' The name ends at the first null; when IndexOf is 0 or -1 the whole buffer is kept as it
        ' is.
        If Tag.IndexOf(Chr(0)) > 0 Then foundtag = Tag.Substring(0, Tag.IndexOf(Chr(0)))
		
		' A zero found flag means no tag matched, so the list keeps one element left as Nothing,
		' which PIServerTagArray's Trim test treats as empty.
		If found = False Then
			Exit Function
		End If
		
		' Use the Lastelement variable as a counter for the number of
		' PI tags added to the array.
		LastElement = LastElement + 1
		
		PITagList(0) = foundtag
		
		' GETNEXT continues the search begun with GETFIRST. The loop ends only when the
		' found flag comes back 0 or an error jumps to the trap, and the return value is the
		' status of the last call.
		Do 
			' Tag may have been cut short on the previous pass, so it is padded back to the 90
			' characters given as slen before the DLL writes into it again.
			Tag = Tag.PadRight(90, Chr(0))
			
            sts = pipt_wildcardsearch(tagmask, GETNEXT, found, Tag, 90, pt, numfound)
            ListPIServerTags = CheckPIStatus(stcall, (sts))
			
			If found = False Then
				Exit Function
			End If
			
			' Use the LastElement variable as a counter for the number of
			' PI tags added to the list
			LastElement = LastElement + 1
			
			' The array grows by one element for each tag found, keeping earlier entries.
			ReDim Preserve PITagList(LastElement)
			
			Dim bytep As Integer
			bytep = Tag.IndexOf(Chr(0))
			' Same cut at the first null as for the first tag.
			If bytep > 0 Then Tag = Tag.Substring(0, 0 + bytep)
			
			PITagList(LastElement) = Tag
			
		Loop 
        Exit Function
        
Error_trapping:
        
        Select Case Err.Number
    
            Case 53
                SaveDebug(Msg(1420) & ": piapi32.dll")
        
            Case 453
                SaveDebug(Msg(1421) & ": " & stcall)
        
        
            Case Else
                SaveDebug(Err.Number & " - " & Err.Description & ": " & stcall)
    
    
        End Select
        
        ListPIServerTags = Err.Number
    
    End Function

	
	''' <summary>
	''' Copies the tag list into a two-dimensional array with one row per tag and a single column,
	''' the shape a grid or sheet range expects.
	''' </summary>
	Public Sub PIServerTagArray(ByRef TagArr2d(,) As String)

        Dim i As Integer
        Dim pitaglist() As String

        ' When CFG.PISDK is non-zero the method returns before touching TagArr2d, so the caller's
        ' array stays as it was.
        If CFG.PISDK <> 0 Then

            Exit Sub

        End If

        pitaglist = {}

        ' From here on, every early exit leaves a 1-by-1 array with an empty cell.
        ReDim TagArr2d(0, 0)

        If ListPIServerTags(pitaglist) <> 0 Then

            Exit Sub

        End If

        ' An empty or unset first entry means the search found nothing, so no rows are written.
        If Trim(pitaglist(0)) = "" Then

            Exit Sub

        End If

        ' UBound(pitaglist) tags give rows 0 to UBound, so 5 tags make a 5-by-1 array.
        ReDim TagArr2d(UBound(pitaglist), 0)

        For i = 0 To UBound(pitaglist)
            TagArr2d(i, 0) = pitaglist(i)
        Next i

    End Sub
	
	''' <summary>
	''' Turns a PIVAL into display text: a negative Status is a digital state, an "I" point shows
	''' Status as its integer, and any other point type shows Value.
	''' </summary>
	Public Function ParsePIVal(ByRef valu As PIVAL, ByRef pttype As String) As String
		If valu.Status < 0 Then
			' The state is stored negated, so Status -3 looks up digital state code 3.
			ParsePIVal = GetDigState(-valu.Status)
		Else
			If pttype = "I" Then
				ParsePIVal = valu.Status.ToString()
			Else
				ParsePIVal = valu.Value.ToString()
			End If
		End If
		
	End Function
	
	
	''' <summary>
	''' Reads the state name into a 12-character null-padded buffer; "" on a non-zero status.
	''' </summary>
	Public Function GetDigState(ByRef code As Integer) As String
		Dim stcall As String
		Dim s As String
		Dim sts As Integer
		
		s = "".PadRight(12,Chr(0))
		
		stcall = "pipt_digstate"
		sts = pipt_digstate(code, s, 12)
        If CheckPIStatus(stcall, (sts)) <> 0 Then
            GetDigState = ""
        Else
            ' The buffer is returned as it is, nulls included, without trimming.
            GetDigState = (s)
        End If
	End Function
	
	''' <summary>
	''' The single-character buffer means the result is one character on success and "" otherwise.
	''' </summary>
	Public Function GetPointSource(ByRef ptno As Integer) As String
		
		Dim stcall As String
		Dim s As String
		Dim sts As Integer
		
		s = "".PadRight(1, Chr(0))
		
		stcall = "pipt_pointsource"
		sts = pipt_pointsource(ptno, s)
        If CheckPIStatus(stcall, (sts)) <> 0 Then
            GetPointSource = ""
        Else
            GetPointSource = (s)
        End If
	End Function
	
	''' <summary>
	''' Returns a one-character type code; elsewhere "D" and "I" are the codes checked, with any
	''' other type handled as a floating value.
	''' </summary>
	Public Function GetPointType(ByRef ptno As Integer) As String
		
		Dim stcall As String
		Dim s As String
		Dim sts As Integer
		
		s = "".PadRight(1, Chr(0))
		
		stcall = "pipt_pointtype"
        sts = pipt_pointtype(ptno, s)
        If CheckPIStatus(stcall, (sts)) <> 0 Then
            GetPointType = ""
        Else
            GetPointType = (s)
        End If
	End Function
	
	
	''' <summary>
	''' Returns the parsed time, or 0 when pitm_parsetime reports a non-zero status; rel is passed
	''' as the reference time reltime.
	''' </summary>
	Public Function ParseTime(ByRef s As String, ByRef rel As Integer) As Integer
		
		Dim stcall As String
		Dim timedate As Integer
		Dim sts As Integer
		
        Dim sltemp As String = "".PadRight(19, Chr(0))
		' The padded buffer is replaced by a character copy of s, so the DLL gets a separate
		' string rather than the caller's.
		sltemp = New String(s.ToCharArray())

		stcall = "pitm_parsetime"
        sts = pitm_parsetime(sltemp, rel, timedate)
        ' 0 doubles as the failure value, so a caller cannot tell a failed parse from a parsed
        ' time of 0.
        If CheckPIStatus(stcall, (sts)) <> 0 Then
            ParseTime = 0
        Else
            ParseTime = timedate
        End If
	End Function
	
	''' <summary>
	''' Fills valu from text and returns 0 on success or 1 after logging why the text does not suit
	''' the point type.
	''' </summary>
	Public Function StringToPIVal(ByRef theString As String, ByRef pttype As String, ByRef valu As PIVAL) As Integer
		
		Dim rvalue As Single
		Dim n As Integer
		
        StringToPIVal = 0

		' A digital state name is tried first; a non-zero result is that state's negated code and
		' wins over any numeric reading.
		valu.Status = GetDigCode(theString)
		If valu.Status <> 0 Then
			valu.Value = 0
		Else
			' A "D" point accepts only state names, so text that is not a state is rejected here.
			If pttype = "D" Then
				SaveDebug("Digital value needed")
                StringToPIVal = 1
			Else

                If Not IsAppSng(theString, rvalue) Then
                    SaveDebug("Numeric value needed")
                    StringToPIVal = 1
                Else
                    valu.Value = rvalue
                    valu.Status = 0
                    ' An "I" point must get a whole number from 0 to 32767: "40" becomes Status 40
                    ' with Value 0, while "12.5" gives n = 12, which differs from 12.5 and is
                    ' rejected.
                    If pttype = "I" Then
                        n = Int(valu.Value)
                        If n <> valu.Value Or n > 32767 Or n < 0 Then
                            SaveDebug("Valid integer value needed")
                            StringToPIVal = 1
                        Else
                            valu.Status = CInt(valu.Value)
                            valu.Value = 0
                        End If
                    End If

                End If


			End If
		End If
	End Function
	
	''' <summary>
	''' Returns the negated code for a known state name, so the result is negative or 0, matching
	''' how PIVAL.Status stores digital states.
	''' </summary>
	Public Function GetDigCode(ByRef theString As String) As Integer
		
		Dim digcode, retval As Integer
		
		retval = pipt_digcode(digcode, theString)
		' For a return of -12 the name is treated as no state at all and 0 is returned; any other
		' return yields -digcode.
		If retval = -12 Then
			GetDigCode = 0
		Else
			GetDigCode = -digcode
		End If
	End Function
	
	''' <summary>
	''' Cancels event notification for the one point that ListenTo registered.
	''' </summary>
	Public Sub StopListening(ByRef ptno As Integer)
		
		Dim stcall As String
        Dim sts As Integer
        Dim cnt1 As Integer

		cnt1 = 1
		
		stcall = "pisn_evmdisestablish"
		sts = pisn_evmdisestablish(cnt1, ptno)
		CheckPIStatus(stcall, (sts))
	End Sub
	
	''' <summary>
	''' Reads at most one pending event; ptno is ByRef and is also written by the DLL, so on return
	''' it names the point the event belongs to.
	''' </summary>
	Public Sub GetEVMexception(ByRef ptno As Integer, ByRef valu As PIVAL)
		
		Dim stcall As String
		Dim sts As Integer
        Dim Counter As Integer

		Counter = 1
		
		sts = pisn_evmexceptions(Counter, ptno, valu.Value, valu.Status, valu.TimeVal)
		
		stcall = "pisn_evmexceptions"
		' Counter comes back as the number of events delivered; ptno is set to 0 on a failed
		' status or when none were delivered, which the caller uses as "no event".
		If CheckPIStatus(stcall, (sts)) <> 0 Or Counter = 0 Then
			ptno = 0
		End If
	End Sub
	
	''' <summary>
	''' Registers one point for event notification, which GetEVMexception then reads.
	''' </summary>
	Public Sub ListenTo(ByRef ptno As Integer)
		
		Dim stcall As String
        Dim sts As Integer
        Dim i As Integer

		i = 1
		
        stcall = "pisn_evmestablish"
        sts = pisn_evmestablish(i, ptno)
        CheckPIStatus(stcall, (sts))
	End Sub
	
	''' <summary>
	''' Formats into a 19-character null-padded buffer and returns it untrimmed.
	''' </summary>
	Public Function FormatTime(ByRef pitime As Integer) As String
		Dim timestring As String
		
		timestring = "".PadRight(19, Chr(0))
        pitm_formtime(pitime, timestring, Len(timestring))
		FormatTime = timestring
	End Function
	
	
End Module
End Namespace
