Imports System.IO
Imports System.Xml

Namespace Torlafen.Net
Module M23_XML

    ''' <summary>
    ''' Element names of one User record, in the order the value arrays in IsWholeUserSaved and
    ''' IsUserParSaved2 are built, so index i of each array fills the element named here at index i;
    ''' reordering this array without those arrays writes values under the wrong names.
    ''' </summary>
    Private G_UserPar As String() = {"ID", "DSC", "LNG", "RNK", "PSW"}
    '----------------- Image
    Private G_ImagePar As String() = {"ID", "DESCR", "WPX", "HPX", "BYTES"}

    ''' <summary>
    ''' Writes a declaration, a comment and an empty root element, so later XPath reads and child
    ''' appends have a root to start from; XmlDocument.Save replaces any file already at strFile.
    ''' </summary>
    Public Sub CreateXML(strFile As String, strComment As String, strRootName As String)

        Dim doc = New XmlDocument
        Dim xmlDeclaration As XmlProcessingInstruction
        xmlDeclaration = doc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        doc.AppendChild(xmlDeclaration)
        Dim xmlComment = doc.CreateComment(strComment)
        doc.AppendChild(xmlComment)
        Dim xmlFirst = doc.CreateElement(strRootName)
        doc.AppendChild(xmlFirst)
        doc.Save(strFile)
        doc = Nothing

    End Sub

    Public Sub ReadOneText_XML(strRootName As String, Lang As Integer, Row As Integer, ByRef strText As String)
        'Read one text 

        Const cText = "Text"
        Const cLang = "Lang"
        Const cID = "ID"
        Dim xDoc As XmlDocument

        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(PathTo.Data & "RTEXTS.XML")

        Dim strRow As String
        Dim strLang As String
        strRow = Row.ToString.Trim
        strLang = Lang.ToString.Trim
        Dim strPath As String
        strPath = "/Texts/Text[@ID='" & strRow & "']/Lang[@ID='" & strLang & "']"

        strText = GetSingleNodeXML(xDoc, strPath)

        xDoc = Nothing

    End Sub

    ''' <summary>
    ''' Read the first attribute of each Node.
    ''' </summary>
    Public Sub ReadAllTexts_XML(strFileXML As String, ByRef LangMat As String(,))

        Const cRow = "ID"
        Const cText = "Text"
        Const cLang = "Lang"
        Dim xDoc As XmlDocument

        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(strFileXML)

        ' Five language slots (0 to 4) and one row to start with; TraverseTreeXML widens the
        ' second dimension as it meets higher Text IDs, and Lang IDs above 4 are dropped.
        ReDim LangMat(4, 0)
        TraverseTreeXML(xDoc, cText, cLang, cRow, LangMat, 0, 0)
        ' A text the file holds in language 0 only is shown in that language whatever the user chose.
        For Row As Integer = 0 To UBound(LangMat, 2)
            For Lang As Integer = 1 To UBound(LangMat, 1)
                If LangMat(Lang, Row) Is Nothing Then LangMat(Lang, Row) = LangMat(0, Row)
            Next
        Next

        xDoc = Nothing

    End Sub

    ''' <summary>
    ''' Only changes xDoc in memory; the caller must save it. Returns False when an ID is blank or a
    ''' path does not parse, and True otherwise, even if a node could not be added.
    ''' </summary>
    Public Function WriteAllTexts_XML(ByRef xDoc As XmlDocument, strRow As String, strLang As String, strText As String) As Boolean

        strRow = (strRow & "").Trim
        strLang = (strLang & "").Trim
        If strRow = "" Then Return False
        If strLang = "" Then Return False
        Dim strPath2, strPath3 As String
        ' XPathLiteral quotes the IDs, so a value holding a quote still gives a well-formed
        ' predicate.
        strPath2 = "//Text[@ID=" & XPathLiteral(strRow) & "]"
        strPath3 = strPath2 & "//Lang[@ID=" & XPathLiteral(strLang) & "]"
        If Not IsProperNameXML(xDoc, strPath2) Then Return False
        If Not IsProperNameXML(xDoc, strPath3) Then Return False

        ' An existing Lang text is removed and then added again below, so a write always replaces
        ' the text instead of adding a second Lang with the same ID.
        If IsNodePresentXML(xDoc, strPath3) Then
            DeleteChildNodeXML(xDoc, strPath2, "Lang[@ID=" & XPathLiteral(strLang) & "]")
        End If
        If Not IsNodePresentXML(xDoc, strPath2) Then
            ' A missing Text row is appended under the root Texts element with an empty body; the
            ' Lang child is then added beneath it in the next step.
            AddChildAttributeXML(xDoc, "Texts", "Text", "", "ID", strRow)
        End If
        If Not IsNodePresentXML(xDoc, strPath3) Then
            AddChildAttributeXML(xDoc, strPath2, "Lang", strText, "ID", strLang)
        End If

        Return True

    End Function

    Public Sub CreateUsersXML(strFileXML As String)
        If Not File.Exists(strFileXML) Then
            Dim Comment = "List of application users"
            Dim RootName = "Users"
            CreateXML(strFileXML, Comment, RootName)
        End If
    End Sub

    ''' <summary>
    ''' Returns False without loading anything when the name is empty or RUSERS.XML is missing. A
    ''' User record is matched by its ID child element, not by an attribute as Text rows are.
    ''' </summary>
    Public Function IsUserPresent(strUsr As String) As Boolean

        If strUsr = "" Then Return False
        If Not FilePresent(PathTo.User & "RUSERS.XML") Then Return False

        Dim strPath As String
        strPath = "/Users/User[ID=" & XPathLiteral(strUsr) & "]"

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(PathTo.User & "RUSERS.XML")

        If Not IsProperNameXML(xDoc, strPath) Then Return False
        If Not IsNodePresentXML(xDoc, strPath) Then Return False

        'Finally, set the value 
        xDoc = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Controls if user name UserName and password PasswordD are confirmed.
    ''' </summary>
    Public Function IsUserConfirmed(ByVal UserName As String, PasswordD As String, ByRef Rank As String, ByRef Lang As String) As Boolean

        Rank = "1"
        Lang = "0"
        UserName = (UserName & "").ToUpper.Trim

        '1. Controls that name is not empty (arg's integrity control)
        If UserName = "" Then Return False

        'Load the XML document
        MakeUsersReady()

        'Read the user UserDesc, UserLang and UserRank
        Dim UserDesc As String = ""
        Dim UserLang As String = ""
        Dim UserRank As String = ""
        ' DSC, LNG and RNK are read for their values only; a missing element leaves the local as
        ' "".
        If IsUserParRead(UserName, "DSC", UserDesc) Then
        End If
        If IsUserParRead(UserName, "LNG", UserLang) Then
        End If
        If IsUserParRead(UserName, "RNK", UserRank) Then
        End If

        'Read and decode the password
        Dim PassE As String = ""
        Dim PassD As String = ""
        If IsUserPassRead(UserName, PassE, PassD) Then
            ' The typed password is compared with the stored one after GetCodedBF has been applied
            ' to it in mode "D", so the file holds only the form GetCodedBF gives in mode "E".
            If PasswordD = PassD Then
                ' ADMIN always gets rank 7 whatever the file says; any other user with no RNK gets
                ' rank 1.
                If UserName = "ADMIN" Then
                    UserRank = "7"
                ElseIf UserRank = "" Then
                    UserRank = "1"
                Else
                    'UserRank is read
                    UserRank = UserRank
                End If
                USR.ID = UserName
                USR.Desc = UserDesc
                ' Val turns a missing or non-numeric LNG into 0, while the ByRef Lang below
                ' receives the raw string, which may be "".
                USR.Lang = Val(UserLang)
                USR.Rank = UserRank
                USR.Pass = PassE
                Rank = UserRank
                Lang = UserLang
                ' Writes the login to the log book and sets the rights in RGT and G_PrivTasks from
                ' the USR values set just above, so it must run after them.
                AcceptRegistration()
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Logs a user in without a prompt, and only when RECON.LIC exists in the application folder.
    ''' The name comes from WhoAmI, and the stored password is read and passed back to ConfirmUser,
    ''' so any user with a readable password is confirmed.
    ''' </summary>
    Public Sub TryRecognizeUser()

        Dim uw As String = ""
        Dim ul As String = ""
        Dim ur As String = ""
        Dim up As String = ""

        If String.IsNullOrEmpty(PathTo.App) Then PathTo.App = App_StartupPath()
        ' The path pieces below are joined with no separator, so the folder must end with a
        ' backslash.
        If Not PathTo.App.EndsWith("\") Then PathTo.App &= "\"

        Dim Path_RECON_LIC As String = PathTo.App & "RECON.LIC"
        SaveDebug("TryRecognizeUser, LIC ", Path_RECON_LIC)
        If File.Exists(Path_RECON_LIC) Then
            uw = WhoAmI("")
            PathTo.User = PathTo.App & "USER\"
            PathTo.Conf = PathTo.App & "CONF\"
            MakeUsersReady()
            If IsUserPassRead(uw, "", up) Then
                ConfirmUser(uw, up, ul, ur)
                SaveDebug("TryRecognizeUser, User ", uw & " confirmed")
            End If
        End If

    End Sub

    ''' <summary>
    ''' The user file is created first when it is missing, so IsUserConfirmed always has a file to
    ''' read.
    ''' </summary>
    Public Sub ConfirmUser(username As String, ByRef UserPass As String, ByRef UserRank As String, ByRef UserLang As String, Optional ByRef blnSuccess As Boolean = False)

        blnSuccess = False

        If Not File.Exists(PathTo.User & "RUSERS.XML") Then
            MakeUsersReady()
        End If

        blnSuccess = IsUserConfirmed(username, UserPass, UserRank, UserLang)
        If blnSuccess Then
            ' USR is set here from the name as passed, not from the upper-cased form
            ' IsUserConfirmed stored.
            USR.ID = username
            USR.Pass = USR.Pass
            USR.Lang = Val(UserLang)
            USR.Rank = UserRank
            ' Sets the user's folders first, because USR.CFG is built from PathTo.UserDir.
            DefSubdirsForUserDir()
            USR.CFG = PathTo.UserDir & "RUSER.CFG"
        End If
        ' On a failed login this still copies USR.Lang into CFG when USR already held the same
        ' name.
        If USR.ID = username Then
            CFG.Lang = USR.Lang
        End If

    End Sub

    ''' <summary>
    ''' When RUSERS.XML is missing, IsUserParRead has MakeUsersReady prepare it; if a password can
    ''' then be read for the user, this returns False, otherwise it reads the whole record.
    ''' </summary>
    Public Function IsWholeUserRead(strUsr As String) As Boolean

        If strUsr = "" Then Return False

        If Not File.Exists(PathTo.User & "RUSERS.XML") Then
            'READ the user's PASSWORD 
            Dim Pass As String = ""

            If IsUserParRead(strUsr, "PSW", Pass) Then
                Return False
            End If
        End If
        Return IsWholeUserRead2(strUsr)

    End Function

    ''' <summary>
    ''' Every field of USR is overwritten, so a user who is not found leaves USR with empty fields
    ''' and language 0. Returns True only when the ID read back equals strUsr.
    ''' </summary>
    Public Function IsWholeUserRead2(strUsr As String) As Boolean

        If strUsr = "" Then Return False

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(PathTo.User & "RUSERS.XML")

        Dim strPath As String
        strPath = "/Users/User[ID=" & XPathLiteral(strUsr) & "]"

        Dim arrPars As String() = G_UserPar
        Dim strPath2 As String
        Dim strValue As String

        For i As Integer = 0 To arrPars.GetUpperBound(0)
            ' For user "BOB" and index 2 this gives /Users/User[ID='BOB']/LNG; a missing element
            ' reads as "".
            strPath2 = strPath & "/" & arrPars(i)
            strValue = GetSingleNodeXML(xDoc, strPath2)
            Select Case arrPars(i)
                Case "ID"
                    USR.ID = strValue
                Case "DSC"
                    USR.Desc = strValue
                Case "LNG"
                    USR.Lang = Val(strValue)
                Case "RNK"
                    USR.Rank = strValue
                Case "PSW"
                    Dim strPassD As String
                    ' The stored PSW value goes through GetCodedBF in mode "D", so USR.Pass holds
                    ' the decoded form here, while IsUserConfirmed stores the encoded form.
                    strPassD = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strValue, "D")
                    USR.Pass = strPassD
            End Select
        Next

        xDoc = Nothing
        Return strUsr = USR.ID

    End Function

    ''' <summary>
    ''' Creates the user file on first use, then delegates; strVal is "" whenever False is returned.
    ''' </summary>
    Public Function IsUserParRead(strUsr As String, strPar As String, ByRef strVal As String) As Boolean

        If strUsr = "" Then Return False

        'Load the XML document
        If Not File.Exists(PathTo.User & "RUSERS.XML") Then
            MakeUsersReady()
        End If
        Return IsUserParRead2(strUsr, strPar, strVal)

    End Function

    ''' <summary>
    ''' True only when a stored password exists and GetCodedBF in mode "D" returns non-empty text.
    ''' strPassE receives the stored form and strPassD the decoded one.
    ''' </summary>
    Public Function IsUserPassRead(strUsrNm As String, ByRef strPassE As String,
                                   Optional ByRef strPassD As String = "") As Boolean

        strPassD = ""
        strPassE = ""
        If IsUserParRead(strUsrNm, "PSW", strPassE) Then
            ' The key is set before each decode here.
            SetBlowKey("BLOWFISH_KEY_PLACEHOLDER", False)
            strPassD = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", strPassE, "D")
        End If
        Return strPassD <> ""

    End Function

    ''' <summary>
    ''' strPar is put into the path unquoted, so it must be a plain element name such as those in
    ''' G_UserPar. A value of spaces only counts as not read.
    ''' </summary>
    Public Function IsUserParRead2(strUsr As String, strPar As String, ByRef strVal As String) As Boolean

        strVal = ""
        If strUsr = "" Then Return False

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(PathTo.User & "RUSERS.XML")

        Dim strPath As String
        strPath = "/Users/User[ID=" & XPathLiteral(strUsr) & "]/" & strPar
        'Read it
        strVal = GetSingleNodeXML(xDoc, strPath)
        xDoc = Nothing
        Return strVal.Trim <> ""

    End Function

    ''' <summary>
    ''' Writes the ADMIN record only when no ADMIN password is stored yet, so an existing ADMIN is
    ''' never overwritten. USR is used as a scratch record and restored from a clone afterwards.
    ''' </summary>
    Public Function IsWholeAdminSaved() As Boolean

        Dim UsrOld As New TypeUsr
        Dim ok As Boolean
        'Save the current user
        UsrOld = CType(CloneObj(USR), TypeUsr)

        USR.ID = "ADMIN"
        USR.Desc = "Administrator"
        ' USR.Lang is not set, so ADMIN is saved with the current user's language.
        USR.Rank = "7"
        SetBlowKey("BLOWFISH_KEY_PLACEHOLDER", False)
        ' The default password is stored as the output of GetCodedBF in mode "E", matching what
        ' IsUserPassRead decodes.
        USR.Pass = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", "ADMIN", "E") 'ADMIN
        ok = False
        ' The empty literal fills the ByRef argument, so the value read is thrown away; only the
        ' True/False result matters.
        If Not IsUserParRead(USR.ID, "PSW", "") Then
            ok = IsWholeUserSaved(PathTo.User & "RUSERS.XML", USR)
        End If

        'Do not rewrite the current user !!!
        USR = CType(CloneObj(UsrOld), TypeUsr)

        Return ok

    End Function

    ''' <summary>
    ''' Inserts the user when no record with that ID exists, or updates it in place; any missing
    ''' field elements are appended. Pass is written exactly as given, so callers must pass the
    ''' encoded form. Returns False only for an empty ID or a path that does not parse.
    ''' </summary>
    Public Function IsWholeUserSaved(pathXML As String, utpUsr As TypeUsr) As Boolean

        Dim ID As String = utpUsr.ID.Trim
        If ID = "" Then Return False

        Dim DSC As String = utpUsr.Desc
        Dim LNG As String = utpUsr.Lang.ToString
        Dim RNK As String = utpUsr.Rank
        Dim PSW As String = utpUsr.Pass

        Dim strPath As String
        ' Only the first matching record is updated; duplicates are left alone.
        strPath = "/Users/User[ID=" & XPathLiteral(ID) & "]"

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(pathXML)

        If Not IsProperNameXML(xDoc, strPath) Then Return False

        Dim blnUserPS As Boolean

        blnUserPS = IsNodePresentXML(xDoc, strPath)

        Dim OneUserR As XmlElement
        Dim ElemUserP As XmlElement

        Dim arrPars As String() = G_UserPar
        Dim arrVals As String() = {ID, DSC, LNG, RNK, PSW}
        If Not blnUserPS Then
            OneUserR = AddChildNodeXML2(xDoc, "/Users", "User", "")
            For i As Integer = 0 To arrPars.GetUpperBound(0)
                ElemUserP = InsertTextNodeXML(xDoc, OneUserR, arrPars(i), arrVals(i))
            Next
        Else
            OneUserR = CType(xDoc.SelectSingleNode(strPath), XmlElement)
            For i As Integer = 0 To arrPars.GetUpperBound(0)
                ElemUserP = CType(OneUserR.SelectSingleNode(arrPars(i)), XmlElement)
                If ElemUserP IsNot Nothing Then
                    ElemUserP.InnerText = arrVals(i)
                Else
                    ElemUserP = InsertTextNodeXML(xDoc, OneUserR, arrPars(i), arrVals(i))
                End If
            Next
        End If
        xDoc.Save(pathXML)

        'Finally, set the value 
        xDoc = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Sets one field of a user and saves the file. A user who is not found is created with ID,
    ''' empty DSC, the current CFG.Lang, and empty RNK and PSW. The result is whether strVal is
    ''' non-blank, not whether the write happened: a blank value is still saved and still returns
    ''' False.
    ''' </summary>
    Public Function IsUserParSaved2(strUsr As String, strPar As String, strVal As String) As Boolean

        If strUsr = "" Then Return False

        Dim strPath, strPath2 As String
        strPath = "/Users/User[ID=" & XPathLiteral(strUsr) & "]"
        strPath2 = strPath & "/" & strPar

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(PathTo.User & "RUSERS.XML")

        If Not IsProperNameXML(xDoc, strPath) Then Return False
        If Not IsProperNameXML(xDoc, strPath2) Then Return False

        Dim blnUserPS, blnParPS As Boolean

        blnUserPS = IsNodePresentXML(xDoc, strPath)
        blnParPS = IsNodePresentXML(xDoc, strPath2)

        Dim OneUserR As XmlElement
        Dim ElemUserP As XmlElement

        If Not blnUserPS Then
            OneUserR = AddChildNodeXML2(xDoc, "/Users", "User", "")
            Dim arrPars As String() = G_UserPar
            Dim arrVals As String() = {strUsr, "", CFG.Lang.ToString, "", ""}
            For i As Integer = 0 To arrPars.GetUpperBound(0)
                ElemUserP = InsertTextNodeXML(xDoc, OneUserR, arrPars(i), arrVals(i))
            Next
            ' The new record already holds every G_UserPar element, so the branch below can set
            ' the element in place instead of appending a second one.
            blnParPS = True
        Else
            OneUserR = CType(xDoc.SelectSingleNode(strPath), XmlElement)
        End If

        If blnParPS Then
            ElemUserP = CType(OneUserR.SelectSingleNode(strPar), XmlElement)
            ElemUserP.InnerText = strVal
        Else
            ElemUserP = InsertTextNodeXML(xDoc, OneUserR, strPar, strVal)
        End If
        xDoc.Save(PathTo.User & "RUSERS.XML")

        'Finally, set the value 
        xDoc = Nothing
        Return strVal.Trim <> ""

    End Function

    ''' <summary>
    ''' The ADMIN check compares the exact string, before any XPath lookup. When ShowMessage is
    ''' False, no question is asked and the record is removed directly.
    ''' </summary>
    Public Function IsWholeUserDeleted(strUsr As String, Optional ShowMessage As Boolean = True) As Boolean

        If strUsr = "" Then Return False
        If strUsr = "ADMIN" Then
            If ShowMessage Then
                ErrBeep()
                MsgBox("Can't delete the user ADMIN !", MsgBoxStyle.Exclamation)
            End If
            Return False
        End If

        Dim strPath As String
        strPath = "/Users/User[ID=" & XPathLiteral(strUsr) & "]"

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        xDoc.Load(PathTo.User & "RUSERS.XML")

        If Not IsProperNameXML(xDoc, strPath) Then Return False
        If Not IsNodePresentXML(xDoc, strPath) Then Return False

        Dim xmlNode As XmlElement
        xmlNode = CType(xDoc.SelectSingleNode(strPath), XmlElement)
        If xmlNode Is Nothing Then Return False
        If ShowMessage Then
            If MsgBox("Really delete the user " & strUsr & " ?",
                MsgBoxStyle.Question Or vbYesNo) <> vbYes Then Return False
        End If
        ' RemoveAll clears the children and attributes, and RemoveChild then detaches the element
        ' from Users before the save.
        xmlNode.RemoveAll()
        xmlNode.ParentNode.RemoveChild(xmlNode)
        xDoc.Save(PathTo.User & "RUSERS.XML")

        'Finally, set the value 
        xDoc = Nothing
        Return True

    End Function

    Public Sub AcceptRegistration()

        ' Msg(1366, 0) supplies the heading written before the log line.
        Dim strMsg As String = Msg(1366, 0)
        'Open the LOG BOOK file
        If String.IsNullOrEmpty(PathTo.LogBook) Then
            PathTo.LogBook = PathTo.App & "LOGBOOK\"
        End If
        ' The log file name stem is today's date as yyyyMMdd with the .USR extension, which is why
        ' KillUSR can sort the names by date.
        Info_PrintToFile(strMsg & ": ", PathTo.LogBook, (Format(Date.Today, "yyyyMMdd")), ".USR")

        RGT.Admin = UCase(Trim(USR.ID)) = "ADMIN"
        ' Val gives 0 for an empty or non-numeric rank, so such a user counts as rank 0 here.
        RGT.UserRank = Val(USR.Rank)

        If IsNothing(PathTo.LogBook) OrElse PathTo.LogBook = "" Then PathTo.LogBook = App_StartupPath() & "\LOGBOOK\"
        KillUSR(PathTo.LogBook)

        ' Ranks 3 and below get the privileged tasks: rank "2" gives True, while ADMIN with rank 7
        ' gives False.
        G_PrivTasks = RGT.UserRank <= 3

        DefResultFiles(WRK.Path, WRK.JustName)

    End Sub

    ''' <summary>
    ''' Keeps only the last ten .USR files in name order. With 15 files the upper bound is 14, so
    ''' indices 0 to 4 (five files) are removed; with ten or fewer the loop does not run.
    ''' </summary>
    Public Sub KillUSR(Cesta As String)
        'USR-files older than 10 days are deleted
        'ONLY IN LOGBOOK

        Dim colF As String()

        ' A missing folder or a failed delete jumps to the end and stops the cleanup quietly.
        On Error GoTo L0
        colF = Directory.GetFiles(Cesta, "*.USR", SearchOption.TopDirectoryOnly)
        Array.Sort(colF)
        For i As Integer = 0 To colF.GetUpperBound(0) - 10
            KillFile(colF(i))
        Next
