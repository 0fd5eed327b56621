' Declares the program's shared data model: enumerations for modes, rights and bases, the record
' structures that hold a whole flowsheet task, and the module-level variables and constants that
' other code reads and writes by name. TypeBDT is the centre: it combines TypeU, TypeC, TypeV,
' TypeNode, TypeExch, TypeReac, TypeHF, TypeUDE, TypeGroup and per-stream TypeSP arrays, and many
' Public TypeBDT variables hold separate states of the same task side by side. A Module's members
' are shared and visible across the namespace, so all these variables form one global state;
' nothing here guards ownership or access order. Visual Basic structures cannot carry field
' initializers, so TypeLIC, TypeTE, TypeCFG and TypeVTP have Initialize methods that must run
' before their fields are relied on. The constants fix directory, table, file and extension names,
' configuration keys, bracketed flowsheet section headers and numeric values of Excel
' enumerations.
Imports System.Text
Imports Microsoft.Office.Interop.Excel
Imports System.Data.OleDb

Namespace Torlafen.Net

''' <summary>
''' A Module cannot be instantiated, and its Public members are reached directly by name, e.g.
''' BDT.Node.n rather than M02_Declar.BDT.Node.n; a local variable of the same name in other code
''' hides the module member.
''' </summary>
Module M02_Declar
    '=================================================================================
    '===== Data types

    Public Enum ObjMode
        ''' <summary>
        ''' Values step by 100 from Build upward, with Zoom2 (1650) and Move2 (1660) inserted
        ''' between Zoom (1600) and View (1700). A range test such as value &gt;= Zoom And value
        ''' &lt; View therefore matches all three, so renumbering changes the result of any such
        ''' comparison.
        ''' </summary>
        None = 0
        Build = 100
        Reroute = 300
        Redraw = 400
        Reverse = 600
        Move = 700
        Resize = 800
        Rename = 900
        Delete = 1000
        Params = 1100
        Balance = 1200
        Import = 1300
        Export = 1400
        Trend = 1500
        Zoom = 1600
        Zoom2 = 1650
        Move2 = 1660
        View = 1700
        Vari = 1800
        MoveArea = 2000
    End Enum

    ''' <summary>
    ''' Only odd values are used: as bit patterns ViewOnly is 001, CreatePrivate 011, CreateShared
    ''' 101 and FullRights 111. Each rank contains bit 0, FullRights contains every bit of the other
    ''' three, and an ordinary comparison orders them ViewOnly &lt; CreatePrivate &lt; CreateShared
    ''' &lt; FullRights.
    ''' </summary>
    Public Enum RNK
        ViewOnly = 1        '  read only
        CreatePrivate = 3   '  create task
        CreateShared = 5    '  create shared data
        FullRights = 7      '  full rights
    End Enum

    ''' <summary>
    ''' Values run from 0 to 5 without gaps, so an Integer read from storage can be range-checked
    ''' against 0..5 before it is converted to VRS.
    ''' </summary>
    Public Enum VRS
        Lite = 0
        Acad = 1
        Full = 2
        Prof = 3
        Trial = 4
        SaaS = 5     'use http request
    End Enum

    ''' <summary>
    ''' Values are contiguous from 0 to 8, with None at 0. A zero-initialised Integer, such as a
    ''' fresh TypeWorkMode.wMode, therefore holds the same value as WrkMode.None.
    ''' </summary>
    Public Enum WrkMode
        None = 0
        Build = 1
        Node = 2
        Strm = 3
        Exch = 4
        Desc = 5
        View = 6
        Vari = 7
        PDIS = 8
    End Enum

    ''' <summary>
    ''' Basis codes are 0 to 4 and density codes start at 10. Each density code equals its basis
    ''' plus 10: Mass 0 → MasD 10, Mole 1 → MolD 11, Vol 2 → VolD 12. VolN and Cnt have no density
    ''' partner.
    ''' </summary>
    Public Enum BasTP

        '============== Basis
        Mass = 0
        Mole = 1
        Vol = 2
        VolN = 3
        Cnt = 4

        '============== Density
        MasD = 10
        MolD = 11
        VolD = 12
    End Enum

    ''' <summary>
    ''' Label() has no bounds, so it is Nothing in a new DlgType and UBound on it throws until it is
    ''' assigned or ReDim'd; the module-level Dlg is the single shared instance.
    ''' </summary>
    Public Structure DlgType

        Dim Caption As String
        Dim Label() As String
        Dim CaptOK As String
        Dim CaptCancel As String
        Dim BttnOK As Boolean
        Dim CheckVal As Integer

    End Structure

    Public Structure TypeBAL

        Dim Solved As Boolean
        Dim CompBal As Integer

    End Structure

    ''' <summary>
    ''' Holds one complete state of a task. Assigning one TypeBDT to another copies its scalar
    ''' fields and nested structures by value but copies only references for every array inside
    ''' them. After BDT_Prev = BDT, both still share SN1, Node.ID, C.InV and the rest until one side
    ''' ReDims an array or the arrays are cloned. Serializable lets a formatter write the whole
    ''' nested graph; this requires every nested structure to be Serializable too, as TypeU, TypeC,
    ''' TypeV, TypeSP, TypePrep, TypeNode, TypeExch and the others declared below are.
    ''' </summary>
    <Serializable()> Public Structure TypeBDT

        '------------------------------------------
        Dim Desc As String

        '============== Units
        Dim U As TypeU

        '============== components
        Dim C As TypeC

        '============== parameters
        Dim T As TypeV
        ''' <summary>
        ''' The parameter groups share the TypeV layout, so the same code can walk any of them, and
        ''' Strm below, through n, ID, InV and OutV.
        ''' </summary>
        Dim P As TypeV
        Dim X As TypeV
        Dim Eps As TypeV
        Dim A As TypeV

        Dim nViA As Integer
        Dim nViX As Integer

        Dim AtmPres As Double

        '============== stream fractions
        Dim Strm As TypeV

        '============== streams
        Dim SN1() As Integer
        ''' <summary>
        ''' SN1, SN2, MS, NDS and the TypeSP and TypePrep arrays listed under streams are
        ''' independent arrays. Nothing in the structure keeps their lengths in step, so adding or
        ''' removing a stream means resizing each of them.
        ''' </summary>
        Dim SN2() As Integer
        Dim MS() As Integer
        Dim NDS() As Integer
        Dim SDiam() As TypeSP
        Dim SDens() As TypeSP
        Dim SVisc() As TypeSP
        Dim AsWater() As TypeSP
        Dim SModel() As TypeSP
        Dim sTemp() As TypeSP
        Dim SPres() As TypeSP
        Dim SWetn() As TypeSP
        Dim PrepS() As TypeSP
        ''' <summary>
        ''' PrepC is the only two-dimensional Prep array; each of its elements is a TypePrep holding
        ''' a single UDE Integer, like the one-dimensional arrays around it.
        ''' </summary>
        Dim PrepC(,) As TypePrep
        Dim PrepT() As TypePrep
        Dim PrepP() As TypePrep
        Dim PrepX() As TypePrep
        Dim PrepEps() As TypePrep
        Dim PrepAux() As TypePrep
        Dim SWater() As Integer
        Dim SSteam() As String

        '============== hydrostatic pressure
        Dim nHyS As Integer
        ''' <summary>
        ''' Counts such as nHyS, nEnS and nStS are separate fields from HyS, EnS and StS. A count
        ''' and the UBound of its array can therefore differ, and code that changes one has to keep
        ''' the other in step.
        ''' </summary>
        Dim HyS() As Integer

        '============== pumps
        Dim NPump() As Integer
        ''' <summary>
        ''' PPump is the only two-dimensional pump array and holds Doubles, while NPump holds
        ''' Integers.
        ''' </summary>
        Dim PPump(,) As Double

        '============== pipes
        Dim LPipe() As Double
        Dim DPipe() As Double
        Dim EpsPipe() As Integer
        Dim PRPipe() As Integer
        Dim T1Pipe() As Integer
        Dim T2Pipe() As Integer

        '============== enthalpy streams
        Dim nEnS As Integer
        Dim EnS() As Integer

        '============== stream fractions
        Dim nStS As Integer
        Dim StS() As Integer

        '============== balance base
        Dim FlowBas() As Integer
        Dim ConcBas() As Integer

        '============== nodes
        Dim Node As TypeNode
        ''' <summary>
        ''' Node, Exch, HNode, Reac and RNode each carry their own n and n_Old counts with their
        ''' arrays. HNode.Node and RNode.Node are Integer arrays, so they refer to nodes by
        ''' position, not by the String IDs in Node.ID.
        ''' </summary>
        Dim Exch As TypeExch
        Dim HNode As TypeHNode

        '============== reactors
        Dim Reac As TypeReac
        Dim RNode As TypeRNode

        '============== balance equations
        Dim F As TypeHF
        Dim Com As TypeCom
        Dim Model As TypeModel
        Dim UDE As TypeUDE
        Dim Group As TypeGroup
        ''' <summary>
        ''' Yield reuses TypeGroup, so groups and yields share the three-index Memb layout.
        ''' </summary>
        Dim Yield As TypeGroup

        '============== miscellaneous parameters  
        Dim ExpTarget As String
        Dim ExpQmin As String
        Dim BalTime2 As String
        Dim BalStep As Integer
        Dim DayHour1 As String
        ''' <summary>
        ''' These are Integer arrays, unlike the String tag lists G_OutOfExp and G_OutOfExp2
        ''' declared later among the module variables.
        ''' </summary>
        Dim OutOfExp() As Integer       '  variables with no exports
        Dim OutOfExp2() As Integer      '  variables with no exports

        '============== general parameters  
        Dim BalTime1 As String
        Dim BalBas As Integer
        Dim StockFact As Double
        Dim EColor As Integer
        Dim NColor As Integer
        Dim CColor As Integer
        Dim SColor() As Integer

        '============== variations
        Dim Vari As TypeVari

        '============== indicators
        Dim Solved As Boolean
        Dim BasicSI As Boolean
        ''' <summary>
        ''' Each DelRec entry pairs a String type tag with two Integer IDs; the array is Nothing
        ''' until first allocated.
        ''' </summary>
        Dim DelRec() As TypeRec

    End Structure

    ''' <summary>
    ''' Per-component data. One-dimensional arrays such as ID, Desc, MW and FHeat take one index,
    ''' while Tp, InV, OutV, MErr, AbsErr, ImpRef, ExpTag, OrigSet and Comm repeat TypeV's
    ''' per-variable fields with a second dimension. MwOK and FHeatOK are False in a new instance.
    ''' </summary>
    <Serializable()> Public Structure TypeC

        Dim n As Integer
        ''' <summary>
        ''' n_Old is a separate field from n, so after n changes the pair still shows the earlier
        ''' count. The same n/n_Old pair appears in TypeCom, TypeExch, TypeGroup, TypeHF, TypeHNode,
        ''' TypeNode, TypeRNode, TypeReac, TypeSRC, TypeTRG, TypeUDE and TypeV.
        ''' </summary>
        Dim n_Old As Integer
        Dim ID() As String
        Dim Desc() As String
        Dim DtbID() As String
        Dim DtbPos() As Integer
        Dim DtbTp() As Integer
        Dim MW() As Double
        Dim MwOK As Boolean
        Dim FHeat() As Double
        Dim FHeatOK As Boolean
        Dim NEC() As Integer
        Dim CHL() As String      'chemical formulae 
        Dim Tp(,) As String      'variables types
        Dim InV(,) As Double     'original input varibles
        Dim OutV(,) As Double    'final output variables     
        Dim MErr(,) As Double    'model relative errors 
        Dim AbsErr(,) As Double 'model absolute errors
        Dim ImpRef(,) As String
        Dim ExpTag(,) As String
        Dim OrigSet(,) As String
        Dim Comm(,) As String
        Dim EC(,) As String
        Dim ECX(,) As String
        Dim MolV(,) As Double

    End Structure

    <Serializable()> Public Structure TypeCom

        Dim n As Integer
        Dim n_Old As Integer
        Dim Txt() As String

    End Structure

    ''' <summary>
    ''' TypeCRTF is not marked Serializable, unlike TypePAR, which carries the same NameZ, VarTP and
    ''' VarIdx fields.
    ''' </summary>
    Public Structure TypeCRTF

        Dim NameZ As String
        Dim VarTP As String
        Dim VarIdx As Integer
        Dim MaxLen As Integer
        Dim Capt() As String

    End Structure

    ''' <summary>
    ''' Six groups of three parallel arrays (value as String, type tag as String, error as Double)
    ''' for M, C, T, P, X and Eps. The C group is two-dimensional like TypeC's per-variable arrays;
    ''' the other groups are one-dimensional.
    ''' </summary>
    <Serializable()> Public Structure TypeDCS

        '-----------------------------
        Dim MVal() As String
        Dim MTp() As String
        Dim MErr() As Double
        '-----------------------------
        Dim CVAL(,) As String
        Dim CTp(,) As String
        Dim CERR(,) As Double
        '-----------------------------
        Dim TVal() As String
        Dim TTP() As String
        Dim TERR() As Double
        '-----------------------------
        Dim PVal() As String
        Dim PTP() As String
        Dim PERR() As Double
        '-----------------------------
        Dim XVAL() As String
        Dim XTP() As String
        Dim XERR() As Double
        '-----------------------------
        Dim EpsVAL() As String
        Dim EpsTP() As String
        Dim EpsERR() As Double

    End Structure

    ''' <summary>
    ''' The four fields have the same names as TypeCFG.SThick, FNode, FStrm and FCom and as the
    ''' STHICK, FNODE, FSTRM and FCOM keys, but nothing here copies values between them.
    ''' </summary>
    Public Structure TypeDRW

        Dim SThick As Integer
        Dim FNode As Integer
        Dim FStrm As Integer
        Dim FCom As Integer

    End Structure

    ''' <summary>
    ''' Atom, Frac and Aux are declared without bounds; the (n,200) shape exists only after a ReDim.
    ''' Both bounds are inclusive, so ReDim Atom(n, 200) gives (n+1)×201 elements.
    ''' </summary>
    <Serializable()> Public Structure TypeELM

        Dim n As Integer
        Dim CName() As String
        Dim ID() As String '  (n)
        Dim Idx() As Integer '   (n)
        Dim AW() As Double '    (n)
        Dim Atom(,) As Double '  (n,200)
        Dim Frac(,) As Double '  (n,200)
        Dim Aux(,) As Integer '  (n,200)

    End Structure

    ''' <summary>
    ''' G_Exc and G_Exc_Init are two independent instances of this type; assigning one to the other
    ''' shares the Arr array.
    ''' </summary>
    <Serializable()> Public Structure TypeExc

        Dim PathXLS As String
        Dim NameXLS As String
        Dim JustNameXLS As String
        Dim FullNameXLSX As String
        Dim Arr(,) As String

    End Structure

    ''' <summary>
    ''' HI, HO, CI and CO are two-dimensional Integer arrays, while CS and HS are one-dimensional.
    ''' QH, QC, Q, LMTD and HTC are Double arrays, and ExpTagQ and ExpTagHTC hold String tags beside
    ''' Q and HTC.
    ''' </summary>
    <Serializable()> Public Structure TypeExch

        Dim n As Integer
        Dim n_Old As Integer
        Dim ID() As String '  (n)
        Dim Desc() As String
        Dim Area() As Double
        Dim Pass() As Integer
        Dim BAL() As Integer
        Dim CS() As Integer
        Dim HS() As Integer
        Dim HI(,) As Integer
        Dim HO(,) As Integer
        Dim CI(,) As Integer
        Dim CO(,) As Integer
        Dim QH() As Double
        Dim QC() As Double
        Dim Q() As Double
        Dim LMTD() As Double
        Dim HTC() As Double
        Dim ExpTagQ() As String
        Dim ExpTagHTC() As String

    End Structure

    ''' <summary>
    ''' Not Serializable because Dbs holds a live OleDbConnection. vaMixC, vaElmC and vaElmM are
    ''' arrays whose elements are themselves two-dimensional String arrays, and vvTHP and vvCRT are
    ''' jagged, so each inner array must be allocated separately before it is indexed. Open is a
    ''' plain Boolean and can disagree with Dbs.State unless both are updated together.
    ''' </summary>
    Public Structure TypeFCH

        Dim Open As Boolean
        Dim Dbs As OleDbConnection
        Dim Arr(,) As String
        Dim Comp(,) As String
        Dim vaMixC()(,) As String
        Dim vaElmC()(,) As String
        Dim vaElmM()(,) As String
        Dim vvTHP()() As String
        Dim vvCRT()() As String

    End Structure

    ''' <summary>
    ''' All coordinates are Integers. The one-dimensional arrays and the two-dimensional X1F..Y2F
    ''' arrays are independent and each needs its own ReDim. GUI, GUI_Init and GUI_Prev share these
    ''' arrays after a plain assignment.
    ''' </summary>
    <Serializable()> Public Structure TypeGUI

        Dim X1N() As Integer
        Dim Y1N() As Integer
        Dim X2N() As Integer
        Dim Y2N() As Integer
        Dim xCTR() As Integer
        Dim yCTR() As Integer
        Dim rCirc() As Integer
        Dim SDir() As Integer
        Dim X1S() As Integer
        Dim Y1S() As Integer
        Dim PPL() As Integer
        Dim X1F(,) As Integer
        Dim Y1F(,) As Integer
        Dim X2F(,) As Integer
        Dim Y2F(,) As Integer
        Dim X1D() As Integer
        Dim Y1D() As Integer
        Dim ID As String
        Dim X1I As Integer
        Dim Y1I As Integer
        Dim X2I As Integer
        Dim Y2I As Integer
        Dim Opt As Integer

    End Structure

    ''' <summary>
    ''' Memb is three-dimensional, and ReDim Preserve can change only its last dimension. Adding a
    ''' group or a member in an earlier dimension therefore means allocating a new array and copying
    ''' the old contents across.
    ''' </summary>
    <Serializable()> Public Structure TypeGroup

        Dim n As Integer
        Dim n_Old As Integer
        Dim ID() As String
        Dim Memb(,,) As String
        '       1st. index is for the mok.id
        '       2nd. member
        '3rd. param. (com.id,tp,var)

    End Structure

    ''' <summary>
    ''' Coef (Double) and CoefA (Integer) are separate two-dimensional arrays, and nothing in the
    ''' structure forces them to the same shape.
    ''' </summary>
    <Serializable()> Public Structure TypeHF

        Dim n As Integer
        Dim n_Old As Integer
        Dim ID() As String
        Dim Desc() As String
        Dim Coef(,) As Double
        Dim CoefA(,) As Integer

    End Structure

    <Serializable()> Public Structure TypeHNode

        Dim n As Integer
        Dim n_Old As Integer
        Dim Node() As Integer  ' (n)
        Dim Func(,,) As Integer   ' (n,10,2)

    End Structure

    Public Structure TypeMAX

        Dim NS As Integer
        Dim NN As Integer
        Dim NE As Integer
        Dim NA As Integer
        Dim NGM As Integer
        Dim NUE As Integer
        Dim NC As Integer

    End Structure

    <Serializable()> Public Structure TypeModel

        Dim n As Integer                    '  pocet komponent 
        Dim IPOSNODE() As Integer

    End Structure

    Public Structure TypeNED

        Dim n() As Integer
        Dim E() As Integer
        Dim D() As Integer

    End Structure

    ''' <summary>
    ''' Wraps an array of TypeSFrac so that NodeSFrac() holds a separate StrmFrac array for each
    ''' entry. The result is a jagged structure whose inner arrays are allocated one entry at a
    ''' time.
    ''' </summary>
    <Serializable()> Public Structure TypeNSFrac

        Dim StrmFrac() As TypeSFrac

    End Structure

    <Serializable()> Public Structure TypeNode

        Dim n As Integer
        Dim n_Old As Integer       'original number of nodes
        Dim ID() As String
        Dim Desc() As String
        Dim nInS() As Integer      '(n)
        Dim InS(,) As Integer
        Dim nHyN As Integer '(n)      hydrostatic nodes
        Dim HyN() As Integer '(n)
        Dim BaN() As Integer '(n)
        Dim HyH() As Double '(n)
        Dim Pres() As Integer
        Dim NeN(,) As Integer '(n,20)
        Dim Pict() As Integer '(n)

    End Structure

    Public Structure TypeOra

        Dim TNS As String
        Dim Owner As String
        Dim User As String
        Dim Pass As String

    End Structure

    ''' <summary>
    ''' Every field is a scalar or a String, so PAR_Old = PAR makes a fully independent copy; later
    ''' changes to PAR never show through PAR_Old.
    ''' </summary>
    <Serializable()> Public Structure TypePAR

        '-----------------------------------------
        ' Property
        Dim TabIdx As Integer
        Dim TabTag As String
        Dim wMode As Integer
        Dim VarTP As String
        Dim VarIdx As Integer
        Dim NameZ As String
        Dim DescZ As String
        Dim ZTP As String
        Dim ZVAL As String
        Dim ZERR As String
        Dim SN1 As String
        Dim SN2 As String

    End Structure

    ''' <summary>
    ''' Shared is a Visual Basic keyword, so the field is declared as [Shared]. Most fields line up
    ''' with the directory constants G_CONF, G_DATA, G_DATA_EXCEL, G_DOCS, G_LOGBOOK, G_TASK,
    ''' G_SHARED and G_USER.
    ''' </summary>
    Public Structure TypePathTo

        Dim App As String
        Dim Conf As String
        Dim Data As String
        Dim DataExcel As String
        Dim Docs As String
        Dim Task As String
        Dim LogBook As String
        Dim [Shared] As String
        Dim SharedReport As String
        Dim SharedYield As String
        Dim User As String
        Dim UserDir As String
        Dim UserPrint As String
        Dim UserReport As String
        Dim UserYield As String

    End Structure

    <Serializable()> Public Structure TypePrep

        '================= User defined equation U($.XXX)

        Dim UDE As Integer

    End Structure

    Public Structure TypeLIC

        Dim AppName As String         '  Application name
        Dim LicensedTo As String      '  Licensed to
        Dim AppVersion As String      '  Application version 
        Dim PromDate As String        '  Promotion date

        ''' <summary>
        ''' Structure fields cannot have initializers, so a new TypeLIC starts with all four Strings
        ''' set to Nothing. Initialize replaces them with zero-length strings, after which .Length
        ''' or .Trim can be called on them without a Nothing check.
        ''' </summary>
        Public Sub Initialize()

            AppName = ""
            LicensedTo = ""
            AppVersion = ""
            PromDate = ""

        End Sub

    End Structure


    ''' <summary>
    ''' The Integer count is separate from the two String arrays, so it and their UBound can differ
    ''' unless both are updated together.
    ''' </summary>
    <Serializable()> Public Structure TypePrevTasks

        Dim Pocet As Integer
        Dim Cesta() As String
        Dim Jmeno() As String

    End Structure

    Public Structure TypeRGT

        Dim Admin As Boolean
        Dim UserRank As Integer

    End Structure

    Public Structure TypeRHC

        Dim Accum As Double
        Dim Dens As Double
        Dim Visc As Double
        Dim Drop As Double
        Dim FF As Double
        Dim Re As Integer
        Dim MW As Double
        Dim T As Double
        Dim P As Double

    End Structure

    ''' <summary>
    ''' Node, InvR, NR and ReH are one-dimensional Integer arrays. Reac is two-dimensional, and RExt
    ''' and ExpTagRE add a Double and a String table of their own.
    ''' </summary>
    <Serializable()> Public Structure TypeRNode

        Dim n As Integer
        Dim n_Old As Integer
        Dim Node() As Integer '(n)              nodes
        Dim InvR() As Integer '(n)
        Dim NR() As Integer  '(n)
        Dim ReH() As Integer  '(n)
        Dim Reac(,) As Integer  '(n,30)
        Dim RExt(,) As Double
        Dim ExpTagRE(,) As String

    End Structure

    ''' <summary>
    ''' Heat/HeatA and SC/SCA each pair a Double array with an Integer array of the same base name,
    ''' the same pairing TypeHF uses for Coef and CoefA.
    ''' </summary>
    <Serializable()> Public Structure TypeReac

        Dim n As Integer
        Dim n_Old As Integer
        Dim ID() As String
        Dim Desc() As String
        Dim Heat() As Double
        Dim HeatA() As Integer
        Dim SC(,) As Double
        Dim SCA(,) As Integer

    End Structure

    <Serializable()> Public Structure TypeRec

        Dim Tp As String
        Dim ID As Integer
        Dim ID2 As Integer

    End Structure

    ''' <summary>
    ''' The geometry arrays are Single rather than Double, so coordinates carry about seven
    ''' significant digits. The three Boolean flag arrays are separate from the coordinate arrays
    ''' and must be sized alongside them.
    ''' </summary>
    <Serializable()> Public Structure TypeSFrac

        Dim n As Integer          '  number of fractions
        Dim Sdir As Integer       '  stream directiom
        Dim Out As Boolean      '  outside
        Dim Env As Boolean      '  environment
        Dim Inside As Boolean     '  inside node            
        Dim X1() As Single
        Dim Y1() As Single
        Dim X2() As Single
        Dim Y2() As Single
        Dim w() As Single
        Dim H() As Single
        Dim Vert() As Boolean
        Dim Horz() As Boolean
        Dim Angd() As Boolean

    End Structure

    ''' <summary>
    ''' A value type with two Doubles and four Integers. An array of TypeSP stores the records
    ''' inline, so SDiam(i).Val = x writes into the array element itself. Copying SDiam(i) into a
    ''' local and changing the local leaves the array untouched.
    ''' </summary>
    <Serializable()> Public Structure TypeSP

        Dim Val As Double
        Dim Var As Integer
        Dim UDE As Integer
        Dim Flag As Integer
        Dim V As Double
        Dim Model As Integer

    End Structure

    ''' <summary>
    ''' HServer and EPrefix have the same names as TypeCFG.HServer and TypeCFG.EPrefix.
    ''' </summary>
    Public Structure TypeSQL

        Dim HServer As String         '  Host server
        Dim EPrefix As String         '  Existing prefix

    End Structure

    ''' <summary>
    ''' Each array is indexed by source position, and src() selects TXT/CSV (0) or SQL (1). Ole and
    ''' Ora are NonSerialized, so after deserialization they are Nothing and any connection has to
    ''' be opened again, while OleFailed and OraFailed are kept. Obj, WS and the DataSet arrays are
    ''' serialized along with the rest, so a formatter succeeds only if whatever is stored in Obj
    ''' and WS is serializable.
    ''' </summary>
    <Serializable()> Public Structure TypeSRC
        Dim n As Integer
        Dim n_Old As Integer
        Dim ID() As String
        Dim Cnn() As String
        Dim SRV() As String
        Dim USR() As String
        Dim PSW() As String
        Dim VTAB() As String          'variables table
        Dim TCOL() As String          'tagnames column
        Dim DCOL() As String          'descriptions column
        Dim VCOL() As String          'values column
        Dim UKCOL() As String         'column with unique identificator
        Dim QCOL() As String          'quality column
        Dim QVAL() As String          'good quality value
        Dim TTAB() As String          'table with tagnames
        Dim TCOLT() As String         'tagnames column
        Dim UKCOLT() As String        'column with unique identificator
        Dim UCOLT() As String         'column with unique identificator
        Dim UTAB() As String          'table with units ID's abd description
        Dim UKCOLU() As String        'compare column
        Dim UCOLU() As String         'column with ID unit  

        '=========== table/db types
        Dim TTP() As String           '  tagnames table type
        Dim DTP() As String           '  descriptions table type
        Dim VTP() As String           '  variables table type
        Dim QTP() As String           '  quality column type
        Dim src() As Integer         '  0=TXT/CSV or 1=SQL
        Dim FMT() As Integer         '  variable in rows (0) or cols (1)
        Dim BASIS() As Integer       '  basis (0)=SI or (1)=EngUS
        Dim STAMP() As Integer       '  timestamp   ACTIVE ONLY 
        Dim TStep() As Integer       '  time step      NOT USED
        Dim PICnn As Boolean         '  creating new pi connection

        '=========== TXT/CSV
        Dim Obj() As Object           '  ADODB.Field
        <NonSerialized()> Dim Ole() As OleDbConnection
        <NonSerialized()> Dim Ora() As Oracle.ManagedDataAccess.Client.OracleConnection
        Dim OleFailed() As Date
        Dim OraFailed() As Date

        '=========== EXCEL workseets
        Dim WS As Object
        Dim ds() As DataSet
        Dim dsf() As DataSet
        Dim rf() As String
        ''' <summary>
        ''' SQLite is an array whose elements are two-dimensional String arrays, so each element
        ''' must be allocated before it is indexed.
        ''' </summary>
        Dim SQLite()(,) As String

        Dim Changed As Boolean      '  changed, save souces.in   NOT USED

    End Structure

    ''' <summary>
    ''' Every field is a scalar or a String, so SEL_Old = SEL takes a fully independent snapshot.
    ''' </summary>
    <Serializable()> Public Structure TypeSel

        Dim DstTP As String
        Dim SelID As String
        Dim SelDesc As String
        Dim SelPos As Integer
        Dim ForUDF As Boolean

    End Structure

    <Serializable()> Public Structure TypeTE

        Dim ID() As String
        Dim Desc() As String
        Dim Pos() As Integer
        Dim UDE() As String
        Dim Ext() As String

        ''' <summary>
        ''' ReDim with an upper bound of 2 gives each of the five arrays three elements, indices 0
        ''' to 2, and discards earlier contents because Preserve is not used. The arrays stay the
        ''' same length only while later code resizes all five together.
        ''' </summary>
        Public Sub Initialize()

            ReDim ID(2)
            ReDim Desc(2)
            ReDim Pos(2)
            ReDim UDE(2)
            ReDim Ext(2)

        End Sub

    End Structure

    ''' <summary>
    ''' A through G, MW, Tmin and Tmax are Double arrays, followed by CName, xMole, cPos and CTp,
    ''' the same four fields that end TypeCRT. The bracketed [G] declares a field named G; inside
    ''' TypeTHP it hides the module constant G.
    ''' </summary>
    <Serializable()> Public Structure TypeTHP

        Dim n As Integer
        Dim A() As Double
        Dim b() As Double
        Dim C() As Double
        Dim D() As Double
        Dim E() As Double
        Dim f() As Double
        Dim [G] As Double()
        Dim MW() As Double
        Dim Tmin() As Double
        Dim Tmax() As Double
        '-------------------------------------
        Dim CName() As String
        Dim xMole() As Double
        Dim cPos() As Integer
        Dim CTp() As Integer

    End Structure

    ''' <summary>
    ''' Almost every field is a one-dimensional array with one entry per position up to n. Here C,
    ''' M, T, P, X and A are String arrays, unlike TypeBDT, where the same letters name TypeC and
    ''' TypeV records.
    ''' </summary>
    <Serializable()> Public Structure TypeTRG

        Dim n As Integer
        Dim n_Old As Integer
        Dim ID() As String
        Dim TRG() As Integer
        Dim FMT() As Integer
        Dim BASIS() As Integer
        Dim VSIZE() As Integer
        Dim VCOL() As String
        Dim VTAB() As String
        Dim MF() As String
        Dim C() As String
        Dim HF() As String
        Dim M() As String
        Dim T() As String
        Dim P() As String
        Dim X() As String
        Dim Eps() As String
        Dim A() As String
        Dim HTC() As String
        Dim Q() As String
        Dim QMIN() As String
        Dim Re() As String
        Dim Delim() As String
        Dim PREF() As Integer
        Dim Msrd() As String
        Dim CALC() As String
        Dim AbsErr() As String
        Dim DELIM2() As String
        Dim PREF2() As Integer
        Dim CSV() As String
        Dim Changed As Boolean

    End Structure

    ''' <summary>
    ''' Not Serializable; Data is two-dimensional, while FirstRow, FirstCol and Row are
    ''' one-dimensional. TSRC() holds one record of this type per element.
    ''' </summary>
    Public Structure TypeTSRC

        Dim Datum As String
        Dim File As String
        Dim FirstRow() As String
        Dim FirstCol() As String
        Dim Data(,) As String
        Dim Row() As String

    End Structure

    ''' <summary>
    ''' Fifteen String fields, one per quantity, held once per TypeBDT as its U field.
    ''' </summary>
    <Serializable()> Public Structure TypeU

        Dim Flow As String
        Dim Conc As String
        Dim Temp As String
        Dim Pres As String
        Dim Wetn As String
        Dim Heat As String
        Dim Spen As String
        Dim Leng As String
        Dim Volu As String
        Dim Dens As String
        Dim Visc As String
        Dim HTC As String
        Dim Mass As String
        Dim Mole As String
        Dim Cnt As String

    End Structure

    <Serializable()> Public Structure TypeUDE

        Dim n As Integer
        Dim n_Old As Integer         '  in case of changes
        Dim ID() As String
        Dim Desc() As String
        Dim Body() As String
        Dim Used() As Integer

    End Structure

    ''' <summary>
    ''' Every field is a scalar or a String, so USR_Init and ADM are independent copies after
    ''' assignment. Lang, Debug, VersionNum, Charset and FName share names with TypeCFG fields, but
    ''' nothing here links them.
    ''' </summary>
    <Serializable()> Public Structure TypeUsr

        Dim ID As String
        Dim Desc As String
        Dim Rank As String
        Dim Pass As String

        Dim Lang As Integer
        Dim CFG As String           '  default configuration
        Dim Debug As Integer             '  debug flag
        Dim VersionNum As Integer
        Dim Charset As Integer
        Dim FName As String

    End Structure

    ''' <summary>
    ''' The one-dimensional counterpart of TypeC's variable arrays: it has the same field names (Tp,
    ''' InV, OutV, MErr, AbsErr, ImpRef, ExpTag, OrigSet, Comm) with one index instead of two. The
    ''' same code can therefore handle T, P, X, Eps, A and Strm in TypeBDT.
    ''' </summary>
    <Serializable()> Public Structure TypeV

        Dim n As Integer                    '  variables to be set
        Dim n_Old As Integer
        Dim ID() As String                  '  stream ID
        Dim Desc() As String
        Dim Tp() As String
        Dim InV() As Double
        Dim OutV() As Double
        Dim MErr() As Double
        Dim AbsErr() As Double
        Dim ImpRef() As String
        Dim ExpTag() As String
        Dim OrigSet() As String
        Dim Comm() As String

    End Structure

    ''' <summary>
    ''' Known is False in a new instance, and XTAG is Nothing until allocated; ImpTag() holds one
    ''' such record per element.
    ''' </summary>
    <Serializable()> Public Structure TypeValDCS

        '------------------------------------------
        Dim Known As Boolean

        '------------------------------------------
        'Source,File,Row,Col,RecType,RecID
        Dim XTAG(,) As String

    End Structure

    Public Structure TypeValTp

        Dim M As String
        Dim n As String
        Dim f As String
        Dim z As String
        Dim MC As String
        Dim MN As String
        Dim NN As String
        Dim No As String

    End Structure

    <Serializable()> Public Structure TypeVari

        Dim ID As Integer
        Dim TempID As Integer
        Dim Desc As String
        Dim Param As Integer
        Dim Updated As Boolean

    End Structure

    ''' <summary>
    ''' WRK, WRK_Init and WRK_Prev copy their scalar fields on assignment but share the Caption and
    ''' Label arrays until one of them is reallocated.
    ''' </summary>
    <Serializable()> Public Structure TypeWRK

        ' Generalised property structure

        '============================= property part
        Dim Mode As Integer
        Dim Caption() As String
        Dim Label() As String
        Dim CaptOK As String
        Dim CaptCancel As String
        Dim CaptCheck As String
        '============================= work part
        Dim Path As String
        Dim JustName As String
        Dim Ext As String
        Dim Pattern As String
        Dim PressedOK As Boolean
        Dim Checked As Boolean

    End Structure

    ''' <summary>
    ''' Both fields are Integers, so PrevWorkMode = WorkMode takes a complete snapshot.
    ''' </summary>
    <Serializable()> Public Structure TypeWorkMode

        Dim wMode As Integer
        Dim OMode As Integer

    End Structure

    ''' <summary>
    ''' Every field is a scalar, so ZM_Old and ZM_Init hold independent copies after assignment.
    ''' Scale factors come in absolute and normalized forms, and LimX1..LimY2 give two corner points
    ''' of the model area.
    ''' </summary>
    <Serializable()> Public Structure TypeZM

        '============================ Global view

        Dim NScreens As Integer          '  Number of chose screens
        Dim MenuPres As Integer
        Dim Scrollbars As Boolean
        Dim GridLines As Boolean
        Dim StrmValues As Boolean
        Dim MenuPrev As Integer
        Dim ViewFlow As Boolean
        Dim ViewTemp As Boolean
        Dim ViewPres As Boolean
        Dim ViewWetn As Boolean
        Dim ViewAll As Boolean
        Dim TrackComp As Integer

        '============================ Scale factors (Abs)

        Dim FactX As Double       '  scale factor in X axis
        Dim FactY As Double       '  scale factor in Y axis

        '============================ Scale factors (Normalized)

        Dim FactNormX As Double   '  scale factor in X axis
        Dim FactNormY As Double   '  scale factor in Y axis
        Dim FactOneS As Double    '  scale factor to View one stream
        Dim FactFullA As Double   '  full area factor 
        Dim ZoomXtoY As Double    '  ratio of y/x max(DIF)

        '============================ Parameters

        Dim X1 As Double          '  global move parameter in X direction
        Dim Y1 As Double          '  global move parameter in Y direction
        Dim LimX1 As Double       '  Model area limit x1
        Dim LimY1 As Double       '  Model area limit y1
        Dim LimX2 As Double       '  Model area limit x2
        Dim LimY2 As Double       '  Model area limit y2

        '================================ 

        Dim NodePict As Boolean

    End Structure

    Public Structure TypeBox
        Dim X1 As Single     ' box coordinates (twips)
        Dim Y1 As Single
        Dim Width As Single    '  width and height (twips)
        Dim Height As Single
        Dim X2 As Single     '  7. point coordinates (twips)
        Dim Y2 As Single
    End Structure

    ''' <summary>
    ''' Every field is a scalar or a String, so TM_Init = TM makes a full copy.
    ''' </summary>
    <Serializable()> Public Structure TypeTime
        Dim DateValue As String       '  "dd.mm.rrrr"
        Dim HourValue As String       '  "hh"
        Dim TimeChanged As Boolean
        Dim Canceled As Boolean     '  Property was canceled
        Dim BegTime As Boolean
        Dim DateOnly As Boolean       '  show only date
        Dim DateHours As Boolean      '  show date and hours
        Dim Minutes As Boolean        '  show date and hours and minutes
        Dim ToActHour As Boolean      '  to actual hour
        Dim YearCount As Integer
        Dim BalStep As Integer
        Dim DayHour As Integer        '  Day(0) or hour(1)
        Dim Title As String
    End Structure

    ''' <summary>
    ''' Like TypeBox without Width and Height but with a Used flag; NewLine and the SF() array are
    ''' of this type.
    ''' </summary>
    Public Structure TypeBox2
        Dim X1 As Single     ' box coordinates (twips)
        Dim Y1 As Single
        Dim X2 As Single     '  7. point coordinates (twips)
        Dim Y2 As Single
        Dim Used As Boolean
    End Structure

    Public Structure TypeMouse
        Dim X As Single
        Dim Y As Single
    End Structure

    ' Task structure

    Public Structure TypeTSK
        ''' <summary>
        ''' AppVersion is an Integer here but a String in TypeLIC, so moving a value between the two
        ''' needs a conversion.
        ''' </summary>
        Dim AppVersion As Integer        '  Application version 
        Dim LicensedTo As String          '  Licensed to
        Dim PromDate As String          '  Promotion date
        Dim AutoMode As Boolean        '  Automatic mode in case of batch run
        Dim DLLMode As Boolean        '  Automatic mode in case of DLL run
        Dim AutoRep As Boolean        '  Automatic report 
        Dim AutoTime2 As String
        Dim TaskChanged As Boolean        '  task changed 8/98
        Dim MsgRead As Boolean        '  Message has already been read
        Dim ErrNumber As Integer          '  Error number in case of run-time error
    End Structure

    '=================================================================================
    ' 
    ' This module contains all type declarations
    '

    '========= general variables

    Public G_Bits As Integer
    Public G_EPPlus As Boolean
    Public G_SQLite As Boolean
    Public G_IterMess As String
    Public G_TagC As String
    Public G_GUIx As Integer
    Public G_GUIy As Integer
    Public G_GUIbw As Integer
    Public G_Stop As Boolean
    Public G_CurValue As Double
    Public G_MaxValue As Integer
    Public G_CompVal(,) As Double
    Public G_ZeroFlowC As Boolean

    '========= general constants

    ' ================== Global flag


    Public Const G_AllowedToUse As Boolean = True
    Public Const G_Fake As String = "?"

    ''' <summary>
    ''' Written with a period as decimal separator. Val parses them the same way under any culture,
    ''' whereas culture-sensitive conversions such as CDbl read them by the current culture's
    ''' separator. The four values rise 0.001 → 0.01 → 0.05 → 0.1.
    ''' </summary>
    Public Const G_SRatioStrict As String = "0.001"
    Public Const G_SRatioDetailed As String = "0.01"
    Public Const G_SRatioDef As String = "0.05"
    Public Const G_SRatioBene As String = "0.1"

    ' Partial component fractions for stream balance and source generating
    Public Const G_EstimH2O As Double = 0.15 '  

    Public Const G_FactHN As Double = 1.0 '  


    ''' <summary>
    ''' Under the default binary comparison, = is case-sensitive, so component names must match
    ''' "Water", "Steam" and "Argon" exactly unless a case-insensitive comparison is used.
    ''' </summary>
    Public Const G_Water As String = "Water"
    Public Const G_Steam As String = "Steam"
    Public Const G_Argon As String = "Argon"

    ' ================== contact information

    Public Const G_URL As String = "http://www.vendor.example"
    Public Const G_Email As String = "support@vendor.example"
    Public Const G_Phone1 As String = "+1 555 0100"
    Public Const G_Phone2 As String = ""
    Public Const G_QuabeRo As String = "(c) Sample Vendor Ltd."
    Public Const G_Street As String = "Sample Street 1"
    Public Const G_City As String = "00000  Sample City"
    Public Const G_State As String = "Czech Republic"


    Public Const G_AttemptsMax As Integer = 3 '  Max.number of  invalid retries

    Public Const G_BlowfishPass As String = "<BLOWFISH_PASSWORD>"

    Public Const G_Strip As Integer = 4 ' maximum stripes for nodes and exchangers

    Public Const MinFont As Integer = 3
    Public Const AvgStrmFont As Integer = 2
    Public Const MinScreenHeight As Integer = 600
    Public Const MinScreenWidth As Integer = 800
    Public Const MinWidthX As Integer = 80

    ''' <summary>
    ''' The two marks differ by 1.0E+29, so values assigned directly from them stay distinguishable
    ''' by equality. A value that has passed through arithmetic is safer compared with a tolerance
    ''' scaled by the mark.
    ''' </summary>
    Public Const G_MissValMark As Double = 8.0E+29 '  missing value mark
    Public Const G_NonmeasMark As Double = 9.0E+29 '  nonmeasured data mark
    Public Const G_EpsMiss As Double = 0.000001 ' epsilon for missing value

    Public Const G_Eps As Double = 0.00000001 '  epsilon for string evaluation purposes
    Public Const G_Status999 As Double = 999 '  automatic flag value for generated streams

    Public Const G_StoichEps As Double = 0.01 '
    ''' <summary>
    ''' These defaults share names with TypeCFG.EpsA and EpsR and with the EPSA and EPSR keys;
    ''' nothing here copies them into a TypeCFG.
    ''' </summary>
    Public Const G_DefaultEpsA As Double = 0.00000000000001 '
    Public Const G_DefaultEpsR As Double = 0.0001 '
    Public Const G_MaxZero As Double = 0.00000000000001 '
    Public Const G_PZ As String = "PZ" '
    Public Const G_EpsFCH As Double = 0.0000001 '
    ''' <summary>
    ''' The two gas constants agree: 8314.5 J/(kmol·K) divided by 101325 Pa per atm gives about
    ''' 0.08206 atm·m³/(kmol·K), close to 0.082053.
    ''' </summary>
    Public Const G_GasConst As Double = 0.082053 '  universal gas constant [atm*M^3/K*kM]
    Public Const G_R As Double = 8314.5 '  universal gas constant [J/kM*K]
    ''' <summary>
    ''' 273.15 K is 0 °C and 101325 Pa is one standard atmosphere; pStand below repeats the same
    ''' pressure.
    ''' </summary>
    Public Const tNorm As Double = 273.15 '  normal temperature
    Public Const pNorm As Double = 101325.0 '  normal pressure
    ''' <summary>
    ''' 298.15 K is tNorm + 25 and tStand20 is tNorm + 20, i.e. 25 °C and 20 °C.
    ''' </summary>
    Public Const tStand25 As Double = 298.15 '  calculation pressure
    Public Const tStand20 As Double = 293.15 '  calculation pressure
    Public Const pStand As Double = 101325.0 '  calculation pressure
    ''' <summary>
    ''' Math.PI is 3.141592653589793, so this 15-digit constant differs from it by about 3E-15.
    ''' </summary>
    Public Const Pi As Double = 3.14159265358979 '  pi
    ''' <summary>
    ''' Standard gravity in m/s². Inside TypeTHP, the field [G] hides this constant.
    ''' </summary>
    Public Const G As Double = 9.80665 '  gravity constant [m/s/s]

    '=================================================================================
    ' connection types and file filters

    Public Const G_TEXTCNN As String = "Text;"
    ''' <summary>
    ''' The Text, FoxPro and Excel entries end with a semicolon so further connect-string parts can
    ''' be appended directly; G_ACCESSCNN has none.
    ''' </summary>
    Public Const G_FOXPROCNN As String = "FoxPro 2.5;"
    Public Const G_ACCESSCNN As String = "Access"
    Public Const G_EXCELCNN As String = "Excel 8.0;"
    ''' <summary>
    ''' Each filter ends with a bar so several can be concatenated while keeping description|pattern
    ''' pairs. A file dialog's Filter needs an even number of bar-separated parts, so the final
    ''' trailing bar has to be removed first.
    ''' </summary>
    Public Const G_FoxBase_Filter As String = "FoxBase (*.dbf) |*.dbf|"
    Public Const G_MSExcel_Filter As String = "MS Excel (*.xls) |*.xls|"
    Public Const G_AllFiles_Filter As String = "All Files (*.*) |*.*|"

    ' ================== datadirectory structure

    Public Const G_CONF As String = "CONF"
    ''' <summary>
    ''' These subdirectory names line up with TypePathTo fields such as Conf, Data, DataExcel, Docs,
    ''' LogBook, Task, Shared and User.
    ''' </summary>
    Public Const G_DATA As String = "DATA"
    Public Const G_DATA_EXCEL As String = "DATA-EXCEL"
    Public Const G_DOCS As String = "DOCS"
    Public Const G_LOGBOOK As String = "LOGBOOK"
    Public Const G_TASK As String = "TASK"
    Public Const G_USER As String = "USER"
    Public Const G_SPRAVCE As String = "ADMIN"
    Public Const G_PRINT As String = "PRINT"
    Public Const G_SHARED As String = "SHARED"
    Public Const G_REPORT As String = "REPORT"
    Public Const G_YIELD As String = "YIELD"

    '================== application and file names

    Public Const G_AppRECON As String = "RECON"
    ''' <summary>
    ''' G_AppRECON and G_AppName hold the same text, so either can be used where the application
    ''' name is compared.
    ''' </summary>
    Public Const G_AppWIQ As String = "WIQ"
    Public Const G_AppERRMAN As String = "ERRMAN"
    Public Const G_AppName As String = "RECON"
    Public Const G_LibName As String = "RECONLIB"
    Public Const G_RepFile As String = "REPORT"
    Public Const G_ExpFile As String = "EXPORT"
    Public Const G_HistFile As String = "HISTORY"
    Public Const G_ResFile As String = "RESULTS"
    Public Const G_PrintFile As String = "PRINT"
    Public Const G_USERS As String = "USERS"
    Public Const G_WiqInputs As String = "INPUTS"
    Public Const G_WiqOutputs As String = "OUTPUTS"
    Public Const G_VAR As String = "@V"
    Public Const G_SIM As String = "@S"
    Public Const G_MC As String = "@MC"
    Public Const G_WIQ As String = "@W"
    Public Const G_API As String = "API"

    '================== default tables

    Public Const G_DSources As String = "DSOURCES"
    ''' <summary>
    ''' Table names are upper case except G_EmptySheet and G_TargetSheet, and G_TabUsers repeats the
    ''' text of G_USERS.
    ''' </summary>
    Public Const G_Sources As String = "SOURCES"
    Public Const G_Targets As String = "TARGETS"
    Public Const G_Texts As String = "TEXTS"
    Public Const G_EmptySheet As String = "EmptySheet"
    Public Const G_TargetSheet As String = "TargetSheet"
    Public Const G_TAGS As String = "TAGS"
    Public Const G_RFCH As String = "RFCH"
    Public Const G_CHEMCOMP As String = "CHEMCOMP"
    Public Const G_CHEMELEM As String = "CHEMELEM"
    Public Const G_MIX As String = "MIX"
    Public Const G_ELEM As String = "ELEM"
    Public Const G_CRIT As String = "CRIT"
    Public Const G_VAPORCP As String = "VAPORCP"
    Public Const G_FHEAT As String = "FHEAT"
    Public Const G_ALIAS As String = "ALIAS"
    Public Const G_PETRO As String = "PETRO"
    Public Const G_Straps As String = "STRAPS"
    Public Const G_TANK As String = "TANK"
    Public Const G_TANK2 As String = "TANK2"
    Public Const G_DENS As String = "DENS"
    Public Const G_DENS2 As String = "DENS2"
    Public Const G_VISC As String = "VISC"
    Public Const G_VISC2 As String = "VISC2"
    Public Const G_AUX As String = "AUX"
    Public Const G_AUX2 As String = "AUX2"
    Public Const G_RImag As String = "RIMAG"
    Public Const G_Imag As String = "IMAG"
    Public Const G_TS00 As String = "TS00"
    Public Const G_RUsers As String = "RUSERS"
    Public Const G_RTexts As String = "RTEXTS"
    Public Const G_TabUsers As String = "USERS"
    Public Const G_RUser As String = "RUSER"
    Public Const G_Tempor As String = "TEMPOR"
    Public Const G_Temp_Src As String = "TEMP_SRC"
    Public Const G_Temp_Str As String = "TEMP_STR"
    Public Const G_Temp_Usr As String = "TEMP_USR"
    Public Const G_Temp_Img As String = "TEMP_IMG"
    Public Const G_Temp_Fch As String = "TEMP_FCH"
    Public Const G_Temp_Hst As String = "TEMP_HST"
    Public Const G_Temp_Var As String = "TEMP_VAR"
    Public Const G_Temp_Wiq As String = "TEMP_WIQ"

    '=========== file extensions

    Public Const ExtANY As String = ".*"
    Public Const ExtBAK As String = ".BAK"
    Public Const ExtBDT As String = ".BDT"
    Public Const ExtBMP As String = ".BMP"
    Public Const ExtCFG As String = ".CFG"
    Public Const ExtCHM As String = ".CHM"
    Public Const ExtCON As String = ".CON"
    Public Const ExtCSV As String = ".CSV"
    Public Const ExtCDX As String = ".CDX"
    Public Const ExtDBF As String = ".DBF"
    Public Const ExtDOC As String = ".DOC"
    Public Const ExtDAT As String = ".DAT"
    Public Const ExtDTA As String = ".DTA"
    Public Const ExtERR As String = ".ERR"
    Public Const ExtEXE As String = ".EXE"
    Public Const ExtEXP As String = ".EXP"
    Public Const ExtGIF As String = ".GIF"
    Public Const ExtGRT As String = ".GRT"
    Public Const ExtHLP As String = ".HLP"
    Public Const ExtHTML As String = ".HTML"
    Public Const ExtINF As String = ".INF"
    Public Const ExtIMP As String = ".IMP"
    Public Const ExtJPG As String = ".JPG"
    Public Const ExtLIC As String = ".LIC"
    Public Const ExtLOG As String = ".LOG"
    Public Const ExtMCA As String = ".MCA"
    Public Const ExtACCDB As String = ".ACCDB"
    ''' <summary>
    ''' Unlike the other extensions, ExtLACCDB and ExtLDB are lower case. Windows file names ignore
    ''' case, but a plain = or String.Equals does not, so comparisons with these must be
    ''' case-insensitive.
    ''' </summary>
    Public Const ExtLACCDB As String = ".laccdb"
    Public Const ExtMDB As String = ".MDB"
    Public Const ExtLDB As String = ".ldb"
    Public Const ExtPDF As String = ".PDF"
    Public Const ExtRES As String = ".RES"
    Public Const ExtTSK As String = ".TSK"
    Public Const ExtTXT As String = ".TXT"
    Public Const ExtUSR As String = ".USR"
    Public Const ExtWIQ As String = ".WIQ"
    Public Const ExtWRN As String = ".WRN"
    Public Const ExtXLS As String = ".XLS"
    Public Const ExtXLSX As String = ".XLSX"
    Public Const ExtXLSB As String = ".XLSB"
    Public Const ExtXLSM As String = ".XLSM"
    Public Const ExtXLT As String = ".XLT"
    Public Const ExtTMPT As String = "~TMPT"
    ''' <summary>
    ''' ExtXLTX equals ExtTMPT &amp; ExtXLSX, and neither of them starts with a dot like the other
    ''' extensions.
    ''' </summary>
    Public Const ExtXLTX As String = "~TMPT.XLSX"
    Public Const ExtXML As String = ".XML"
    Public Const ExtCLS As String = ".CLS"
    Public Const ExtGER As String = ".GER"
    Public Const ExtSLV As String = ".SLV"
    Public Const ExtPRP As String = ".PRP"
    Public Const ExtSEN As String = ".SEN"
    Public Const ExtIMB As String = ".IMB"
    Public Const ExtFIX As String = ".FIX"
    Public Const ExtTOP As String = ".TOP"

    '================== default files

    Public Const Recon_Cfg As String = "RECON.CFG"
    ''' <summary>
    ''' Several names are a table constant plus an extension, e.g. G_RFCH &amp; ExtACCDB gives
    ''' "RFCH.ACCDB" and G_DSources &amp; ExtACCDB gives "DSOURCES.ACCDB".
    ''' </summary>
    Public Const Recon_Con As String = "RECON.CON"
    Public Const Recon_ACCDB As String = "RECON.ACCDB"
    Public Const Recon_TSK As String = "RECON.TSK"
    Public Const Recon_WIQ As String = "RECON.WIQ"
    Public Const DSources_ACCDB As String = "DSOURCES.ACCDB"
    Public Const RFch_ACCDB As String = "RFCH.ACCDB"
    Public Const RFch_Mdb As String = "RFCH.MDB"
    Public Const RUsers_Mdb As String = "RUSERS.MDB"
    Public Const Straps_ACCDB As String = "STRAPS.ACCDB"
    Public Const RImages_Mdb As String = "RIMAG.MDB"
    Public Const Empty_Accdb As String = "Empty.ACCDB"
    Public Const RTexts_Xml As String = "RTEXTS.XML"           ' Project.XML file
    Public Const RUsers_Xml As String = "RUSERS.XML"           ' Project.XML file
    Public Const RImages_Xml As String = "RIMAG.XML"          ' Project.XML file

    '================= search patterns

    Public Const PttnTXT As String = "*.TXT"

    Public Const PttnCSV As String = "*.CSV"

    ' preceding tips
    Public Const PttnTD As String = "TD??????.DBF"      '  tips of incident DBFs
    ''' <summary>
    ''' In Directory.GetFiles a ? matches zero or one character, so TH??????.DBF accepts TH followed
    ''' by up to six characters before .DBF.
    ''' </summary>
    Public Const PttnTH As String = "TH??????.DBF"      '  tips of fraction
    Public Const PttnTP As String = "TP??????.DBF"

    Public Const PttnTM As String = "TM??????.DBF"

    ' Strict location of files on _Tis directory

    Public Const MainTIS As String = "\T\"

    ''' <summary>
    ''' An unqualified Environ in this namespace resolves to this constant, so the Visual Basic
    ''' runtime function of the same name has to be called as Interaction.Environ.
    ''' </summary>
    Public Const Environ As String = "ENVIRON"
    Public Const ShowContents As Integer = 3
    Public Const ShowHlpItem As Integer = 1


    '=================================================================================
    'Date format
    Public Const OraDate1 As String = "DD.MM.YYYY"
    ''' <summary>
    ''' Oracle date-format masks: HH24 is the hour on a 24-hour clock, MI minutes and SS seconds.
    ''' Each mask extends the previous one by one field in day.month.year order.
    ''' </summary>
    Public Const OraDate2 As String = "DD.MM.YYYY HH24"
    Public Const OraDate3 As String = "DD.MM.YYYY HH24:MI"
    Public Const OraDate4 As String = "DD.MM.YYYY HH24:MI:SS"


    ''' <summary>
    ''' Fixed runs of one, two and three spaces.
    ''' </summary>
    Public Const sp1 As String = " " '  one space
    Public Const sp2 As String = "  " '  two spaces
    Public Const sp3 As String = "   " '  three spaces


    ' CONSTANTS

    Public Const G_KEY_WINTIS As String = "WINTIS"
    ''' <summary>
    ''' Keys are upper-case words, and most match a TypeCFG field of the same name, e.g. ITERMAX ↔
    ''' IterMax, EPSA ↔ EpsA, NCOLORN ↔ NColorN. TypeCFG.SColorZF, Caption and Number have no key.
    ''' </summary>
    Public Const G_KEY_VERSION As String = "VERSION"
    Public Const G_KEY_LANGUAGE As String = "LANGUAGE"
    Public Const G_KEY_DEBUG As String = "DEBUG"
    Public Const G_KEY_CHARSET As String = "CHARSET"
    Public Const G_KEY_FNAME As String = "FNAME"

    Public Const G_KEY_PISDK As String = "PISDK"

    Public Const G_KEY_COMMON As String = "COMMON"
    Public Const G_KEY_INCIDMAX As String = "INCIDMAX"
    Public Const G_KEY_FRACTMAX As String = "FRACTMAX"
    Public Const G_KEY_PREVMAX As String = "PREVMAX"

    Public Const G_KEY_SOLVER As String = "SOLVER"
    Public Const G_KEY_QXB As String = "QXB"
    Public Const G_KEY_QEB As String = "QEB"
    Public Const G_KEY_QNH As String = "QNH"
    Public Const G_KEY_SQP As String = "SQP"
    Public Const G_KEY_SQPD As String = "SQPD"
    Public Const G_KEY_ITERMAX As String = "ITERMAX"
    Public Const G_KEY_ITERTWICE As String = "ITERTWICE"
    Public Const G_KEY_EPSA As String = "EPSA"
    Public Const G_KEY_EPSR As String = "EPSR"
    Public Const G_KEY_STATUSMAX As String = "STATUSMAX"

    Public Const G_KEY_COLORS As String = "COLORS"
    Public Const G_KEY_BCOLOR As String = "BCOLOR"
    Public Const G_KEY_CCOLOR As String = "CCOLOR"
    Public Const G_KEY_NCOLOR As String = "NCOLOR"
    Public Const G_KEY_NCOLORH As String = "NCOLORH"
    Public Const G_KEY_NCOLORHY As String = "NCOLORHY"
    Public Const G_KEY_NCOLORR As String = "NCOLORR"
    Public Const G_KEY_SCOLORL As String = "SCOLORL"
    Public Const G_KEY_SCOLORM As String = "SCOLORM"
    Public Const G_KEY_SCOLORD As String = "SCOLORD"
    Public Const G_KEY_SCOLORH As String = "SCOLORH"
    Public Const G_KEY_SCOLORHY As String = "SCOLORHY"
    Public Const G_KEY_ECOLOR As String = "ECOLOR"
    Public Const G_KEY_NCOLORN As String = "NCOLORN"

    Public Const G_KEY_TEXT As String = "TEXT"
    Public Const G_KEY_ENCODING As String = "ENCODING"
    Public Const G_KEY_CHUNK As String = "CHUNK"

    Public Const G_KEY_SIZES As String = "SIZES"
    Public Const G_KEY_FCOM As String = "FCOM"
    Public Const G_KEY_FNODE As String = "FNODE"
    Public Const G_KEY_FSTRM As String = "FSTRM"
    Public Const G_KEY_STHICK As String = "STHICK"

    Public Const G_KEY_HISTORY As String = "HISTORY"
    Public Const G_KEY_DTB As String = "DTB"
    Public Const G_KEY_TYP As String = "TYP"
    Public Const G_KEY_TARGET2 As String = "TARGET2"
    Public Const G_KEY_FLIMIT As String = "FLIMIT"
    Public Const G_KEY_EXPORT As String = "EXPORT"
    Public Const G_KEY_PREF As String = "PREF"

    Public Const G_KEY_WIQ As String = "WIQ"
    Public Const G_KEY_VARI As String = "VARI"
    Public Const G_KEY_SIMUL As String = "SIMUL"
    Public Const G_KEY_INPUT As String = "INPUT"
    Public Const G_KEY_OUTPUT As String = "OUTPUT"
    Public Const G_KEY_DESC As String = "DESC"

    Public Const G_TMP As String = "TMP"
    Public Const G_NONAME As String = "NONAME"


    '=========================================================================================
    ' FLOW SHEET
    '=========================================================================================

    ' Valid for ora
    Public Const gconOracle As String = "1"

    '=========================================================================================
    ' Flowsheet block keywords
    '
    '    [TITLE]
    '    [UNITS]
    '    [ATMPRES]
    '    [COMPONENTS]
    '    [STREAMS]
    '    [NODES]
    '    [REACTIONS]
    '    [REACTORS]
    '    [TEMPERATURES]
    '    [PRESSURES]
    '    [WETNESSES]
    '    [ROUGHNESSES]
    '    [AUXILIARIES]
    '    [FUNCTIONS]
    '    [EXCHANGERS]
    '    [HEATNODES]
    '    [EQUATIONS]
    '    [GROUPS]
    '    [YIELDS]
    '    [COMMENTS]
    '    [STRMLAYOUT]
    '    [NODELAYOUT]
    '    [EXCHLAYOUT]
    '    [COMMLAYOUT]
    '    [IMAGLAYOUT]
    '    [INTERVALS]
    '    [TARGET]
    '    [QMINTAG]
    '    [LASTIMPORT]
    '    [OUTOFEXPORT]
    ' 
    '=========================================================================================
    Public Const G_KEY_TITLE As String = "[TITLE]"
    Public Const G_KEY_UNITS As String = "[UNITS]"
    ''' <summary>
    ''' Each header constant includes its square brackets, so a match must compare the full
    ''' bracketed text: a line reading "[NODES]" equals G_KEY_NODES, while "NODES" does not.
    ''' </summary>
    Public Const G_KEY_ATMPRES As String = "[ATMPRES]"
    Public Const G_KEY_COMPONENTS As String = "[COMPONENTS]"
    Public Const G_KEY_STREAMS As String = "[STREAMS]"
    Public Const G_KEY_NODES As String = "[NODES]"
    Public Const G_KEY_REACTIONS As String = "[REACTIONS]"
    Public Const G_KEY_REACTORS As String = "[REACTORS]"
    Public Const G_KEY_TEMPERATURES As String = "[TEMPERATURES]"
    Public Const G_KEY_PRESSURES As String = "[PRESSURES]"
    Public Const G_KEY_WETNESSES As String = "[WETNESSES]"
    Public Const G_KEY_ROUGHNESSES As String = "[ROUGHNESSES]"

    '=============== auxiliary quantities
    Public Const G_KEY_AUXILIARIES As String = "[AUXILIARIES]"

    '=============== mokels
    Public Const G_KEY_FUNCTIONS As String = "[FUNCTIONS]"

    '=============== models
    Public Const G_KEY_EXCHANGERS As String = "[EXCHANGERS]"

    '================ Heat Nodes
    Public Const G_KEY_HEATNODES As String = "[HEATNODES]"

    '=============== balance equations
    Public Const G_KEY_EQUATIONS As String = "[EQUATIONS]"

    '================ groups
    Public Const G_KEY_GROUPS As String = "[GROUPS]"
    ''' <summary>
    ''' The [GROUPS] and [YIELDS] sections line up with TypeBDT.Group and TypeBDT.Yield, both of
    ''' type TypeGroup.
    ''' </summary>
    Public Const G_KEY_YIELDS As String = "[YIELDS]"

    '=============== flowsheet comments
    Public Const G_KEY_COMMENTS As String = "[COMMENTS]"

    '========================================================================================= 
    '                       FLOW SHEET LAYOUT 
    '========================================================================================= 

    '========================================================================================= 
    ' Flowsheet block keywords
    '
    '    [STRMLAYOUT]           fractions     
    '    [NODELAYOUT]           nodes         
    '    [EXCHLAYOUT]           exchangers    
    '    [COMMLAYOUT]           commments     
    '    [IMAGLAYOUT]           images         
    ' 
    '========================================================================================= 


    '=============== stream layout
    Public Const G_KEY_STRMLAYOUT As String = "[STRMLAYOUT]"

    '=============== node layout
    Public Const G_KEY_NODELAYOUT As String = "[NODELAYOUT]"

    '=============== model,heatnode layout
    Public Const G_KEY_EXCHLAYOUT As String = "[EXCHLAYOUT]"

    '=============== comments layout
    Public Const G_KEY_COMMLAYOUT As String = "[COMMLAYOUT]"

    '=============== images layout
    Public Const G_KEY_IMAGLAYOUT As String = "[IMAGLAYOUT]"

    '=========================================================================================

    '=============== intervals for variations
    Public Const G_KEY_INTERVALS As String = "[INTERVALS]"

    '============ target mode
    Public Const G_KEY_TARGET As String = "[TARGET]"

    '=============== efflux selection  
    Public Const G_KEY_QMINTAG As String = "[QMINTAG]"

    '=============== last imported Q-min  
    Public Const G_KEY_LASTIMPORT As String = "[LASTIMPORT]"


    ''=============== Flags 
    Public Const G_KEY_OUTOFEXPORT As String = "[OUTOFEXPORT]"


    '=========================================================================================
    ' Data flow sheets dimensions
    Public Const G_Data_Height As Integer = 345
    Public Const G_OraDC_Height As Integer = 275

    '===== datatypes

    Public Const G_MaxRowsXLS As Long = 65000 '  maximum rows for XLS
    ''' <summary>
    ''' Both limits stay below the .xls format's 65,536 rows and 256 columns.
    ''' </summary>
    Public Const G_MaxColsXLS As Integer = 255 '  maximum columns for XLS

    '============ Finishing tasks constants
    Public Const G_SvetleModra As Integer = 11 '  light blue

    '========= general constants

    Public Const xlWorkbookDefault As Integer = 51
    ''' <summary>
    ''' Numeric values of the Excel enumeration members with the same names, for passing as plain
    ''' Integers to interop calls. xlNormal and xlWorkbookNormal share −4143, and xlWorkbookDefault
    ''' is 51.
    ''' </summary>
    Public Const xlNormal As Integer = -4143
    Public Const xlWorkbookNormal As Integer = -4143
    Public Const xlMaximized As Integer = -4137
    Public Const xlMinimized As Integer = -4140
    Public Const xlLeft As Integer = -4131
    Public Const xlRight As Integer = -4152
    Public Const xlTop As Integer = -4160
    Public Const xlContinuous As Integer = 1
    Public Const xlInsideVertical As Integer = 11
    Public Const xlInsideHorizontal As Integer = 12
    Public Const xlEdgeLeft As Integer = 7
    Public Const xlEdgeTop As Integer = 8
    Public Const xlEdgeBottom As Integer = 9
    Public Const xlEdgeRight As Integer = 10
    Public Const xlMedium As Integer = -4138
    Public Const xlThin As Integer = 2
    Public Const xlAutomatic As Integer = -4105
    Public Const xlLandscape As Integer = 2
    Public Const xlPortrait As Integer = 1
    Public Const xlPasteValues As Integer = -4163
    Public Const xlToRight As Integer = -4161
    Public Const xlNext As Integer = 1
    Public Const xlDown As Integer = -4121
    Public Const xlFormulas As Integer = -4123
    Public Const xlWhole As Integer = 1
    ''' <summary>
    ''' Different Excel enumerations reuse the same small numbers: xlWhole and xlByRows are both 1,
    ''' xlPart and xlByColumns both 2. Passing the wrong constant to a parameter compiles and runs
    ''' without complaint.
    ''' </summary>
    Public Const xlByRows As Integer = 1
    Public Const xlPart As Integer = 2
    Public Const xlByColumns As Integer = 2
    Public Const xlLastCell As Integer = 11
    '======

    Public Const G_NonRound As String = "***" '  no rounding required
    Public Const G_Delim As String = "/" '  period separator
    ''' <summary>
    ''' The two-sided 95% quantile of the standard normal distribution, about 1.96: a normally
    ''' distributed value lies within ±1.959964 standard deviations with 95% probability.
    ''' </summary>
    Public Const G_Kvant95 As Double = 1.959964 '  95% quantile

    Public Const G_NonSplitterFlag As Integer = 0
    Public Const G_SplitterFlag As Integer = 2


    '======================== Startup item for message box

    Public Const G_RECON_USER As String = "RECON_USER:"
    ''' <summary>
    ''' Each prefix includes its trailing colon, so a StartsWith test with these constants also
    ''' requires the colon.
    ''' </summary>
    Public Const G_RECON_PASS As String = "RECON_PASS:"
    Public Const G_RECON_LANG As String = "RECON_LANG:"
    Public Const G_RECON_TASK As String = "RECON_TASK:"

    '======================== DMStat XLSTOOL

    Public Const G_DMSTAT As String = "DMStat"

    '========= Export library read API
    Public Const G_AsmeErr As Integer = 0
    ''' <summary>
    ''' The three error bases are spaced 100 apart starting at 0.
    ''' </summary>
    Public Const G_ApiErr As Integer = 100
    Public Const G_NumErr As Integer = 200

    ''' <summary>
    ''' TypeZM.NScreens holds a count of chosen screens; this constant is declared as the maximal
    ''' number of views.
    ''' </summary>
    Public Const G_NScreens As Integer = 5    '  Maximal number of views


    Public G_LAST_KEY As String

    Public G_PermanentBubbles As Boolean
    Public G_PrintWholeSchema As Boolean


    Public G_PageCount As Integer
    Public G_CommandLine As String
    Public G_CommandLineOrig As String

    ''' <summary>
    ''' Module fields, unlike structure fields, accept initializers, so G_Text, G_UseOldPuts,
    ''' G_OutOfExp, G_OutOfExp2, G_PrevGuess2D and G_PrinterLandscape get their starting values when
    ''' the module is first used.
    ''' </summary>
    Public G_Text As String = ""

    Public G_UseOldPuts As Boolean = False

    Public NodeStrip As Integer
    Public ExchStrip As Integer

    Public G_StatusMax As Double

    ''' <summary>
    ''' G_ExportPref, G_NoExport, G_NoImport, G_NoHistory and G_StatusMax share names with TypeAC
    ''' fields, but setting ParAC does not change them; the two sets agree only when values are
    ''' copied across.
    ''' </summary>
    Public G_ExportPref As String
    Public G_NoExport As Boolean
    Public G_NoImport As Boolean
    Public G_NoHistory As Boolean
    Public G_AutoTime2 As String '  for better time precision (robot mode)
    Public G_NoCalc As Boolean
    Public G_NoSaving As Boolean
    Public G_NoPreproc As Boolean


    ''' <summary>
    ''' Thirteen String tags, indices 0 to 12.
    ''' </summary>
    Public G_OutOfExp() As String = {"MF", "HF", "M", "C", "T", "P", "X", "Eps", "V", "Re", "Q", "HTC", "QMIN"}
    ''' <summary>
    ''' Three String tags, indices 0 to 2.
    ''' </summary>
    Public G_OutOfExp2() As String = {"M", "C", "E"}

    ''' <summary>
    ''' Set explicitly to Nothing, so UBound or indexing on it throws until a two-dimensional array
    ''' is assigned; test Is Nothing first.
    ''' </summary>
    Public G_PrevGuess2D(,) As String = Nothing

    Public G_UdeID As String '  For comments

    Public G_MonteCarlo As Boolean
    Public G_TimesMC As Single

    Public G_hsbGuiMax As Integer
    Public G_vsbGuiMax As Integer

    Public G_Version As String '  SysInfo
    Public G_VersionNum As Integer
    Public G_WantedTask As String '

    Public G_FColor As Integer '  Font's color

    ' Last xnode's position

    Public G_XNodePos As Integer    '  XNode position in TSK file
    Public G_XNodeID As String
    Public G_StrmPos As Integer    '  XStrm position in TSK file
    Public G_StrmID As String
    Public G_ExchPos As Integer    '  Exchanger position
    Public G_ExchID As String
    Public G_ExchTP As String
    Public G_ExchAux As Integer

    Public G_CurForm As System.Windows.Forms.Form

    ''' <summary>
    ''' In a declaration like this the As clause applies to every name before it, so G_Books0 and
    ''' G_Sheets0 are both ListBox, as are the two on the next line. All four start as Nothing and
    ''' need New ListBox before their Items are used.
    ''' </summary>
    Public G_Books0, G_Sheets0 As System.Windows.Forms.ListBox ' ListBoxes used as collections
    Public G_Books2, G_Sheets2 As System.Windows.Forms.ListBox ' ListBoxes used as collections

    ' Minimal node height and with reserved for vertical projections
    Public G_MinNodeH, G_MinNodeW As Integer
    ''' <summary>
    ''' Both names are Integer for the same reason as the ListBox declarations above.
    ''' </summary>
    Public G_SN1, G_SN2 As Integer  '  to avoid double calculations

    Public G_PrivTasks As Boolean '  Show private tasks
    Public G_BrowFile As String '  Current text file to browse
    Public G_BrowLines() As String '  Current text file to browse
    Public G_HelpKeyWord As String '  Key word for help browser

    '  Language versions
    Public MsgText(,) As String


    Public G_TextEdit As Integer '  Text editing 1.- text, 2.-formula
    ''' <summary>
    ''' These are COM references held for the life of the program. Setting them to Nothing drops
    ''' only this reference; the Excel process keeps running until Quit is called on the
    ''' Application.
    ''' </summary>
    Public G_Excel As Microsoft.Office.Interop.Excel.Application
    Public G_Wkb As Microsoft.Office.Interop.Excel.Workbook

    Public MenuEnabled() As Integer
    Public G_ErrCapt As String
    Public G_InfoCapt As String
    Public G_ExcCapt As String

    Public G_CAP As String
    Public G_DOT As String

    Public G_LoadErr As Boolean '  error during loading
    Public G_Cancel As Boolean      '  load have been canceled
    ''' <summary>
    ''' Long is a 64-bit integer in Visual Basic .NET, wide enough for a handle value on either
    ''' platform width.
    ''' </summary>
    Public G_ProcessHandle As Long  '  ID of this application

    Public G_SchemaPrinter As String

    Public G_TitlH As Integer '  title
    Public G_MenuH As Integer '  menu
    Public G_HelpH As Integer '  help

    ' Grid
    Public GridEdit As Boolean '  Allow changing values
    Public GridEditOld As Boolean '  Previous edit value
    Public GridRow As Integer '  Currently selected row
    Public GridCol As Integer '  Currently selected column
    Public GridTP As String '  Data type
    Public GridSQL As String '  Update command
    ''' <summary>
    ''' Nothing until assigned; GridRow and GridCol are plain Integers and are not checked against
    ''' its bounds here.
    ''' </summary>
    Public Grid2D(,) As String '  Grid data


    ' Others
    Public TaskChangedOld As Boolean

    Public FrmCanceled As Boolean '  Growing GUI cancel

    Public FrmChanged As Boolean '  Screen changed flag
    Public IgnoreClick As Boolean
    Public IgnoreClickOld As Boolean

    ' Tables for keeping non-measurement names for missing values
    Public G_Miss2D(,) As String
    ''' <summary>
    ''' G_Miss2D, G_Zero2D and G_Import2D are two-dimensional String tables that stay Nothing until
    ''' allocated.
    ''' </summary>
    Public G_Zero2D(,) As String
    Public G_Import2D(,) As String

    ' Structured variables

    Public TM, TM_Init As TypeTime '  start time definition
    ''' <summary>
    ''' Max is a module field of type TypeMAX, so an unqualified Max in this namespace names this
    ''' record rather than a maximum function.
    ''' </summary>
    Public Max As TypeMAX '  reserved model's size
    ''' <summary>
    ''' Three independent TypeWRK records; see TypeWRK for the arrays they share after assignment.
    ''' </summary>
    Public WRK, WRK_Init, WRK_Prev As TypeWRK '  Working variable
    ''' <summary>
    ''' ZM_Old and ZM_Init become full copies of ZM on assignment because TypeZM holds only scalars.
    ''' </summary>
    Public ZM, ZM_Old, ZM_Init As TypeZM '  Working variable
    Public DRW As TypeDRW
    Public SQL As TypeSQL
    ''' <summary>
    ''' Both arrays are Nothing until ReDim'd; each NodeSFrac element then needs its own StrmFrac
    ''' array.
    ''' </summary>
    Public TempSFrac() As TypeSFrac '  Temporary fraction (searching overlaping)
    Public NodeSFrac() As TypeNSFrac '  Fractions under each node (number,direction)
    Public NED As TypeNED  '   Node to be deleted
    Public NewBox As TypeBox '  The first clicked place in mouse action
    Public NewLine As TypeBox2 '  The first clicked place in mouse action
    Public SF() As TypeBox2 '  2. point
    Public MouseBeg As TypeMouse '  mouse movement - initial point
    Public MouseNow As TypeMouse '  mouse movement - current point
    Public MouseOld As TypeMouse '  mouse movement - old point
    Public RMouse As TypeMouse '  scale-related mouse movement

    ''' <summary>
    ''' Each of these TypeBDT variables is a separate structure, but as described on TypeBDT, a
    ''' plain assignment between any two of them shares every array inside.
    ''' </summary>
    Public BDT_Init As TypeBDT  '  Initial state

    Public BDT_Solv As TypeBDT  '  Solvery part
    Public BDT_Anal As TypeBDT  ' after BASAnalysis
    Public BDT_Prev As TypeBDT  ' before BASApply
    Public BDT_Hist As TypeBDT  ' History part - always uses minor version data mode
    Public BDT_Vari As TypeBDT  ' Variations  
    Public BDT_Curr As TypeBDT  ' Current data (this is not saved)
    Public BDT_Curr2 As TypeBDT  ' Current data (partialy solved) in M
    Public BDT_Start As TypeBDT  ' Only conditions and parameters (initial guess)

    Public BDT_Wiq As TypeBDT  ' UDFs and WIQ inputs
    Public BDT_Base As TypeBDT  ' New data only

    Public G_VariMode As Boolean
    ''' <summary>
    ''' BDTc and BDTc_Init are standalone TypeC records outside any TypeBDT, with the same
    ''' array-sharing on assignment.
    ''' </summary>
    Public BDTc As TypeC
    Public BDTc_Init As TypeC

    Public BDT_BaseSolv As TypeBDT  '  Solvery part
    Public BDT_BaseAnal As TypeBDT  ' after BASAnalysis
    Public BDT_BasePrev As TypeBDT  ' before BASApply
    Public BDT_BaseHist As TypeBDT  ' History part

    Public RHC() As TypeRHC

    Public G_OraClient As Boolean


    Public G_SimSteps As Integer
    Public G_CurSimStep As Integer
    Public G_SimNum As Integer
    Public G_SimStart As Date
    Public IHF4 As TypeHF
    Public G_ImpTag As TypeValDCS
    Public ImpTag() As TypeValDCS
    Public ImpVal_Init As TypeValDCS

    Public TSRC() As TypeTSRC
    Public TRG As TypeTRG
    Public TRG_Init As TypeTRG


    Public Dlg As DlgType
    Public CRTF As TypeCRTF
    Public PAR As TypePAR
    Public PAR_Old As TypePAR
    Public SEL As TypeSel
    Public SEL_Old As TypeSel
    Public TE As TypeTE
    Public PrevTasks As TypePrevTasks
    Public PathTo As TypePathTo
    Public WorkMode As TypeWorkMode
    Public PrevWorkMode As TypeWorkMode
    Public RGT As TypeRGT
    ''' <summary>
    ''' G_Exc and G_Exc_Init are both TypeExc, following the same As-clause rule as the ListBox
    ''' declarations.
    ''' </summary>
    Public G_Exc, G_Exc_Init As TypeExc


    Public Hledani As Hled
    Public USR As TypeUsr
    Public USR_Init As TypeUsr
    Public ADM As TypeUsr

    Public Ora As TypeOra
    Public TSK As TypeTSK           '   Task properties
    Public ValTP As TypeValTp
    ''' <summary>
    ''' Holds the variable-type tags only after TypeVTP.Initialize has run; before that every field
    ''' is Nothing.
    ''' </summary>
    Public VarTP As TypeVTP
    Public BAL As TypeBAL

    ' New part
    Public CRT As TypeCRT
    ''' <summary>
    ''' CRT, CRTmix(), CRTall and CRT_Init share the TypeCRT layout, and the same four-way split is
    ''' repeated for TypeTHP and TypeAPI. The TypeELM set uses a single ELMmix record instead of an
    ''' array.
    ''' </summary>
    Public CRTmix() As TypeCRT
    Public CRTall As TypeCRT
    Public CRT_Init As TypeCRT

    ' New part
    Public THP As TypeTHP
    Public THPmix() As TypeTHP
    Public THPall As TypeTHP
    Public THP_Init As TypeTHP

    ' New part
    Public Api As TypeAPI
    Public APImix() As TypeAPI
    Public APIall As TypeAPI
    Public Api_Init As TypeAPI

    Public ELM As TypeELM
    Public ELMmix As TypeELM
    Public ELMall As TypeELM
    Public ELM_Init As TypeELM
    Public FCH As TypeFCH
    ''' <summary>
    ''' One Boolean per element; Nothing until allocated.
    ''' </summary>
    Public G_ElemsFixed() As Boolean

    Public GUI As TypeGUI
    Public GUI_Init As TypeGUI
    Public GUI_Prev As TypeGUI

    Public BDT As TypeBDT
    Public IHF As TypeHF
    Public IHF2 As TypeHF
    Public IHF3 As TypeHF
    Public CFG As TypeCFG
    ''' <summary>
    ''' src is a TypeSRC variable and also the name of an Integer array inside TypeSRC, so
    ''' src.src(i) is the source-type code (0 or 1) of source i.
    ''' </summary>
    Public src As TypeSRC
    Public SRC_Init As TypeSRC

    Public DCS As TypeDCS
    Public DCS_Init As TypeDCS

    '==========================================================
    '=== Common data types

    Public G_PrinterLandscape As Boolean = True

    ''' <summary>
    ''' Program configuration. Most fields share a name with a G_KEY_ constant above. Colours are
    ''' Integer values.
    ''' </summary>
    ' Parameters of an automatic run (/A=...): the command line fills them, the gross-error trials read them.
    Public Structure TypeAC
        ''' <summary>
        ''' The fields are scalars and Strings apart from RunF, so copying ParAC copies everything
        ''' except the form, whose reference is shared.
        ''' </summary>
        Dim Ac As String
        Dim Task As String
        Dim BegDate As String
        Dim EndDate As String
        ''' <summary>
        ''' The begin and end dates are Strings while the step is an Integer number of minutes, so
        ''' computing a sequence of steps needs the dates parsed first.
        ''' </summary>
        Dim StepMinutes As Integer
        Dim ExportPref As String
        Dim NoImport As Boolean
        Dim NoExport As Boolean
        Dim NoHistory As Boolean
        Dim StatusMax As Double
        Dim RunF As Form
        Dim MessGEE As String
        Dim StatusGEE As Double
    End Structure
    Public ParAC As TypeAC

    ''' <summary>
    ''' Colours are packed into Integers. Initialize sets only SColorZF; every other field keeps its
    ''' default (0, Nothing or False) until assigned.
    ''' </summary>
    <Serializable()> Public Structure TypeCFG
        Dim Lang As Integer            '  User language   1-Czech,2-English,3-German
        Dim Debug As Integer           ' Debug flag=0/1/2/3
        Dim VersionNum As Integer
        Dim Charset As Integer
        Dim FName As String
        Dim PISDK As Integer

        Dim QXB As Double
        Dim QEB As Double
        Dim QNH As Double
        Dim SQP As Integer
        Dim SQPD As Integer


        Dim IterMax As Integer
        Dim IterTwice As Integer
        Dim IncidMax As Integer
        Dim FractMax As Integer
        Dim EpsA As Double
        Dim EpsR As Double
        Dim StatusMax As Double
        Dim PrevMax As Integer
        Dim BColor As Integer          '  Background color    1-white
        Dim CColor As Integer          '  Window color
        Dim EColor As Integer          '  Error color
        Dim NColor As Integer          '  General nodes color
        Dim NColorN As Integer          '  neutral color
        Dim NColorR As Integer          '  changed node color  (233,240,64)
        Dim NColorH As Integer          '  Hydrostatic nodes color
        Dim NColorHy As Integer          '  Hydrostatic nodes color (lines)
        Dim SColorL As Integer          '  liquid stream color
        Dim SColorM As Integer          '  media flow color
        Dim SColorD As Integer          '  direct flow color
        Dim SColorH As Integer          '  Hydrostatic flow color
        Dim SColorHy As Integer          '  Hydrostatic flow color
        Dim SColorZF As Integer          '  Zero flow color

        Dim SThick As Integer          '  Stream thickness 5/15
        Dim FNode As Integer           ' font size for nodes
        Dim FStrm As Integer           ' font size for frames
        Dim FCom As Integer            ' font size for comments
        Dim HServer As String          '  Host server
        Dim Target2 As String
        Dim FLimit As String            '  Filter ID
        Dim EPrefix As String          '  Existing prefix
        Dim Encoding As String         '  
        Dim Chunk As Integer
        Dim Caption As String
        Dim Number As Integer

        Sub Initialize()
            With Me
                ' Packs 192 into each of the three low bytes: 192·65536 + 192·256 + 192 =
                ' 12,582,912 + 49,152 + 192 = 12,632,256.
                .SColorZF = 192 * 65536 + 192 * 256 + 192
            End With
        End Sub

    End Structure

