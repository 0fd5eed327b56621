Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Namespace Torlafen.Net
Module M90_Stock

Public TPar As TypeTPar                        'Tanks: List of available table parameters
Public DPar As TypeTPar                        'Densiometer: List of available table parameters
Public DVPar As TypeTPar                       'Digital Viscosimeter: List of available table parameters
Public CPar As TypeTPar                        'Compresibility tables
Public TPar_Init As TypeTPar

<Serializable>
Public Structure TypeStrp                     'Strapping Values (Ullages, Levels, Trim, Dip Points)
  Dim Table(,) As Double                      'Strapping Values
  Dim Known As Boolean
End Structure
<Serializable>
Public Structure TypeTPar
  Dim ID() As String                          'Tank or Equipment ID
  Dim Desc() As String                        'Description of tank/equipment
  Dim UnitX() As String                       'X-Axis Unit
  Dim UnitY() As String                       'Y-Axis Unit
  Dim InaV() As Double                        'Inactive Volumen
  Dim MinX() As Double                        'MinX value
  Dim MaxX() As Double                        'MaxX Value
  Dim MinY() As Double                        'Y Min Value
  Dim MaxY() As Double                        'Y Max Value
  Dim Strp() As TypeStrp                      'Strapping Table Values
  <NonSerialized> Dim Dtb As OleDbConnection  'Tank/Equipment Strapping Database
  Dim Known As Boolean
  Dim n As Integer
End Structure

Public Function GetStrapValue(ByRef utpTPar As TypeTPar, ByVal StrpID As String, _
                              ByVal strTab As String, ByVal strTab2 As String, _
                              ByVal XValue As Double) As Double
  'Purpose: Return Level or Trim Strap Value
  'Inputs:  utpTpar - Tank/Equipment parameter type
  '         StrpID  - Equipment ID
  '         strTab  - Parameter Table
  '         strTab2 - Value Table
  '         XValue  - ullage/level/trim value
  Dim i As Integer
  Dim rt As Double
  
  ' rt is set here but not used for the result.
  rt = 8.0E+29
  ReadStraps(utpTPar, strTab)                                    'Read the Equipment Parameters Table
  ' GetStrapValue returns 0 for every failure: missing database, unknown ID or no strap rows.
  ' Callers cannot tell this apart from a real 0.
  If utpTPar.Known = False Then                                  'Verify if there is data in the equipment parameters table
    GetStrapValue = 0
    Exit Function
  End If
  
  i = GetVectorIdx(0, StrpID, utpTPar.ID)                         'Verify if Tank ID exist
  If i < 0 Then                                                  'Return 0 if no
    GetStrapValue = 0
    Exit Function
  End If
  
  Dim Ydat As Double
  ' X is converted to the table base unit before ReadStrapValues because the value query receives
  ' XValue. Any other strTab leaves X unconverted.
  Select Case strTab
    Case "TANK"
      XValue = RecalcL("M", utpTPar.UnitX(i), XValue)            'Recalculate X to [M]
    Case "DENS"
      XValue = RecalcT("K", utpTPar.UnitX(i), XValue)            'Recalculate X to [K]
    Case "VISC"
      XValue = RecalcT("K", utpTPar.UnitX(i), XValue)            'Recalculate X to [K]
    Case "AUX"
      XValue = RecalcStrapValue(XValue, utpTPar.UnitX(i), False) 'Recalculate X
  End Select
  
  ReadStrapValues(utpTPar, StrpID, strTab2, XValue)              'Read Strap Values Table
  If utpTPar.Strp(i).Known = False Then
    GetStrapValue = 0
    Exit Function
  End If
  
  'Interpolate Y Value
  Ydat = GetInterpVal(utpTPar.Strp(i).Table, XValue, 0, 0)      'Interpolation
  
  'Recalculate Interpolated Y Value
  Select Case strTab
    Case "TANK"
      Ydat = RecalcAuxValue(0, Ydat, utpTPar.UnitY(i), True)   'Recalculate TANK Y Value
    Case "DENS"
      Ydat = GetKgPerM3(utpTPar.UnitY(i), Ydat, 0)             'Recalculate DENS [kg/m3]
    Case "VISC"
      Ydat = GetPascalSec(utpTPar.UnitY(i), Ydat, 0)           'Recalculate VISC [Pa.s]
    Case "AUX"
      Ydat = RecalcStrapValue(Ydat, utpTPar.UnitY(i), True)    'Recalculate AUX Y Value
  End Select
  ' The rows read can depend on XValue, so the cached table is dropped to force a fresh read on
  ' the next call.
  utpTPar.Strp(i).Known = False
  GetStrapValue = Ydat
End Function

