' Maps report function names, as typed, onto canonical function names and a short type code, so
' the rest of the report code can work with one spelling per function. GetAlias first trims and
' upper-cases its input, then matches it against a fixed Select Case table. A match returns the
' canonical name, sets Tp to one of "DESR", "D", "ESR", "SR" or "E", and leaves Known at True. A
' miss returns the normalized text itself, with Known False and Tp empty. The function keeps no
' state between calls, so callers must read both ByRef outputs alongside the return value to tell
' a recognized name from an echoed one.
Namespace Torlafen.Net
Partial Module M92_Report

    ''' <summary>
    ''' Returns the canonical name for TheFunc and reports through the ByRef arguments whether the
    ''' name was recognized and which type code it carries. Several spellings can resolve to one
    ''' name: "DC" and "DR" both return "DR". Callers comparing functions should therefore compare
    ''' the returned value, not the raw input. TheFunc is passed ByVal, so the trimming and
    ''' upper-casing below change only the local copy.
    ''' </summary>
    Public Function GetAlias(TheFunc As String, ByRef Known As Boolean, ByRef Tp As String) As String
        ' Known starts True and only Case Else clears it, so every listed label counts as
        ' recognized, including pure extra spellings such as "D1".
        Known = True
        ' Tp is reset here, and Case Else never assigns it, so an unrecognized name always comes
        ' back with an empty Tp rather than whatever the caller's variable held.
        Tp = ""
        ' Normalizing before the match makes lookups independent of case and of leading or
        ' trailing spaces: " rpa24 " becomes "RPA24" and resolves to "RPA". Spaces inside the name
        ' are kept, so "RPA 24" falls to Case Else. An empty or all-space input becomes an empty
        ' string, which no label matches, so it returns an empty string with Known False.
        TheFunc = UCase(Trim(TheFunc))
        ' Select Case takes only the first label that matches and never falls through. A label
        ' added twice is therefore handled only at its first occurrence. Labels are written in
        ' upper case to line up with the upper-cased input.
        Select Case TheFunc
            ' USER is the only entry whose type code is "DESR"; every other recognized name gets
            ' "D", "ESR", "SR" or "E".
            Case "USER" : GetAlias = "USER" : Tp = "DESR"
            ' From here down to the "-^DD24" label every entry gets the type code "D"; entries
            ' that return another entry's name act as extra spellings of it.
            Case "BTS" : GetAlias = "BTS" : Tp = "D"
            Case "DR" : GetAlias = "DR" : Tp = "D"

            ' DC returns "DR" rather than itself, so code that works on the returned name never
            ' sees "DC".
            Case "DC" : GetAlias = "DR" : Tp = "D"
            Case "DPO" : GetAlias = "DPO" : Tp = "D"
            ' DT1 and D1 both collapse to "DPO", just as DTK collapses to "DPC" and DTK1 to
            ' "DPC+1" further down.
            Case "DT1" : GetAlias = "DPO" : Tp = "D"
            Case "D1" : GetAlias = "DPO" : Tp = "D"
            Case "DPC" : GetAlias = "DPC" : Tp = "D"
            Case "DTK" : GetAlias = "DPC" : Tp = "D"
            Case "DPC+1" : GetAlias = "DPC+1" : Tp = "D"
            Case "DTK1" : GetAlias = "DPC+1" : Tp = "D"
            Case "DPL" : GetAlias = "DPL" : Tp = "D"
            Case "PDO" : GetAlias = "DPL" : Tp = "D"
            Case "+>DP" : GetAlias = "+>DP" : Tp = "D"
            Case "DDS" : GetAlias = "+>DP" : Tp = "D"
            Case "->DP" : GetAlias = "->DP" : Tp = "D"
            ' Three spellings, "->DP", "-<DP" and "-DDS", all return "->DP"; "-<DP" is accepted
            ' only as input and never returned.
            Case "-<DP" : GetAlias = "->DP" : Tp = "D"
            Case "-DDS" : GetAlias = "->DP" : Tp = "D"
            Case "+^DP" : GetAlias = "+^DP" : Tp = "D"
            Case "DDR" : GetAlias = "+^DP" : Tp = "D"
            Case "-^DP" : GetAlias = "-^DP" : Tp = "D"
            Case "-DDR" : GetAlias = "-^DP" : Tp = "D"

            ' The 24-suffixed directional DP entries keep the suffix in the returned name. The
            ' plain RPA24 or RDA24 entries further down drop it instead.
            Case "+>DP24" : GetAlias = "+>DP24" : Tp = "D"

            Case "->DP24" : GetAlias = "->DP24" : Tp = "D"
            Case "+^DP24" : GetAlias = "+^DP24" : Tp = "D"
            Case "-^DP24" : GetAlias = "-^DP24" : Tp = "D"

            ' All four directional DD prefixes without the 24 suffix return the same name "DPC",
            ' so the direction marker is not carried into the result. For example, "+^DD" and
            ' "-^DD" both come back as "DPC" with type "D". Only the 24-suffixed DD entries that
            ' follow keep their full text.
            Case "+>DD" : GetAlias = "DPC" : Tp = "D"
            Case "->DD" : GetAlias = "DPC" : Tp = "D"
            Case "+^DD" : GetAlias = "DPC" : Tp = "D"
            Case "-^DD" : GetAlias = "DPC" : Tp = "D"
            Case "+>DD24" : GetAlias = "+>DD24" : Tp = "D"
            Case "->DD24" : GetAlias = "->DD24" : Tp = "D"
            Case "+^DD24" : GetAlias = "+^DD24" : Tp = "D"
            Case "-^DD24" : GetAlias = "-^DD24" : Tp = "D"
            '-------------------------------------------
            '----- GRUPA AVERAGE NORMAL (RPX:) ---------
            Case "RPA", "AVG" : GetAlias = "RPA" : Tp = "ESR"
            ' Each RP base name has a V-suffixed twin, and several have an alternative spelling
            ' for each, such as "AVG" and "AVGV"; all of them get the type code "ESR".
            Case "RPAV", "AVGV" : GetAlias = "RPAV" : Tp = "ESR"
            '-----                             ---------
            Case "RPX", "MAX" : GetAlias = "RPX" : Tp = "ESR"
            Case "RPXV", "MAXV" : GetAlias = "RPXV" : Tp = "ESR"
            '-----                             ---------
            Case "RPN", "MIN" : GetAlias = "RPN" : Tp = "ESR"
            Case "RPNV", "MINV" : GetAlias = "RPNV" : Tp = "ESR"
            '-----                             ---------
            Case "RPS", "RS" : GetAlias = "RPS" : Tp = "ESR"
            Case "RPSV", "RSV" : GetAlias = "RPSV" : Tp = "ESR"
            '-----                             ---------
            Case "RPL" : GetAlias = "RPL" : Tp = "ESR"
            Case "RPLV" : GetAlias = "RPLV" : Tp = "ESR"

            '-----GKS_____________________________________________________
            Case "RPA24" : GetAlias = "RPA" : Tp = "SR"
            Case "RPAV24" : GetAlias = "RPAV" : Tp = "SR"
            '------------------------------------------------------------
            Case "RPX24" : GetAlias = "RPX" : Tp = "SR"
            Case "RPXV24" : GetAlias = "RPXV" : Tp = "SR"
            '------------------------------------------------------------
            Case "RPN24" : GetAlias = "RPN" : Tp = "SR"
            Case "RPNV24" : GetAlias = "RPNV" : Tp = "SR"
            '------------------------------------------------------------
            Case "RPS24" : GetAlias = "RPS" : Tp = "SR"
            Case "RPSV24" : GetAlias = "RPSV" : Tp = "SR"
            '------------------------------------------------------------
            Case "RPL24" : GetAlias = "RPL" : Tp = "SR"
            Case "RPLV24" : GetAlias = "RPLV" : Tp = "SR"
            '------------------------------------------------------------

            Case "+>RPA24" : GetAlias = "+>RPA24" : Tp = "SR"
            Case "+>RPAV24" : GetAlias = "+>RPAV24" : Tp = "SR"
            '------------------------------------------------------------
            Case "->RPA24" : GetAlias = "->RPA24" : Tp = "SR"
            Case "->RPAV24" : GetAlias = "->RPAV24" : Tp = "SR"
            '------------------------------------------------------------
            Case "+^RPA24" : GetAlias = "+^RPA24" : Tp = "SR"
            Case "+^RPAV24" : GetAlias = "+^RPAV24" : Tp = "SR"
            '------------------------------------------------------------
            Case "-^RPA24" : GetAlias = "-^RPA24" : Tp = "SR"
            Case "-^RPAV24" : GetAlias = "-^RPAV24" : Tp = "SR"
            '------------------------------------------------------------

            '---------------------------------------------
            '-------------------------------------------
            '----- GRUPA AVERAGE NORMAL (RDX:) ---------
            Case "RDA", "R", "RI" : GetAlias = "RDA" : Tp = "ESR" : GoTo ExitFunc
            Case "RDAV", "RV", "RIV" : GetAlias = "RDAV" : Tp = "ESR" : GoTo ExitFunc
            Case "RDX" : GetAlias = "RDX" : Tp = "ESR" : GoTo ExitFunc
            Case "RDXV" : GetAlias = "RDXV" : Tp = "ESR" : GoTo ExitFunc
            Case "RDN" : GetAlias = "RDN" : Tp = "ESR" : GoTo ExitFunc
            Case "RDNV" : GetAlias = "RDNV" : Tp = "ESR" : GoTo ExitFunc
            Case "RDS" : GetAlias = "RDS" : Tp = "ESR" : GoTo ExitFunc
            Case "RDSV" : GetAlias = "RDSV" : Tp = "ESR" : GoTo ExitFunc
            Case "RDL" : GetAlias = "RDL" : Tp = "ESR" : GoTo ExitFunc
            Case "RDLV" : GetAlias = "RDLV" : Tp = "ESR" : GoTo ExitFunc
            '----- GRUPA AVERAGE GKS -------------------
            Case "RDA24" : GetAlias = "RDA" : Tp = "SR" : GoTo ExitFunc
            Case "RDAV24" : GetAlias = "RDAV" : Tp = "SR" : GoTo ExitFunc
            Case "RDX24" : GetAlias = "RDX" : Tp = "SR" : GoTo ExitFunc
            Case "RDXV24" : GetAlias = "RDXV" : Tp = "SR" : GoTo ExitFunc
            Case "RDN24" : GetAlias = "RDN" : Tp = "SR" : GoTo ExitFunc
            Case "RDNV24" : GetAlias = "RDNV" : Tp = "SR" : GoTo ExitFunc
            Case "RDS24" : GetAlias = "RDS" : Tp = "SR" : GoTo ExitFunc
            Case "RDSV24" : GetAlias = "RDSV" : Tp = "SR" : GoTo ExitFunc
            Case "RDL24" : GetAlias = "RDL" : Tp = "SR" : GoTo ExitFunc
            Case "RDLV24" : GetAlias = "RDLV" : Tp = "SR" : GoTo ExitFunc

            '----- A => R ------------------------------
            Case "+>RDA", "SR" : GetAlias = "+>RDA" : Tp = "ESR" : GoTo ExitFunc
            Case "+>RDAV", "SRV" : GetAlias = "+>RDAV" : Tp = "ESR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDA", "-SR" : GetAlias = "->RDA" : Tp = "ESR" : GoTo ExitFunc
            Case "->RDAV", "-SRV" : GetAlias = "->RDAV" : Tp = "ESR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDA", "RR" : GetAlias = "+^RDA" : Tp = "ESR" : GoTo ExitFunc
            Case "+^RDAV", "RRV" : GetAlias = "+^RDAV" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDA", "-RR" : GetAlias = "-^RDA" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDAV", "-RRV" : GetAlias = "-^RDAV" : Tp = "ESR" : GoTo ExitFunc

            '----- A => R ------------------------------
            Case "+>RDA24" : GetAlias = "+>RDA24" : Tp = "SR" : GoTo ExitFunc
            Case "+>RDAV24" : GetAlias = "+>RDAV24" : Tp = "SR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDA24" : GetAlias = "->RDA24" : Tp = "SR" : GoTo ExitFunc
            Case "->RDAV24" : GetAlias = "->RDAV24" : Tp = "SR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDA24" : GetAlias = "+^RDA24" : Tp = "SR" : GoTo ExitFunc
            Case "+^RDAV24" : GetAlias = "+^RDAV24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDA24" : GetAlias = "-^RDA24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDAV24" : GetAlias = "-^RDAV24" : Tp = "SR" : GoTo ExitFunc


            '----- A => R ------------------------------
            Case "+>RDX" : GetAlias = "+>RDX" : Tp = "ESR" : GoTo ExitFunc
            Case "+>RDXV" : GetAlias = "+>RDXV" : Tp = "ESR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDX" : GetAlias = "->RDX" : Tp = "ESR" : GoTo ExitFunc
            Case "->RDXV" : GetAlias = "->RDXV" : Tp = "ESR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDX" : GetAlias = "+^RDX" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDX" : GetAlias = "-^RDX" : Tp = "ESR" : GoTo ExitFunc
            Case "+^RDXV" : GetAlias = "+^RDXV" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDXV" : GetAlias = "-^RDXV" : Tp = "ESR" : GoTo ExitFunc

            '----- A => R ------------------------------
            Case "+>RDX24" : GetAlias = "+>RDX24" : Tp = "SR" : GoTo ExitFunc
            Case "+>RDXV24" : GetAlias = "+>RDXV24" : Tp = "SR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDX24" : GetAlias = "->RDX24" : Tp = "SR" : GoTo ExitFunc
            Case "->RDXV24" : GetAlias = "->RDXV24" : Tp = "SR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDX24" : GetAlias = "+^RDX24" : Tp = "SR" : GoTo ExitFunc
            Case "+^RDXV24" : GetAlias = "+^RDXV24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDX24" : GetAlias = "-^RDX24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDXV24" : GetAlias = "-^RDXV24" : Tp = "SR" : GoTo ExitFunc


            '----- A => R ------------------------------
            Case "+>RDN" : GetAlias = "+>RDN" : Tp = "ESR" : GoTo ExitFunc
            Case "+>RDNV" : GetAlias = "+>RDNV" : Tp = "ESR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDN" : GetAlias = "->RDN" : Tp = "ESR" : GoTo ExitFunc
            Case "->RDNV" : GetAlias = "->RDNV" : Tp = "ESR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDN" : GetAlias = "+^RDN" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDN" : GetAlias = "-^RDN" : Tp = "ESR" : GoTo ExitFunc
            Case "+^RDNV" : GetAlias = "+^RDNV" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDNV" : GetAlias = "-^RDNV" : Tp = "ESR" : GoTo ExitFunc

            '----- A => R ------------------------------
            Case "+>RDN24" : GetAlias = "+>RDN24" : Tp = "SR" : GoTo ExitFunc
            Case "+>RDNV24" : GetAlias = "+>RDNV24" : Tp = "SR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDN24" : GetAlias = "->RDN24" : Tp = "SR" : GoTo ExitFunc
            Case "->RDNV24" : GetAlias = "->RDNV24" : Tp = "SR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDN24" : GetAlias = "+^RDN24" : Tp = "SR" : GoTo ExitFunc
            Case "+^RDNV24" : GetAlias = "+^RDNV24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDN24" : GetAlias = "-^RDN24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDNV24" : GetAlias = "-^RDNV24" : Tp = "SR" : GoTo ExitFunc


            '----- A => R ------------------------------
            Case "+>RDS" : GetAlias = "+>RDS" : Tp = "ESR" : GoTo ExitFunc
            Case "+>RDSV" : GetAlias = "+>RDSV" : Tp = "ESR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDS" : GetAlias = "->RDS" : Tp = "ESR" : GoTo ExitFunc
            Case "->RDSV" : GetAlias = "->RDSV" : Tp = "ESR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDS" : GetAlias = "+^RDS" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDS" : GetAlias = "-^RDS" : Tp = "ESR" : GoTo ExitFunc
            Case "+^RDSV" : GetAlias = "+^RDSV" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDSV" : GetAlias = "-^RDSV" : Tp = "ESR" : GoTo ExitFunc

            '----- A => R ------------------------------
            Case "+>RDS24" : GetAlias = "+>RDS24" : Tp = "SR" : GoTo ExitFunc
            Case "+>RDSV24" : GetAlias = "+>RDSV24" : Tp = "SR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDS24" : GetAlias = "->RDS24" : Tp = "SR" : GoTo ExitFunc
            Case "->RDSV24" : GetAlias = "->RDSV24" : Tp = "SR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDS24" : GetAlias = "+^RDS24" : Tp = "SR" : GoTo ExitFunc
            Case "+^RDSV24" : GetAlias = "+^RDSV24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDS24" : GetAlias = "-^RDS24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDSV24" : GetAlias = "-^RDSV24" : Tp = "SR" : GoTo ExitFunc


            '----- A => R ------------------------------
            Case "+>RDL" : GetAlias = "+>RDL" : Tp = "ESR" : GoTo ExitFunc
            Case "+>RDLV" : GetAlias = "+>RDLV" : Tp = "ESR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDL" : GetAlias = "->RDL" : Tp = "ESR" : GoTo ExitFunc
            Case "->RDLV" : GetAlias = "->RDLV" : Tp = "ESR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDL" : GetAlias = "+^RDL" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDL" : GetAlias = "-^RDL" : Tp = "ESR" : GoTo ExitFunc
            Case "+^RDLV" : GetAlias = "+^RDLV" : Tp = "ESR" : GoTo ExitFunc
            Case "-^RDLV" : GetAlias = "-^RDLV" : Tp = "ESR" : GoTo ExitFunc

            '----- A => R ------------------------------
            Case "+>RDL24" : GetAlias = "+>RDL24" : Tp = "SR" : GoTo ExitFunc
            Case "+>RDLV24" : GetAlias = "+>RDLV24" : Tp = "SR" : GoTo ExitFunc
            '----- R1 => R2 ----------------------------
            Case "->RDL24" : GetAlias = "->RDL24" : Tp = "SR" : GoTo ExitFunc
            Case "->RDLV24" : GetAlias = "->RDLV24" : Tp = "SR" : GoTo ExitFunc
            '----- A =+> R -----------------------------
            Case "+^RDL24" : GetAlias = "+^RDL24" : Tp = "SR" : GoTo ExitFunc
            Case "+^RDLV24" : GetAlias = "+^RDLV24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDL24" : GetAlias = "-^RDL24" : Tp = "SR" : GoTo ExitFunc
            Case "-^RDLV24" : GetAlias = "-^RDLV24" : Tp = "SR" : GoTo ExitFunc
            '--------------------------------------------------------------------------
            Case "RSO", "PZ" : GetAlias = "RSO" : Tp = "ESR" : GoTo ExitFunc
            Case "RSOV", "PZV" : GetAlias = "RSOV" : Tp = "ESR" : GoTo ExitFunc
            Case "RSC1", "RP" : GetAlias = "RSC1" : Tp = "ESR" : GoTo ExitFunc
            Case "RSC1V", "RPV" : GetAlias = "RSC1V" : Tp = "ESR" : GoTo ExitFunc
            Case "RSC", "SZ" : GetAlias = "RSC" : Tp = "ESR" : GoTo ExitFunc
            Case "RSCV", "SZV" : GetAlias = "RSCV" : Tp = "ESR" : GoTo ExitFunc
            '--------------------------------------------------------------------------
            Case "VALL" : GetAlias = "VALL" : Tp = "E" : GoTo ExitFunc
            Case "DALL" : GetAlias = "DALL" : Tp = "E" : GoTo ExitFunc
            Case "VMON" : GetAlias = "VMON" : Tp = "E" : GoTo ExitFunc
            Case "DMON" : GetAlias = "DMON" : Tp = "E" : GoTo ExitFunc
            Case "VPER" : GetAlias = "VPER" : Tp = "E" : GoTo ExitFunc
            Case "DPER" : GetAlias = "DPER" : Tp = "E" : GoTo ExitFunc
            Case "VNEW" : GetAlias = "VNEW" : Tp = "E" : GoTo ExitFunc
            Case "DNEW" : GetAlias = "DNEW" : Tp = "E" : GoTo ExitFunc

            ' Names are matched whole, so the leading minus is part of the label rather than a
            ' parsed sign. "-KSR" needs its own case just as "KSR" does.
            Case "KSR" : GetAlias = "KSR" : Tp = "ESR" : GoTo ExitFunc
            Case "-KSR" : GetAlias = "-KSR" : Tp = "ESR" : GoTo ExitFunc
            Case "KSRV" : GetAlias = "KSRV" : Tp = "ESR" : GoTo ExitFunc
            Case "-KSRV" : GetAlias = "-KSRV" : Tp = "ESR" : GoTo ExitFunc
            Case "KRR" : GetAlias = "KRR" : Tp = "ESR" : GoTo ExitFunc
            Case "-KRR" : GetAlias = "-KRR" : Tp = "ESR" : GoTo ExitFunc
            Case "KRRV" : GetAlias = "KRRV" : Tp = "ESR" : GoTo ExitFunc
            Case "-KRRV" : GetAlias = "-KRRV" : Tp = "ESR" : GoTo ExitFunc

            Case "ZL" : GetAlias = "ZL" : Tp = "ESR" : GoTo ExitFunc
            Case "ZL1" : GetAlias = "ZL1" : Tp = "ESR" : GoTo ExitFunc
            Case "NP" : GetAlias = "NP" : Tp = "ESR" : GoTo ExitFunc
            Case "NP1" : GetAlias = "NP1" : Tp = "ESR" : GoTo ExitFunc

            '---GKS
            Case "RK" : GetAlias = "RK" : Tp = "SR" : GoTo ExitFunc
            Case "RSK" : GetAlias = "RSK" : Tp = "SR" : GoTo ExitFunc
            Case "SRK" : GetAlias = "SRK" : Tp = "SR" : GoTo ExitFunc
            Case "-SRK" : GetAlias = "-SRK" : Tp = "SR" : GoTo ExitFunc
            Case "RRK" : GetAlias = "RRK" : Tp = "SR" : GoTo ExitFunc
            Case "-RRK" : GetAlias = "-RRK" : Tp = "SR" : GoTo ExitFunc
            '-----
            Case "RKV" : GetAlias = "RKV" : Tp = "SR" : GoTo ExitFunc
            Case "RSKV" : GetAlias = "RSKV" : Tp = "SR" : GoTo ExitFunc
            Case "SRKV" : GetAlias = "SRKV" : Tp = "SR" : GoTo ExitFunc
            Case "-SRKV" : GetAlias = "-SRKV" : Tp = "SR" : GoTo ExitFunc
            Case "RRKV" : GetAlias = "RRKV" : Tp = "SR" : GoTo ExitFunc
            Case "-RRKV" : GetAlias = "-RRKV" : Tp = "SR" : GoTo ExitFunc
            '-----
            Case "RR24" : GetAlias = "RR24" : Tp = "SR" : GoTo ExitFunc
            Case "-RR24" : GetAlias = "-RR24" : Tp = "SR" : GoTo ExitFunc
            Case "SR24" : GetAlias = "SR24" : Tp = "SR" : GoTo ExitFunc
            Case "-SR24" : GetAlias = "-SR24" : Tp = "SR" : GoTo ExitFunc
            Case "RR24V" : GetAlias = "RR24V" : Tp = "SR" : GoTo ExitFunc
            Case "-RR24V" : GetAlias = "-RR24V" : Tp = "SR" : GoTo ExitFunc
            Case "SR24V" : GetAlias = "SR24V" : Tp = "SR" : GoTo ExitFunc
            Case "-SR24V" : GetAlias = "-SR24V" : Tp = "SR" : GoTo ExitFunc


            ' Unrecognized input is returned in its normalized form, with Known False and Tp left
            ' empty; for example, " foo " returns "FOO". Since the result is non-empty for any
            ' non-blank input, callers must check Known to detect a miss.
            Case Else : GetAlias = TheFunc : Known = False : GoTo ExitFunc
        End Select

' This label is the common exit for the GoTo jumps and for cases that leave the Select normally.
' The return value is whatever the matching case assigned to GetAlias.
ExitFunc:

    End Function
End Module
End Namespace