L0:

    End Sub

    ''' <summary>
    ''' Opens RIMAG.XML for read and write while letting others share it. The stream is closed on
    ''' each early return and at the end. The result follows Err.Number, so any error raised after
    ''' On Error is shown and returns False.
    ''' </summary>
    Public Function IsWholeImageDeleted(strImage As String, Optional ShowMessage As Boolean = True) As Boolean

        If strImage = "" Then Return False

        Dim strPath As String
        strPath = "/Imags/Imag[ID=" & XPathLiteral(strImage) & "]"

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        Dim fin As New FileStream(PathTo.Conf & "RIMAG.XML", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)

        xDoc.Load(fin)

        Dim xmlNode As XmlElement
        ' Only the first Imag with this ID is removed.
        xmlNode = CType(xDoc.SelectSingleNode(strPath), XmlElement)
        If xmlNode Is Nothing Then
            fin.Close()
            Return False
        End If
        If ShowMessage Then
            If MsgBox("Really delete image " & strImage & " ?",
                MsgBoxStyle.Question Or vbYesNo) <> vbYes Then
                fin.Close()
                Return False
            End If
        End If
        xmlNode.RemoveAll()
        xmlNode.ParentNode.RemoveChild(xmlNode)
        On Error GoTo L0
        fin.Seek(0, SeekOrigin.Begin)

        'Delete the previous contents of the file
        fin.SetLength(0)
        xDoc.Save(fin)

L0:
        fin.Close()
        fin.Dispose()
        xDoc = Nothing
        If Err.Number <> 0 Then ShowErrorVBW("IsWholeImageDeleted", "")
        Return Err.Number = 0

    End Function

    ''' <summary>
    ''' Always appends a new Imag record and never checks for an existing ID, so two calls with the
    ''' same ID leave two records; update and delete act on the first.
    ''' </summary>
    Public Function IsWholeImageInserted(strImage As String, strDesc As String, strWPX As String,
                                         strHPX As String, strBytes As String) As Boolean

        If strImage = "" Then Return False

        Dim strPath As String
        strPath = "/Imags/Imag[ID='" & strImage & "']"

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        Dim fin As New FileStream(PathTo.Conf & "RIMAG.XML", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)

        xDoc.Load(fin)

        Dim OneImagR As XmlElement
        Dim ElemImagP As XmlElement

        Dim arrPars As String() = G_ImagePar
        Dim arrVals As String() = {strImage, strDesc, strWPX, strHPX, strBytes}
        ' If the Imags root is missing, OneImagR is Nothing and InsertTextNodeXML returns Nothing
        ' for each field, so the file is rewritten unchanged.
        OneImagR = AddChildNodeXML2(xDoc, "/Imags", "Imag", "")
        For i As Integer = 0 To arrPars.GetUpperBound(0)
            ElemImagP = InsertTextNodeXML(xDoc, OneImagR, arrPars(i), arrVals(i))
        Next
        On Error GoTo L0
        fin.Seek(0, SeekOrigin.Begin)

        'Delete the previous contents of the file
        fin.SetLength(0)
        xDoc.Save(fin)

L0:
        fin.Close()
        fin.Dispose()
        xDoc = Nothing
        If Err.Number <> 0 Then ShowErrorVBW("IsWholeImageInserted", "")
        Return Err.Number = 0

    End Function

    ''' <summary>
    ''' Returns False without writing when no Imag has this ID. Existing fields are overwritten, and
    ''' missing ones are appended in G_ImagePar order.
    ''' </summary>
    Public Function IsWholeImageUpdated(strImage As String, strDesc As String, strWPX As String,
                                        strHPX As String, strBytes As String) As Boolean

        If strImage = "" Then Return False

        Dim strPath As String
        strPath = "/Imags/Imag[ID=" & XPathLiteral(strImage) & "]"

        Dim xDoc As XmlDocument
        xDoc = New XmlDocument

        'Load the XML document
        Dim fin As New FileStream(PathTo.Conf & "RIMAG.XML", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)

        xDoc.Load(fin)

        Dim OneImagR As XmlElement
        Dim ElemImagP As XmlElement

        Dim arrPars As String() = G_ImagePar
        Dim arrVals As String() = {strImage, strDesc, strWPX, strHPX, strBytes}

        OneImagR = CType(xDoc.SelectSingleNode(strPath), XmlElement)
        If OneImagR Is Nothing Then
            fin.Close()
            Return False
        End If
        For i As Integer = 0 To arrPars.GetUpperBound(0)
            ElemImagP = CType(OneImagR.SelectSingleNode(arrPars(i)), XmlElement)
            If ElemImagP IsNot Nothing Then
                ElemImagP.InnerText = arrVals(i)
            Else
                ElemImagP = InsertTextNodeXML(xDoc, OneImagR, arrPars(i), arrVals(i))
            End If
        Next

        On Error GoTo L0
        fin.Seek(0, SeekOrigin.Begin)

        'Delete the previous contents of the file
        fin.SetLength(0)
        xDoc.Save(fin)

L0:
        fin.Close()
        fin.Dispose()
        xDoc = Nothing
        If Err.Number <> 0 Then ShowErrorVBW("IsWholeImageUpdated", "")
        Return Err.Number = 0

    End Function

    ''' <summary>
    ''' Walks the tree depth first. intText is passed by value, so the ID of the nearest strParent
    ''' element flows down to its strChild elements. Arr2D(language, row) then receives each child's
    ''' text.
    ''' </summary>
    Public Sub TraverseTreeXML(xNode As XmlNode, strParent As String, strChild As String, strAttrName As String,
        ByRef Arr2D As String(,), intText As Integer, intLevel As Integer)

        Dim strText As String
        Dim intAttr As Integer
        Dim attNode As XmlAttribute
        Dim xAttNode As XmlNode = Nothing
        Dim strNm As String

        strNm = xNode.Name

        Select Case strNm

            Case strParent

                xAttNode = xNode.Attributes.GetNamedItem(strAttrName)
                If xAttNode IsNot Nothing Then
                    attNode = CType(xAttNode, XmlAttribute)
                    intText = CInt(attNode.Value)
                    ' Only the last dimension of an array can grow with ReDim Preserve, so rows
                    ' lie in dimension 1. With width 1 and Text ID 7, the array becomes (4, 7).
                    If intText > Arr2D.GetLength(1) - 1 Then
                        ReDim Preserve Arr2D(Arr2D.GetLength(0) - 1, intText)
                    End If
                End If

            Case strChild

                xAttNode = xNode.Attributes.GetNamedItem(strAttrName)
                If xAttNode IsNot Nothing Then
                    attNode = CType(xAttNode, XmlAttribute)
                    intAttr = CInt(attNode.Value)
                    ' A Lang ID outside 0 to the first upper bound is skipped, so the five-slot
                    ' width set by ReadAllTexts_XML limits the languages kept.
                    If intAttr > Arr2D.GetLength(0) - 1 Then Exit Select
                    If intAttr < 0 Then Exit Select
                    strText = xNode.InnerText
                    Arr2D(intAttr, intText) = strText
                End If

            Case Else

        End Select

        'Recursive Call to itself for each child node
        If xNode.HasChildNodes Then
            For Each xAttNode In xNode.ChildNodes
                TraverseTreeXML(xAttNode, strParent, strChild, strAttrName, Arr2D, intText, intLevel + 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' True when the expression evaluates without an exception, whether or not it matches a node.
    ''' </summary>
    Public Function IsProperNameXML(ByRef xDoc As XmlDocument, strNodeName As String) As Boolean
        Try
            Dim xNode As XmlNode = xDoc.SelectSingleNode(strNodeName)
            Return True
        Catch
            Return False
        End Try
    End Function

    'On TRUE, the file has the Node strNodeName.
    Public Function IsNodePresentXML(ByRef xDoc As XmlDocument, strNodeName As String) As Boolean

        Dim xNode As XmlNode = Nothing
        Try
            xNode = xDoc.SelectSingleNode(strNodeName)
        Catch
        End Try
        Return xNode IsNot Nothing

    End Function

    ''' <summary>
    ''' Returns the new element, or Nothing when the parent path matches nothing. A match that is
    ''' not an element leaves xParent as Nothing, and InsertTextNodeXML then returns Nothing.
    ''' </summary>
    Public Function AddChildNodeXML2(ByRef xDoc As XmlDocument, strParentName As String, strChildName As String, strChildText As String) As XmlElement

        Dim xNode As XmlNode
        Dim xParent As XmlElement = Nothing
        Try
            xNode = xDoc.SelectSingleNode(strParentName)
            If xNode IsNot Nothing Then
                If TypeOf xNode Is XmlElement Then
                    xParent = CType(xNode, XmlElement)
                End If
                Return InsertTextNodeXML(xDoc, xParent, strChildName, strChildText)
            End If
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes only the first child matching strChildName. A missing parent does nothing; a missing
    ''' child or a non-element parent raises an exception that is caught and dropped.
    ''' </summary>
    Public Sub DeleteChildNodeXML(xDoc As XmlDocument, strParentName As String, strChildName As String)

        Dim xNode As XmlNode
        Dim xParent As XmlElement = Nothing
        Try
            xNode = xDoc.SelectSingleNode(strParentName)
            If xNode IsNot Nothing Then
                If TypeOf xNode Is XmlElement Then
                    xParent = CType(xNode, XmlElement)
                End If
                xParent.RemoveChild(xParent.SelectSingleNode(strChildName))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The child is appended with its text first, and then the attribute is set on it; any failure
    ''' is dropped silently.
    ''' </summary>
    Public Sub AddChildAttributeXML(xDoc As XmlDocument, strParentName As String, strChildName As String,
                                    strChildText As String, strAttrName As String, strAttrText As String)

        Dim xNode As XmlNode
        Dim xParent As XmlElement = Nothing
        Dim xChild As XmlElement

        Try
            xNode = xDoc.SelectSingleNode(strParentName)
            If xNode IsNot Nothing Then
                If TypeOf xNode Is XmlElement Then
                    xParent = CType(xNode, XmlElement)
                End If
                xChild = InsertTextNodeXML(xDoc, xParent, strChildName, strChildText)
                xChild.SetAttribute(strAttrName, strAttrText)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Appends an element holding one text node as the last child of xNode; an empty strText still
    ''' creates an empty text node. An exception, such as a Nothing parent, gives Nothing.
    ''' </summary>
    Private Function InsertTextNodeXML(ByRef xDoc As XmlDocument, xNode As XmlNode,
                                       strTag As String, strText As String) As XmlElement
        Dim newchild As XmlElement

        Try
            Dim xElement As XmlNode = xDoc.CreateElement(strTag)
            xElement.AppendChild(xDoc.CreateTextNode(strText))
            xNode.AppendChild(xElement)
            newchild = CType(xElement, XmlElement)
            Return newchild
        Catch ex As Exception
            newchild = Nothing
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Quotes a value as an XPath literal: single quotes by default, double quotes when the value
    ''' holds a single quote. When it holds both, concat is used: a'b"c becomes
    ''' concat('a',"'",'b"c').
    ''' </summary>
    Private Function XPathLiteral(strValue As String) As String
        Dim s As String = strValue & ""
        If Not s.Contains("'") Then Return "'" & s & "'"
        If Not s.Contains("""") Then Return """" & s & """"
        Return "concat('" & s.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' Returns "" when nothing matches; InnerText joins the text of all descendants. There is no
    ''' Try here, so a malformed path throws to the caller.
    ''' </summary>
    Public Function GetSingleNodeXML(xDoc As XmlDocument, strNodeName As String) As String

        Dim xNode As XmlNode
        Dim strValue As String = ""

        xNode = xDoc.SelectSingleNode(strNodeName)
        If xNode IsNot Nothing Then
            strValue = xNode.InnerText
        End If
        Return strValue

    End Function

End Module
End Namespace