Public Function GetInterpVal(ByVal dblTab(,) As Double, ByVal dblValX As Double, _
                             ByVal dblMaxValX As Double, Optional ByVal intRowX As Integer = 0) As Double
  'Purpose: Linear interpolation of a Y Value in a two row table
  'Inputs:  dblTab  - Table (X row and Y row)
  '         dblValX - X Value
  '         intRowX - Row of the X Values
  Dim i, intMin, intMax As Integer
  ' The Y row is the row opposite the X row. With rows 0..1, intRowX=0 reads Y from row 1 and
  ' intRowX=1 reads Y from row 0.
  Dim intRowY As Integer = UBound(dblTab, 1) - intRowX
  intMin = LBound(dblTab, 2)
  intMax = UBound(dblTab, 2)
  Dim dblMinValX As Double = dblTab(intRowX, intMin)
  dblMaxValX = dblTab(intRowX, intMax)
  If Not (intMax > intMin) Then
    GetInterpVal = dblTab(intRowY, intMin)
  ElseIf dblValX <= dblMinValX Then
    GetInterpVal = dblTab(intRowY, intMin)
  ElseIf dblValX <= dblMaxValX Then
    ' X values must ascend, since a segment is found only where X(i-1) < X <= X(i). If none
    ' matches, the result stays 0. Example: X 0,1,2 with Y 10,20,40 and X=1.5 gives 20 +
    ' (40-20)/(2-1)*0.5 = 30.
    For i = 1 To intMax
      If dblTab(intRowX, i - 1) < dblValX And dblValX <= dblTab(intRowX, i) Then
        GetInterpVal = GetInterpVal2(dblTab, dblValX, intRowX, i)
        Exit For
      End If
    Next
  Else
    ' Above the last X the last segment is extended, so the result is extrapolated and not capped.
    ' Below the first X, the first Y is returned unchanged.
    GetInterpVal = GetInterpVal2(dblTab, dblValX, intRowX, intMax)
  End If
End Function

Public Function GetInterpVal2(ByVal dblTab(,) As Double, ByVal dblValX As Double, _
                              ByVal intRowX As Integer, ByVal j As Integer) As Double
  'Purpose: Linear interpolation between the columns j-1 and j
  GetInterpVal2 = 0
  If j > LBound(dblTab, 2) Then
    Dim intRowY As Integer = UBound(dblTab, 1) - intRowX
    Dim dblDY As Double = dblTab(intRowY, j) - dblTab(intRowY, j - 1)
    Dim dblDX As Double = dblTab(intRowX, j) - dblTab(intRowX, j - 1)
    Dim dblOffX As Double = dblValX - dblTab(intRowX, j - 1)
    ' Two columns with equal X give 0 rather than a division by zero.
    If dblDX <> 0 Then
      GetInterpVal2 = dblTab(intRowY, j - 1) + dblDY / dblDX * dblOffX
    End If
  End If
End Function

