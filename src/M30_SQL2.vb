Namespace Torlafen.Net
''' <summary>
''' Builds SQL statement text for a database of chemical components, elements and mixes, and returns
''' it for a caller to execute. The intPart argument selects the table. In the mix functions, 0 is
''' CHEMCOMP and 1 is MIX. In the data functions, 0 is CHEMCOMP or CHEMELEM (chosen by blnComps), 1
''' is ELEM, 3 VAPORCP, 4 CRIT, 5 FHEAT and 6 PETRO, while 2 calls ErrBeep and yields an empty
''' string. Child rows link to a component through IDX equal to CHEMCOMP.COUNT, with IDX2 as a
''' second key in MIX and ELEM. Text values pass through SqlText, but keys and numbers are
''' concatenated as given, so callers must pass them already formatted as SQL literals.
''' </summary>
Module M30_SQL2

#Region "Basic"

  ''' <summary>
  ''' Joins components to FHEAT on COUNT=IDX and keeps only TYPE 0 components with a non-null HEAT.
  ''' DISTINCT collapses a component with several FHEAT rows into one NAME,CAS pair.
  ''' </summary>
  Public Function GetCompsWithFHeatSQL() As String

    Dim strSQL As String

    strSQL = "SELECT DISTINCT CC.NAME,CC.CAS " &
            "FROM CHEMCOMP CC,FHEAT F " &
            "WHERE NOT F.HEAT IS NULL AND CC.TYPE=0 AND CC.COUNT=F.IDX " &
            "ORDER BY CC.NAME "

    Return strSQL

  End Function

  Public Function GetAllCompsSQL() As String

    Dim strSQL As String

    strSQL = "SELECT NAME,CAS FROM CHEMCOMP ORDER BY NAME "


    Return strSQL

  End Function
  ''' <summary>
  ''' Rows with a null TYPE are dropped as well, because a comparison with null is not true in SQL.
  ''' </summary>
  Public Function GetAllNonMixsSQL() As String

    Dim strSQL As String

    strSQL = "SELECT NAME,CAS " &
             "FROM CHEMCOMP " &
             "WHERE TYPE <> -1 ORDER BY NAME "


    Return strSQL

  End Function

  Public Function GetElemsSQL() As String

    Dim strSQL As String

    strSQL = "SELECT ID,NAME FROM CHEMELEM ORDER BY ID "

    Return strSQL

  End Function

  ''' <summary>
  ''' Doubles each apostrophe so the value can sit inside a single-quoted literal, turning it's into
  ''' it''s. Nothing becomes an empty string, so the caller still forms a valid ''. The callers add
  ''' the surrounding quotes.
  ''' </summary>
  Private Function SqlText(ByVal strVal As String) As String

    If strVal Is Nothing Then Return ""
    Return strVal.Replace("'", "''")

  End Function

#End Region

#Region "Mix Updates"

  ''' <summary>
  ''' Returns an INSERT for a component (intPart 0) or a mix member (intPart 1). Any other intPart
  ''' gives an empty string. Part 0 reads vntVal(0) to vntVal(5) and part 1 reads vntVal(0) to
  ''' vntVal(2), in the order of the column list.
  ''' </summary>
  Public Function GetInsertMixSQL(ByVal intPart As Integer, ByVal strCCounter As String,
                               ByVal vntVal() As String) As String

    Dim strSQL As String
    Dim strVc As String
    Dim strVf As String

    strSQL = ""
    ' This check applies to both parts, so a component insert also needs a non-empty counter, even
    ' though only the MIX row uses it.
    If strCCounter = "" Then Return ""

    'yy09 see GetUpdateMixSQL()

    If intPart = 0 Then
      ' Blank MW and USER_DEF are replaced in place with null and -1. Arrays are reference types,
      ' so the caller's array sees these changes too.
      If Trim(vntVal(4)) = "" Then vntVal(4) = "null"
      If Trim(vntVal(5)) = "" Then vntVal(5) = "-1"
    Else
    End If

    strVc = ""
    strVf = ""
    Select Case intPart
      Case 0
        strVc = "NAME,CAS,TYPE,TP_DESC,MW,USER_DEF"
        ' With {"it's","123-45-6","0","x","46.07",""} this yields
        ' 'it''s','123-45-6',0,'x',46.07,-1. TYPE, MW and USER_DEF are written unquoted.
        strVf = "'" & SqlText(vntVal(0)) & "','" & SqlText(vntVal(1)) & "'," & vntVal(2) & ",'" & SqlText(vntVal(3)) & "'," & vntVal(4) & "," & vntVal(5) & " "
        strSQL = "INSERT INTO CHEMCOMP (" & strVc & ") VALUES(" & strVf & ")"
      Case 1
        'e.g. mix, strCCounter, 37, CO2, .5
        strVc = "IDX,IDX2,NAME,FRACT"
        ' strCCounter becomes IDX, vntVal(0) becomes IDX2 and vntVal(2) becomes FRACT, all
        ' unquoted; only the name is quoted.
        strVf = strCCounter & "," & vntVal(0) & ",'" & SqlText(vntVal(1)) & "'," & vntVal(2) & " "
        strSQL = "INSERT INTO MIX (" & strVc & ") VALUES(" & strVf & ")"
    End Select

    Return strSQL

  End Function

  ''' <summary>
  ''' Returns an UPDATE for CHEMCOMP keyed by COUNT, or for MIX keyed by the IDX and IDX2 pair. For
  ''' any other intPart the three pieces stay empty and an empty string comes back.
  ''' </summary>
  Public Function GetUpdateMixSQL(ByVal intPart As Integer, ByVal strCCounter As String,
                                  ByVal strCCounter2 As String, ByVal vntVal() As String) As String

    Dim strSQL As String

    Dim strSQLU As String
    Dim strSQLW As String
    Dim strSQLF As String

    strSQL = ""
    strSQLU = ""
    strSQLW = ""
    strSQLF = ""

    ' A blank key becomes the literal NULL so the WHERE clause is still complete. COUNT=NULL is
    ' never true, so that update changes no rows.
    If Trim(strCCounter) = "" Then strCCounter = "NULL"

    'yy09 handle odd data issue. (user must specify)
    If intPart = 0 Then
      ' Uses the same in-place defaults as GetInsertMixSQL, so an insert and an update built from
      ' identical input store the same MW and USER_DEF.
      If Trim(vntVal(4)) = "" Then vntVal(4) = "null"
      If Trim(vntVal(5)) = "" Then vntVal(5) = "-1"
    Else
    End If

    Select Case intPart
      Case 0
        strSQLU = "UPDATE CHEMCOMP "
        strSQLF = "SET NAME='" & SqlText(vntVal(0)) & "',CAS='" & SqlText(vntVal(1)) & "',TYPE=" & vntVal(2) & ",TP_DESC='" & SqlText(vntVal(3)) & "',MW=" & vntVal(4) & ",USER_DEF=" & vntVal(5) & "  "
        strSQLW = "WHERE COUNT=" & strCCounter & " "

      Case 1
        ' Without the current IDX2 the MIX row cannot be identified, so no statement is built.
        If strCCounter2 = "" Then Return ""
        strSQLU = "UPDATE MIX "
        ' The new IDX2 comes from vntVal(0) while the WHERE clause matches the current one in
        ' strCCounter2, so a member can be moved to another IDX2.
        strSQLF = "SET IDX=" & strCCounter & ",IDX2=" & vntVal(0) & ",NAME='" & SqlText(vntVal(1)) & "',FRACT=" & vntVal(2) & " "
        strSQLW = "WHERE IDX=" & strCCounter & " AND IDX2=" & strCCounter2 & " "

    End Select

    strSQL = strSQLU & strSQLF & strSQLW

    Return strSQL

  End Function

  ''' <summary>
  ''' Part 0 deletes one component by COUNT. For part 1, an empty strCCounter2 removes every MIX row
  ''' under that IDX; otherwise only the row with the matching IDX2 is removed.
  ''' </summary>
  Public Function GetDeleteMixSQL(ByVal intPart As Integer, ByVal strCCounter As String,
                              ByVal strCCounter2 As String) As String

    Dim strSQL As String

    strSQL = ""

    Select Case intPart
      Case 0
        strSQL = "DELETE FROM CHEMCOMP WHERE COUNT=" & strCCounter & " "
      Case 1
        If strCCounter2 = "" Then
          strSQL = "DELETE FROM MIX WHERE IDX=" & strCCounter & " "
        Else
          strSQL = "DELETE FROM MIX WHERE IDX2=" & strCCounter2 & " AND IDX=" & strCCounter & " "
        End If
    End Select

    Return strSQL

  End Function