#Region "Project Record Types"

    '==========================================================
    ' Oracle parameter service type definition - Components
    '==========================================================

    <Serializable()> Public Structure TypeCRT
        ''' <summary>
        ''' n plus per-component arrays; the last four fields have the same names as the closing
        ''' fields of TypeTHP.
        ''' </summary>
        Dim n As Integer
        Dim TC() As Double    'critical temperature
        Dim PC() As Double    'critical pressure
        Dim VC() As Double    'critical volume
        Dim ZC() As Double    'critical compresibility factor
        Dim AF() As Double    'acentric factor
        Dim MW() As Double    'molecular weight
        Dim CName() As String
        Dim xMole() As Double  'fraction
        Dim cPos() As Integer
        Dim CTp() As Integer      'component type
    End Structure


    '==========================================================
    ' Oracle parameter service type definition - API
    '  API2B                17
    '  API3B                18
    '  MWCS1                15
    '  MWCS2                16
    '  S2KAPI511A           19
    '  S2KAPI512A           20
    '  S2KAPI513A1          21
    '  S2KAPI513A2          22
    '  S2KAPI513A3          23
    '  S2KAPI513A4          24
    '  S2KAPI513B           25
    '  S2KAPI514A           26
    '  S2KAPI514B           27
    '  S2KAPI516A           28
    '  S2KAPI525A           29
    '  S2KAPI526A1          30
    '  S2KAPI526A2          31
    '  S2KAPI526A3          32
    '  S2KAPI526B           33
    '  S2KAPI527A           34
    '  S2KAPI528A           35
    '  S3KAPI511A           36
    '  S3KAPI512A           37
    '  S3KAPI513A1          38
    '  S3KAPI513A2          39
    '  S3KAPI513A3          40
    '  S3KAPI513A4          41
    '  S3KAPI513B           42
    '  S3KAPI514A           43
    '  S3KAPI514B           44
    '  S3KAPI516A           45
    '  S3KAPI525A           46
    '  S3KAPI526A1          47
    '  S3KAPI526A2          48
    '  S3KAPI526A3          49
    '  S3KAPI526B           50
    '  S3KAPI527A           51
    '  S3KAPI528A           52
    '  SPGCOR1              56
    '  SPGCOR3              58
    '  SPGCOR2A             53
    '  VCFCOR1              59
    '  VCFCOR2              60
    '  VCFCOR3              61
    '==========================================================

    <Serializable()> Public Structure TypeAPI
        ''' <summary>
        ''' n plus nine per-component arrays, of which only CName holds Strings.
        ''' </summary>
        Dim n As Integer
        Dim CName() As String  'NAME                    component name
        Dim SpGr() As Double   'SPECIFIC_GRAV15C        specific gravity 15C
        Dim MeABP() As Double  'MEAN_AVER_BOIL_POINT    mean average boiling point (deg.C)
        Dim KV100() As Double  'KV                      100 kincematic viscosity
        Dim KV210() As Double  'KV                      210 kincematic viscosity
        Dim D60() As Double    'D60                     60-70% slope (expressed in deg.C/wt%)
        Dim Vol() As Double    'VOL                     72 Component volume
        Dim Zra() As Double    'Z_RACKET_PARAM
        Dim AFsrk() As Double  'AF                      acentric factor
    End Structure

#End Region

    '==========================================================
    ' Variable definitions
    '==========================================================


    Public Structure Hled
        ''' <summary>
        ''' Pole and Delka hold matching per-field entries, and Pocet is a separate Integer that is
        ''' not tied to their UBound.
        ''' </summary>
        Dim Text As String          '  Search text
        Dim Pole() As String        '  Search fields
        Dim Delka() As Integer        '  Fields length
        Dim Pocet As Integer
        Dim VybrPole As Integer       '  c. Selected field 
        Dim Vybrany As String         '  Selected field
        Dim Vyb_combo As String
    End Structure

    ''' <summary>
    ''' One String per variable kind; the values are set only by Initialize.
    ''' </summary>
    Public Structure TypeVTP
        '-------------------------------
        Public MF As String
        Public HF As String
        Public M As String
        Public H As String
        Public C As String
        Public s As String
        Public T As String
        Public P As String
        Public X As String
        Public Eps As String
        Public V As String
        Public UDE As String
        Public NR As String
        Public Re As String
        Public HTC As String
        Public Q As String
        Public QMIN As String
        Public IMB As String              '  Accepted imbalance (defined by relation to Max Stream flow -for newer models)
        Public CP As String               '  comaparison,should use diff. term CMPRS

        ''' <summary>
        ''' Writes through the module-level VarTP rather than Me, so the tags always land in the
        ''' shared VarTP, whichever TypeVTP value the call is made on; VarTP.Initialize() fills the
        ''' variable it is called on. Each tag is the upper-case form of its field name, e.g. Eps
        ''' gets "EPS", Re gets "RE" and s gets "S". Calling it again rewrites the same values.
        ''' </summary>
        Public Sub Initialize()
            With VarTP
                .HF = "HF"
                .MF = "MF"
                .M = "M"
                .H = "H"
                .s = "S"
                .C = "C"
                .T = "T"
                .P = "P"
                .X = "X"
                .Eps = "EPS"
                .V = "V"
                .UDE = "UDE"
                .NR = "NR"
                .Re = "RE"
                .HTC = "HTC"
                .Q = "Q"
                .QMIN = "QMIN"
                .IMB = "IMB"      '  "S/K"
                .CP = "CP"
            End With
        End Sub

    End Structure

    ' *******************************************************************
End Module

End Namespace