Sub ReadStraps(ByRef utpTPar As TypeTPar, ByVal strTab As String)
  'Purpose: Read Strapping DataBase (ACCDB) Table to Global Tank/Equipment Parameters (TPar,CPar)
  'Inputs:  utpTPar      - Tank/Equipment parameter type
  '         strTab       - Parameters table
  'Updates: TPar.Dtb     - Data Base Connection
  '         TPar.Known   - True=Data obtained/updated
  '         TPar.ID().   - Tank/Equipment ID
  '         TPar.Desc()  - Description
  '         TPar.UnitX() - X-Axis Unit
  '         TPar.UnitY() - Y-Axis Unit
  '         TPar.InaV()  - Inactive Volume
  '         TPar.MinX()  - Minimum X-Axis Value
  '         TPar.MaxX()  - Maximum X-Axis Value
  '         TPar.MinY()  - Minimum Y-Axis Value
  '         TPar.MaxY()  - Maximum Y-Axis Value
  '         TPar.Strp(). - Strapping Tables
  Dim i, n As Integer
  Dim SQL As String
  Dim txtTab(,) As String = New String(0, 0) {}
  
  ' The parameters are read at most once while Known is True or a connection is held. A held Dtb
  ' also blocks a re-read when Known stayed False.
  If utpTPar.Known = True Then Exit Sub    'Exit if already read
  If utpTPar.Dtb IsNot Nothing Then Exit Sub    'Exit if already read
  If FilePresent(PathTo.Data & "STRAPS.ACCDB") = False Then Exit Sub
  SQL = GetStrapTables_SQL(strTab, "ID,DESCR,XUNIT,YUNIT,VDEAD,XMIN,XMAX,YMIN,YMAX")
  
  'Read Equipment Parameters
  utpTPar.Dtb = GetOleDbConnection(System.IO.Path.GetExtension(PathTo.Data & "STRAPS.ACCDB").ToUpper.Substring(1), PathTo.Data & "STRAPS.ACCDB", "", "", "", Nothing)
  ReadArray(utpTPar.Dtb, SQL, txtTab, True)
  ReDim utpTPar.ID(0)           'Tank ID
  ReDim utpTPar.Desc(0)         'Tank description
  ReDim utpTPar.UnitX(0)        'X-Axis Unit
  ReDim utpTPar.UnitY(0)        'Y-Axis Unit
  ReDim utpTPar.InaV(0)         'Inactive volume
  ReDim utpTPar.MinX(0)         'X-Minimun
  ReDim utpTPar.MaxX(0)         'X-Maximun
  ReDim utpTPar.MinY(0)         'Y-Minimun
  ReDim utpTPar.MaxY(0)         'Y-Maximun
  ReDim utpTPar.Strp(0)         'Strapping Table
  ' Rows with a blank ID are skipped, and n keeps all parallel arrays the same length. If every
  ' row is blank, the arrays keep one empty element.
  n = -1
  For i = 0 To UBound(txtTab)
    If Trim(txtTab(i, 0)) <> "" Then
      n = n + 1
      
      ReDim Preserve utpTPar.ID(n)
      ReDim Preserve utpTPar.Desc(n)
      ReDim Preserve utpTPar.UnitX(n)
      ReDim Preserve utpTPar.UnitY(n)
      ReDim Preserve utpTPar.InaV(n)
      ReDim Preserve utpTPar.MinX(n)
      ReDim Preserve utpTPar.MaxX(n)
      ReDim Preserve utpTPar.MinY(n)
      ReDim Preserve utpTPar.MaxY(n)
      ReDim Preserve utpTPar.Strp(n)
      
      utpTPar.ID(n) = txtTab(i, 0)
      utpTPar.Desc(n) = txtTab(i, 1)
      utpTPar.UnitX(n) = UCase(txtTab(i, 2))
      utpTPar.UnitY(n) = UCase(txtTab(i, 3))
      ' Val reads only a dot as decimal separator, whatever the culture, so the text goes through
      ' PutDot first.
      utpTPar.InaV(n) = Val(PutDot(txtTab(i, 4)))
      utpTPar.MinX(n) = Val(PutDot(txtTab(i, 5)))
      utpTPar.MaxX(n) = Val(PutDot(txtTab(i, 6)))
      utpTPar.MinY(n) = Val(PutDot(txtTab(i, 7)))
      utpTPar.MaxY(n) = Val(PutDot(txtTab(i, 8)))
      ' A 2x1 placeholder means Table is never Nothing before its values are read.
      utpTPar.Strp(n).Table = New Double(1, 0) {}
      utpTPar.Strp(n).Known = False
    End If
  Next
  
  ' Known is set from the first row only. A blank first row leaves it False even when later rows
  ' were loaded.
  utpTPar.Known = (Trim(txtTab(0, 0)) <> "")
End Sub

Sub ReadStrapValues(ByRef utpTPar As TypeTPar, ByVal StrpID As String, _
                    ByVal strTab2 As String, ByVal dblXVal As Double)
  'Purpose: Read Strapping Values
  'Inputs:  StrpID        - Equipment ID
  '         strTab2       - Value Table
  '         dblXVal       - X Value
  'Updates: utpTpar.Strp - Strapping Table Values
  Dim SQL As String
  Dim i, n, w As Integer
  Dim txtTab(,) As String = New String(0, 0) {}
  Dim dblX, dblY As Double

  i = GetVectorIdx(0, StrpID, utpTPar.ID)                                         'Verify Strap ID
  If i < 0 Then Exit Sub                                                         'Exit if ID do not exist
  If utpTPar.Strp(i).Known = True Then Exit Sub                                  'Exit if already read
  
  ' A missing X reads the whole value table.
  If IsValMissing(dblXVal) = False Then
    SQL = GetStrapValues2_SQL(utpTPar.ID(i), strTab2, "", dblXVal)
  Else
    SQL = GetStrapValues_SQL(utpTPar.ID(i), strTab2, "")
  End If
  ReadArray(utpTPar.Dtb, SQL, txtTab, True)                                      'Read Strap Values table
  ' One spare column is allocated and then trimmed to n. With no non-blank rows n stays -1, which
  ' leaves zero columns and Known False.
  ReDim utpTPar.Strp(i).Table(1, UBound(txtTab) + 2)                             'Transformation Table Values

  n = -1
  For w = 0 To UBound(txtTab)
    If Trim(txtTab(w, 0)) <> "" Then
      n = n + 1
      ' A non-blank row whose X or Y does not parse still takes a column, left at 0,0.
      If IsAppDbl(txtTab(w, 0), dblX) = True Then                                'Verify Strap X-Value
        If IsAppDbl(txtTab(w, 1), dblY) = True Then                              'Verify Strap Y-Value
          utpTPar.Strp(i).Table(0, n) = dblX
          utpTPar.Strp(i).Table(1, n) = dblY
        End If
      End If
    End If
  Next
  ReDim Preserve utpTPar.Strp(i).Table(1, n)

  ' Known depends only on the first row being non-blank.
  utpTPar.Strp(i).Known = (Trim(txtTab(0, 0)) <> "")
End Sub

End Module
End Namespace