#End Region

#Region "Data Update"


  ''' <summary>
  ''' Builds an INSERT for the table chosen by intPart and blnComps; strECounter is not read. Part 0
  ''' defaults only positions 4 and 5 to null, while every other part turns each blank entry into
  ''' null, so an empty numeric field still gives valid syntax.
  ''' </summary>
  Public Function GetInsertFchSQL(ByVal intPart As Integer, ByVal blnComps As Boolean,
                               ByVal strCCounter As String, ByVal strECounter As String,
                               ByVal vntVal() As String) As String

    Dim strSQL As String
    Dim strVc As String
    Dim strVf As String
    Dim strT As String
    Dim iCnt As Integer


    'handle odd data issue

    If intPart = 0 Then
      If Trim(vntVal(4)) = "" Then vntVal(4) = "null"
      If Trim(vntVal(5)) = "" Then vntVal(5) = "null"
    Else
      ' UBound covers the whole array, so every blank entry in the caller's array is rewritten,
      ' including any this part does not use.
      For iCnt = 0 To UBound(vntVal)
        If Trim(vntVal(iCnt)) = "" Then vntVal(iCnt) = "null"
      Next
    End If

    strVc = ""
    strVf = ""

    Select Case intPart
      Case 0

        If blnComps Then
          strVc = "NAME,CAS,TYPE,TP_DESC,MW,USER_DEF"
          strVf = "'" & SqlText(vntVal(0)) & "','" & SqlText(vntVal(1)) & "'," & vntVal(2) & ",'" & SqlText(vntVal(3)) & "'," & vntVal(4) & "," & vntVal(5) & " "
          strT = "CHEMCOMP"
        Else
          ' Elements reuse the component layout, with ID in place of CAS and AW in place of MW;
          ' vntVal(1) is quoted as text.
          strVc = "NAME,ID,TYPE,TP_DESC,AW,USER_DEF"
          strVf = "'" & SqlText(vntVal(0)) & "','" & SqlText(vntVal(1)) & "'," & vntVal(2) & ",'" & SqlText(vntVal(3)) & "'," & vntVal(4) & "," & vntVal(5) & " "
          strT = "CHEMELEM"
        End If

      Case 1
        strVc = "IDX,IDX2,ID,ATOMS"
        ' Links component strCCounter (IDX) to element vntVal(0) (IDX2), with ID vntVal(1) and
        ' ATOMS vntVal(2). For example: 12,3,'C',2.
        strVf = strCCounter & "," & vntVal(0) & ",'" & SqlText(vntVal(1)) & "'," & vntVal(2) & " "
        strT = "ELEM"

      Case 2
        ' Part 2 maps to no table; the empty return means there is nothing to run.
        ErrBeep()
        Return ""
      Case 3
        strVc = "IDX,NAME,A,B,C,D,E"
        ' Coefficients A to E come from vntVal(1) to vntVal(5), so this part needs at least six
        ' entries.
        strVf = strCCounter & ",'" & SqlText(vntVal(0)) & "'," & vntVal(1) & "," & vntVal(2) & "," & vntVal(3) & "," & vntVal(4) & "," & vntVal(5) & " "
        strT = "VAPORCP"
      Case 4
        strVc = "IDX,NAME,TC,PC,ZC,OMEGA"
        strVf = strCCounter & ",'" & SqlText(vntVal(0)) & "'," & vntVal(1) & "," & vntVal(2) & "," & vntVal(3) & "," & vntVal(4) & " "
        strT = "CRIT"
      Case 5
        strVc = "IDX,NAME,HEAT"
        strVf = strCCounter & ",'" & SqlText(vntVal(0)) & "'," & vntVal(1) & " "
        strT = "FHEAT"
      Case 6
        strVc = "IDX,NAME,SPGR,MEABP,KV100,KV210"
        strVf = strCCounter & ",'" & SqlText(vntVal(0)) & "'," & vntVal(1) & "," & vntVal(2) & "," & vntVal(3) & "," & vntVal(4) & " "
        strT = "PETRO"
    End Select

    strSQL = "INSERT INTO " & strT & " (" & strVc & ") VALUES(" & strVf & ")"

    Return strSQL

  End Function

  ''' <summary>
  ''' Builds the UPDATE form of GetInsertFchSQL and applies the same blank-to-null rule. Part 0
  ''' matches rows by COUNT, ELEM by IDX and IDX2, and the other tables by IDX alone.
  ''' </summary>
  Public Function GetUpdateFchSQL(ByVal intPart As Integer, ByVal blnComps As Boolean,
                               ByVal strCCounter As String, ByVal strECounter As String,
                               ByVal vntVal() As String) As String

    Dim strSQL As String

    Dim strVt As String
    Dim strVf As String
    Dim strVw As String
    Dim iCnt As Integer

    If intPart = 0 Then
      If Trim(vntVal(4)) = "" Then vntVal(4) = "null"
      If Trim(vntVal(5)) = "" Then vntVal(5) = "null"
    Else
      For iCnt = 0 To UBound(vntVal)
        If Trim(vntVal(iCnt)) = "" Then vntVal(iCnt) = "null"
      Next
    End If

    Select Case intPart
      Case 0

        If blnComps Then
          strVt = "CHEMCOMP"
          strVf = "NAME='" & SqlText(vntVal(0)) & "',CAS='" & SqlText(vntVal(1)) & "',TYPE=" & vntVal(2) & ",TP_DESC='" & SqlText(vntVal(3)) & "',MW=" & vntVal(4) & ",USER_DEF=" & vntVal(5) & " "
        Else
          strVt = "CHEMELEM"
          strVf = "NAME='" & SqlText(vntVal(0)) & "',ID='" & SqlText(vntVal(1)) & "',TYPE=" & vntVal(2) & ",TP_DESC='" & SqlText(vntVal(3)) & "',AW=" & vntVal(4) & ",USER_DEF=" & vntVal(5) & " "
        End If

        strVw = "COUNT=" & strCCounter & " "

      Case 1
        strVt = "ELEM"
        strVf = "IDX=" & strCCounter & ",IDX2=" & vntVal(0) & ",ID='" & SqlText(vntVal(1)) & "',ATOMS=" & vntVal(2) & " "
        ' strECounter holds the row's current IDX2 and vntVal(0) supplies the new one, so an
        ' element link can be re-pointed.
        strVw = "IDX2=" & strECounter & " AND IDX=" & strCCounter & " "

      Case 2
        ErrBeep()
        Return ""
      Case 3
        strVt = "VAPORCP"
        strVf = "IDX=" & strCCounter & ",NAME='" & SqlText(vntVal(0)) & "',A=" & vntVal(1) & ",B=" & vntVal(2) & ",C=" & vntVal(3) & ",D=" & vntVal(4) & ",E=" & vntVal(5) & " "
        ' The match is on IDX alone, so every VAPORCP row for that component receives the same
        ' values.
        strVw = "IDX=" & strCCounter & " "

      Case 4
        strVt = "CRIT"
        strVf = "IDX=" & strCCounter & ",NAME='" & SqlText(vntVal(0)) & "',TC=" & vntVal(1) & ",PC=" & vntVal(2) & ",ZC=" & vntVal(3) & ",OMEGA=" & vntVal(4) & " "
        strVw = "IDX=" & strCCounter & " "

      Case 5
        strVt = "FHEAT"
        strVf = "IDX=" & strCCounter & ",NAME='" & SqlText(vntVal(0)) & "',HEAT=" & vntVal(1) & " "
        strVw = "IDX=" & strCCounter & " "

      Case 6
        strVt = "PETRO"
        strVf = "IDX=" & strCCounter & ",NAME='" & SqlText(vntVal(0)) & "',SPGR=" & vntVal(1) & ",MEABP=" & vntVal(2) & ",KV100=" & vntVal(3) & ",KV210=" & vntVal(4) & " "
        strVw = "IDX=" & strCCounter & " "

    End Select

    strSQL = "UPDATE " & strVt & " SET " & strVf & " WHERE " & strVw

    Return strSQL

  End Function

  ''' <summary>
  ''' strECounter defaults to the text NULL, so an ELEM delete without it matches no row.
  ''' </summary>
  Public Function GetDeleteFchSQL(ByVal intPart As Integer, ByVal strCCounter As String,
                               Optional ByVal strECounter As String = "NULL") As String

    Dim strSQL As String

    If Trim(strCCounter) = "" Then strCCounter = "NULL"
    Select Case intPart
      Case 0
        strSQL = "DELETE FROM CHEMCOMP WHERE COUNT=" & strCCounter & " "
      Case 1
        strSQL = "DELETE FROM ELEM WHERE IDX2=" & strECounter & " AND IDX=" & strCCounter & " "
      Case 2
        ErrBeep()
        Return ""
      Case 3
        strSQL = "DELETE FROM VAPORCP WHERE IDX=" & strCCounter & " "
      Case 4
        strSQL = "DELETE FROM CRIT WHERE IDX=" & strCCounter & " "
      Case 5
        strSQL = "DELETE FROM FHEAT WHERE IDX=" & strCCounter & " "
      Case 6
        strSQL = "DELETE FROM PETRO WHERE IDX=" & strCCounter & " "
    End Select

    Return strSQL

  End Function

  ''' <summary>
  ''' Deletes an element definition by its COUNT; ELEM rows referring to it are not touched here.
  ''' </summary>
  Public Function GetDeleteFchSQL2(strECounter As String) As String

    Dim strSQL As String

    strSQL = "DELETE FROM CHEMELEM WHERE COUNT=" & strECounter & "  "

    Return strSQL

  End Function

#End Region

#Region "Old Arrays"


  ''' <summary>
  ''' Builds SELECTs that join components to one data table, for all rows when strCCounter is empty
  ''' or for the single COUNT otherwise, ordered by name. blnComps picks TYPE&gt;=0 or TYPE&lt;0.
  ''' Each result starts with the NAME, CAS and MW columns (plus TP_DESC for part 1), so readers can
  ''' take columns by position.
  ''' </summary>
  Public Function GetFchArraySQL(ByVal intPart As Integer, ByVal blnComps As Boolean,
                               ByVal strCCounter As String) As String

    Dim strSQL As String
    Dim strFc As String
    Dim strFd As String
    Dim strFw As String

    strFc = "CC.NAME,CC.CAS,CC.MW"
    strFw = ""

    If blnComps Then
      strFw = "TYPE>=0"
    Else
      strFw = "TYPE <0"
    End If

    Select Case intPart
      Case 0
        If blnComps Then
          If strCCounter = "" Then
            strSQL = "SELECT NAME,CAS,TYPE,TP_DESC,MW FROM CHEMCOMP CC WHERE " & strFw & " ORDER BY CC.NAME "
          Else
            strSQL = "SELECT NAME,CAS,TYPE,TP_DESC,MW FROM CHEMCOMP CC WHERE " & strFw & " AND CC.COUNT=" & strCCounter & " ORDER BY CC.NAME "
          End If
        Else
          ' Aliases ID and AW as CAS and MW so element results carry the same column names as
          ' component results.
          strFw = "TYPE>=0"
          If strCCounter = "" Then
            strSQL = "SELECT NAME,ID AS CAS,TYPE,TP_DESC,AW AS MW FROM CHEMELEM CE WHERE " & strFw & " ORDER BY CE.NAME "
          Else
            strSQL = "SELECT NAME,ID AS CAS,TYPE,TP_DESC,AW AS MW FROM CHEMELEM CE WHERE " & strFw & " AND CE.COUNT=" & strCCounter & " ORDER BY CE.NAME "
          End If

        End If

      Case 1
        strFc = "CC.NAME,CC.CAS,CC.TP_DESC,CC.MW"
        strFd = "E.ID,E.ATOMS"
        If strCCounter = "" Then
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,ELEM E WHERE " & strFw & " AND CC.COUNT=E.IDX  ORDER BY CC.NAME,E.ID "
        Else
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,ELEM E WHERE " & strFw & " AND CC.COUNT=E.IDX AND E.IDX=" & strCCounter & " ORDER BY CC.NAME,E.ID "
        End If

      Case 2
        ErrBeep()
        Return ""

      Case 3
        ' strFd has not been assigned on this path, and VB treats an unassigned string as equal to
        ' "", so the default column list is chosen.
        If strFd = "" Then strFd = "A,B,C,D,E"
        If strCCounter = "" Then
          ' The full listing keeps only rows with A>=0, which also drops rows whose A is null; a
          ' lookup by counter returns the row regardless.
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,VAPORCP V WHERE " & strFw & " AND CC.COUNT=V.IDX AND A>=0 ORDER BY CC.NAME "
        Else
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,VAPORCP V WHERE " & strFw & " AND CC.COUNT=V.IDX AND V.IDX=" & strCCounter & " ORDER BY CC.NAME "
        End If

      Case 4
        If strFd = "" Then strFd = "TC,PC,ZC,OMEGA"
        If strCCounter = "" Then
          ' As with VAPORCP, PC>0 filters only the full listing, hiding rows whose PC is zero,
          ' negative or null.
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,CRIT C WHERE " & strFw & " AND CC.COUNT=C.IDX AND PC>0 ORDER BY CC.NAME "
        Else
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,CRIT C WHERE " & strFw & " AND CC.COUNT=C.IDX AND C.IDX=" & strCCounter & " ORDER BY CC.NAME "
        End If

      Case 5
        strFd = "HEAT"
        If strCCounter = "" Then
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,FHEAT F WHERE " & strFw & " AND CC.COUNT=F.IDX AND NOT TRIM(HEAT) IS NULL ORDER BY CC.NAME "
        Else
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,FHEAT F WHERE " & strFw & " AND CC.COUNT=F.IDX AND F.IDX=" & strCCounter & " ORDER BY CC.NAME "
        End If

      Case 6
        If strFd = "" Then strFd = "SPGR,MEABP,KV100,KV210"
        If strCCounter = "" Then
          ' A PETRO row is listed when at least one of its four values is positive.
          strSQL = "SELECT " & strFc & "," & strFd &
                          " FROM CHEMCOMP CC,PETRO P WHERE " & strFw &
                          " AND CC.COUNT=P.IDX AND (P.SPGR>0 OR P.MEABP>0 OR P.KV100>0 OR P.KV210>0) ORDER BY CC.NAME "
        Else
          strSQL = "SELECT " & strFc & "," & strFd & " FROM CHEMCOMP CC,PETRO P WHERE " & strFw & " AND CC.COUNT=P.IDX AND P.IDX=" & strCCounter & " ORDER BY CC.NAME "
        End If

    End Select

    ' For an intPart outside 0 to 6, strSQL is never assigned and Nothing is returned.
    Return strSQL

  End Function

#End Region

End Module
End Namespace
