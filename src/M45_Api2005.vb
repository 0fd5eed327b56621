' Binds a native property library, API2005.dll, and wraps its routines in VB functions that return
' an integer status. The native routines take their numeric arguments by reference, take string
' lengths by value, and report failure through a trailing Short error argument. The wrappers pass
' inputs straight through and trap runtime failures with On Error GoTo L0. They return 0 on
' success, the negated runtime error number when the call itself throws, or 100 plus the native
' code when the routine rejects its input. Array-based routines follow a 1-based layout: element 0
' is ignored, the count is one array's upper bound, and element 1 is handed over by reference. A
' few functions compute their result in VB or chain several native calls, and three helpers at the
' end compact and restore arrays by dropping components whose mole fraction is not positive.
Imports System.Runtime.InteropServices

Namespace Torlafen.Net
''' <summary>
''' Because this is a Module, every Declare, DllImport stub and function here is Shared and can be
''' called by name anywhere in Torlafen.Net without qualification; P/Invoke also requires the
''' imported methods to be Shared.
''' </summary>
Module M45_Api2005

  'TABCRIT (OUin, CNAMEin, l, TCout, PCout, VCout, ZCout, AFout, ErrOut)
  Declare Sub TABCRIT Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef TCout As Double, ByRef PCout As Double, ByRef VCout As Double, ByRef ZCout As Double, ByRef AFout As Double, ByRef ErrOut As Short)

  'TABCRIT2 (OUin, IdxIn, CNAMEout, l, TCout, PCout, VCout, ZCout, AFout, ErrOut)
  Declare Sub TABCRIT2 Lib "API2005.dll" (ByRef OUin As Short, ByRef IdxIn As Short, ByVal CNAMEout As String, ByVal l As Integer, ByRef TCout As Double, ByRef PCout As Double, ByRef VCout As Double, ByRef ZCout As Double, ByRef AFout As Double, ByRef ErrOut As Short)


  'PROC2A1_1 (Tin, Pin, TCin, PCin, AFout, ErrOut)
  Declare Sub PROC2A1_1 Lib "API2005.dll" (ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFout As Double, ByRef ErrOut As Short)


  'PROC2B1_1 (IUin, OUin, n, VPercentIn(), D86in(), VABPout, WABPout, MABPout, CABPout, MeABPout, ErrOut)
  Declare Sub PROC2B1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef VPercentIn As Short, ByRef D86in As Double, ByRef VABPout As Double, ByRef WABPout As Double, ByRef MABPout As Double, ByRef CABPout As Double, ByRef MeABPout As Double, ByRef ErrOut As Short)


  'PROC2B2_1 (IUin, WeighAvIn, SpGrIn, ApiGrIn, MWout, ErrOut)
  Declare Sub PROC2B2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef ApiGrIn As Double, ByRef MWout As Double, ByRef ErrOut As Short)

  'PROC2B2_3 (IUin, KV100in, KV210in, SpGrIn, ApiGrIn, MWout, ErrOut)
  Declare Sub PROC2B2_3 Lib "API2005.dll" (ByRef IUin As Short, ByRef KV100in As Double, ByRef KV210in As Double, ByRef SpGrIn As Double, ByRef ApiGrIn As Double, ByRef MWout As Double, ByRef ErrOut As Short)

  'PROC2B3_1 (IUin, MeABPin, SpGr60in, ApiGrIn, AFout, ErrOut)
  Declare Sub PROC2B3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef ApiGrIn As Double, ByRef AFout As Double, ByRef ErrOut As Short)

  'PROC2B4_1 (IUin, SpGrIn, MWin, RIin, D68in, KV100in, KV210in, Xpout, Xnout, XaOut, ErrOut)
  Declare Sub PROC2B4_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef SpGrIn As Double, ByRef MWin As Double, ByRef RIin As Double, ByRef D68in As Double, ByRef KV100in As Double, ByRef KV210in As Double, ByRef XpOut As Double, ByRef XnOut As Double, ByRef XaOut As Double, ByRef ErrOut As Short)

  'PROC2B5_1 (IUin, MeABPin, SpGrIn, RIout, ErrOut)
  Declare Sub PROC2B5_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef RIout As Double, ByRef ErrOut As Short)


  'PROC2B7_1 (IUin, OUin, T10in, FPout, ErrOut)
  Declare Sub PROC2B7_1C Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef T10in As Double, ByRef FPout As Double, ByRef ErrOut As Short)

  ''' <summary>
  ''' Has the same parameter list as PROC2B7_1C and differs only in entry point, so a caller bound
  ''' to the wrong one still compiles and runs; check the suffix when changing call sites.
  ''' </summary>
  Declare Sub PROC2B7_1O Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef T10in As Double, ByRef FPout As Double, ByRef ErrOut As Short)

  'PROC2B8_1 (IUin, OUin, MeABPin, SpGrIn, WatsonKin, PPout, ErrOut)
  Declare Sub PROC2B8_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef KV100in As Double, ByRef PPout As Double, ByRef ErrOut As Short)

  'PROC2B9_1 (IUin, OUin, MeABPin, SpGrIn, WatsonKin, APout, ErrOut)
  Declare Sub PROC2B9_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef WatsonKin As Double, ByRef APout As Double, ByRef ErrOut As Short)


  'PROC2B10_1 (IUin, MeABPin, WatsonKin, SpGrIn, SPout, ErrOut)
  Declare Sub PROC2B10_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef MeABPin As Double, ByRef WatsonKin As Double, ByRef SpGrIn As Double, ByRef SPout As Double, ByRef ErrOut As Short)


  'PROC2B11_1 (IUin, OUin, MeABPin, WatsonKin, SpGrIn, FPout, ErrOut)
  Declare Sub PROC2B11_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef WatsonKin As Double, ByRef SpGrIn As Double, ByRef FPout As Double, ByRef ErrOut As Short)

  'PROC2B12_1 (IUin, OUin, MeABPin, SpGrIn, CPout, ErrOut)
  Declare Sub PROC2B12_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef CPout As Double, ByRef ErrOut As Short)

  'PROC2B13_1 (IUin, MeABPin, SpGrIn, ApiGrIn, CIout, ErrOut)
  Declare Sub PROC2B13_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef ApiGrIn As Double, ByRef CIout As Double, ByRef ErrOut As Short)

  'PROC2B14_1 (IUin, SpGrIn, APin, SPout, ErrOut)
  Declare Sub PROC2B14_1A Lib "API2005.dll" (ByRef IUin As Short, ByRef SpGrIn As Double, ByRef APin As Double, ByRef SPout As Double, ByRef ErrOut As Short)

  'PROC2B14_1 (IUin, OUin, SpGrIn, SPin, APout, ErrOut)
  Declare Sub PROC2B14_1S Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef SpGrIn As Double, ByRef SPin As Double, ByRef APout As Double, ByRef ErrOut As Short)

  'PROC2B14_2 (IUin, OUin, PPin, CPout, ErrOut)
  Declare Sub PROC2B14_2C Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef PPin As Double, ByRef CPout As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Counterpart of PROC2B14_2C with input and output swapped: it takes CPin and returns PPout,
  ''' with the same pair of unit codes and the same error argument.
  ''' </summary>
  Declare Sub PROC2B14_2P Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef CPin As Double, ByRef PPout As Double, ByRef ErrOut As Short)

  'PROC2B15_1 (IUin, OUin, xVolIn, FPin, FPout, ErrOut)
  Declare Sub PROC2B15_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef xVolIn As Double, ByRef FPin As Double, ByRef FPout As Double, ByRef ErrOut As Short)


  'PROC3A1_1 (IUin, OUin, n, VPercentIn(), D86in(), TBPout, ErrOut)
  Declare Sub PROC3A1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef VPercentIn As Short, ByRef D86in As Double, ByRef TBPout As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Reverse of PROC3A1_1: takes TBPin points and returns D86out points. VPercentIn and the double
  ''' arrays go in as their first used element together with the count n, as in the forward routine.
  ''' </summary>
  Declare Sub PROC3A1_1B Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef VPercentIn As Short, ByRef TBPin As Double, ByRef D86out As Double, ByRef ErrOut As Short)

  'PROC3A3_1 (IUin, OUin, n, VPercentIn, D2887il, TBPout, ErrOut)
  Declare Sub PROC3A3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef VPercentIn As Short, ByRef D2887in As Double, ByRef TBPout As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Shares PROC3A3_1's layout but writes D86out instead of TBPout, so the same VPercentIn and
  ''' D2887in arrays can feed both calls.
  ''' </summary>
  Declare Sub PROC3A3_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef VPercentIn As Short, ByRef D2887in As Double, ByRef D86out As Double, ByRef ErrOut As Short)


  'PROC4A2_1 (IUin, OUin, HCTypeIn, NBPin, SpGrIn, TCout, ErrOut)
  Declare Sub PROC4A2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByVal HCTypeIn As String, ByVal l As Integer, ByRef NBPin As Double, ByRef SpGrIn As Double, ByRef TCout As Double, ByRef ErrOut As Short)

  'PROC4A3_1 (IUin, OUin, TCin, PCin, AFin, VCmOut, ErrOut)
  Declare Sub PROC4A3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef VCmOut As Double, ByRef ErrOut As Short)


  'PROC4B1_1 (IUin, OUin, n, Xin(), MWin(), TCin(), AFin(), TCMout, ErrOut)
  Declare Sub PROC4B1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Xin As Double, ByRef MWin As Double, ByRef TCin As Double, ByRef AFin As Double, ByRef TCMout As Double, ByRef ErrOut As Short)


  'PROC4B2_1 (IUin, OUin, n, Xin(), TCin(), PCin(), AFin(), TCmIn,PCmOut, ErrOut)
  Declare Sub PROC4B2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Xin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef TCmIn As Double, ByRef PCmOut As Double, ByRef ErrOut As Short)


  'PROC4B3_1 (IUin, OUin, n, NonHCin(), Xin(), MWin(), VCin(), VCmOut, ErrOut)
  Declare Sub PROC4B3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef NonHCin As Short, ByRef Xin As Double, ByRef MWin As Double, ByRef VCin As Double, ByRef VCmOut As Double, ByRef ErrOut As Short)


  'PROC4D1_1 (IUin, OUin, VABPin, SpGrIn, TCMout, ErrOut)
  Declare Sub PROC4D1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef VABPin As Double, ByRef SpGrIn As Double, ByRef TCMout As Double, ByRef ErrOut As Short)

  'PROC4D3_1 (IUin, OUin, MeABPin, SpGr60in, PCTout, ErrOut)
  Declare Sub PROC4D3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef PCTout As Double, ByRef ErrOut As Short)

  'PROC4D4_1 (IUin, MeABPin, SpGr60in, PCPout, ErrOut)
  Declare Sub PROC4D4_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef PCPout As Double, ByRef ErrOut As Short)


  'PROC5A1_1 (IUin, OUin, CNAMEin, l, Tin, Pout, ErrOut)
  Declare Sub PROC5A1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef Pout As Double, ByRef ErrOut As Short)

  'PROC5A1_3 (IUin, OUin, CNAMEin, l, Tin, PCin, Pout, ErrOut)
  Declare Sub PROC5A1_3 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef PCin As Double, ByRef Pout As Double, ByRef ErrOut As Short)

  'PROC5A1_16 (IUin, OUin, Tin, TCin, PCin, AFin, Pout, ErrOut)
  Declare Sub PROC5A1_16 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef Pout As Double, ByRef ErrOut As Short)
  'PROC5A1_19 (IUin, OUin, Tin, MeABPin, SpGr60in, Pout, ErrOut)
  Declare Sub PROC5A1_19 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef Pout As Double, ByRef ErrOut As Short)


  'PROC5B1_3 (IUin, OUin, n, xVolIn, RVPin, Pout, ErrOut)
  Declare Sub PROC5B1_3 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef xVolIn As Double, ByRef RVPin As Double, ByRef Pout As Double, ByRef ErrOut As Short)


  ''' <summary>
  ''' Takes no unit codes. Returns five coefficients plus TCout for the component named by CNAMEin,
  ''' whose character count must be passed in l.
  ''' </summary>
  Declare Sub TAB5A1_2 Lib "API2005.dll" (ByVal CNAMEin As String, ByVal l As Integer, ByRef Aout As Double, ByRef Bout As Double, ByRef Cout As Double, ByRef Dout As Double, ByRef Eout As Double, ByRef TCout As Double, ByRef ErrOut As Short)

  ''' <summary>
  ''' Like TAB5A1_2, but returns four coefficients and a TMINout to TMAXout range instead of a fifth
  ''' coefficient and TCout; it also takes no unit codes.
  ''' </summary>
  Declare Sub TAB5A1_4 Lib "API2005.dll" (ByVal CNAMEin As String, ByVal l As Integer, ByRef Aout As Double, ByRef Bout As Double, ByRef Cout As Double, ByRef Dout As Double, ByRef TMINout As Double, ByRef TMAXout As Double, ByRef ErrOut As Short)

  'TAB5A1_17 (TRin, LnPr0out, LnPr1out, ErrOut)
  Declare Sub TAB5A1_17 Lib "API2005.dll" (ByRef TRin As Double, ByRef LnPr0out As Double, ByRef LnPr1out As Double, ByRef ErrOut As Short)


  'TAB6A2_14 (OUin, CNAMEin, l, ZraOut, AFsrkOut, Vout, ErrOut)
  Declare Sub TAB6A2_14 Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef ZraOut As Double, ByRef AFsrkOut As Double, ByRef Vout As Double, ByRef ErrOut As Short)


  'PROC6A2_13 (IUin, OUin, Tin, TCin, PCin, Zraln, Dout, ErrOut)
  Declare Sub PROC6A2_13 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef ZraIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A2_13 (IUin, Tin, TCin, PCin, Din, ZraOut, ErrOut)
  Declare Sub PROC6A2_13B Lib "API2005.dll" (ByRef IUin As Short, ByRef Tin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef Din As Double, ByRef ZraOut As Double, ByRef ErrOut As Short)

  'PROC6A2_15 (IUin, OUin, Tin, TCin, Vin, AFsrkIn, Dout, ErrOut)
  Declare Sub PROC6A2_15 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef TCin As Double, ByRef Vin As Double, ByRef AFsrkIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A2_23 (IUin, OUin, Tin, TCin, Pin, PCin, AFsrkIn, SVPln, SLDln, Dout, ErrOut)
  Declare Sub PROC6A2_23 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef TCin As Double, ByRef Pin As Double, ByRef PCin As Double, ByRef AFsrkIn As Double, ByRef SVPin As Double, ByRef SDin As Double, ByRef Dout As Double, ByRef ErrOut As Short)


  'PROC6A3_1 (IUin, OUin, n, Tin, vXin(), vTCin(), vPCin(), vVCin(), vZraIn(), Dout, ErrOut)
  Declare Sub PROC6A3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vVCin As Double, ByRef vZraIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A3_2 (IUin, OUin, n, Tin, vXin(), vTCin(), vVin(), vOmegaIn(), Dout, ErrOut)
  Declare Sub PROC6A3_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vVin As Double, ByRef vOmegaIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A3_3 (IUin, OUin, n, vXin(), vMWin(), vD60in(), Dout, ErrOut)
  Declare Sub PROC6A3_3 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef vXin As Double, ByRef vMWin As Double, ByRef vD60in As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A3_4 (IUin, OUin, n, Tin, Pin, vXin(), vTCin(), vVin(), vAFsrkIn(), Dout, ErrOut)
  Declare Sub PROC6A3_4 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vVin As Double, ByRef vAFsrkIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A3_5 (IUin, OUin, Tin, MeABPin, SpGr60in, Dout, ErrOut)
  Declare Sub PROC6A3_5 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)


  'PROC6A3_6 (IUin, OUin, Tin, MeABPin, SpGr60in, Dout, ErrOut)
  Declare Sub PROC6A3_6 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)


  'PROC6A3_10 (IUin, OUin, Tin, Pin, D1in, MeABPin, SpGr60in, Dout, ErrOut)
  Declare Sub PROC6A3_10 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef D1in As Double, ByRef MeABPin As Double, ByRef SpGrIn As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6A3_11 (Vlin, VHin, ApiGrLin, ApiGrHin, ShrinkOut, ErrOut)
  Declare Sub PROC6A3_11 Lib "API2005.dll" (ByRef Vlin As Double, ByRef VHin As Double, ByRef ApiGrLin As Double, ByRef ApiGrHin As Double, ByRef ShrinkOut As Double, ByRef ErrOut As Short)

  'PROC6B1_8 (IUin, OUin, Tin, Pin, TCin, PCin, AFin, Dout, ErrOut)
  Declare Sub PROC6B1_8 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6B2_1 (IUin, OUin, n, Tin, Pin, vXin(), vTCin(), vPCin(), vAFin(), Dout, ErrOut)
  Declare Sub PROC6B2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vAFin As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  ''' <summary>
  ''' Variant of PROC6B2_1 that takes critical volumes and compressibilities (vVCin, vZCin) in place
  ''' of critical pressures. All five arrays are read from their first used element for n entries.
  ''' </summary>
  Declare Sub PROC6B2_1B Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vVCin As Double, ByRef vZCin As Double, ByRef vAFin As Double, ByRef Dout As Double, ByRef ErrOut As Short)

  'PROC6B2_2 (IUin, OUin, n, Tin, Pin, vXin(), vTCin(), vPCin(), vAFin(), Dout, ErrOut)
  Declare Sub PROC6B2_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vAFin As Double, ByRef Dout As Double, ByRef ErrOut As Short)


  'PROC7A1_1 (IUin, OUin, CNAMEin, l, Tin, Hout, CPout, Sout, ErrOut)
  Declare Sub PROC7A1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef Hout As Double, ByRef CPout As Double, ByRef Sout As Double, ByRef ErrOut As Short)


  'PROC7B3_7 (IUin, OUin, Tin, Pin, TCin, PCin,  AFin, MWin, H0in, Hout, ErrOut)
  Declare Sub PROC7B3_7 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef MWin As Double, ByRef H0in As Double, ByRef Hout As Double, ByRef ErrOut As Short)

  ''' <summary>
  ''' Has the same argument list as PROC7B3_7 and differs only in entry point and in the name of the
  ''' result argument, HLout, so the compiler cannot tell a call to one from a call to the other.
  ''' </summary>
  Declare Sub PROC7B3_7L Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef MWin As Double, ByRef H0in As Double, ByRef HLout As Double, ByRef ErrOut As Short)

  'PROC7B4_1 (IUin, OUin, n, Tin, Pin, vXin(), vTCin(), vPCin(), vAFin(), _ 
  'vMWin(), vH0in(), Hout, ErrOut)
  Declare Sub PROC7B4_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vAFin As Double, ByRef vMWin As Double, ByRef vH0in As Double, ByRef Hout As Double, ByRef ErrOut As Short)

  'PROC7B4_7(IUin, OUin, WatsonKin, SpGrIn, Tin(), Pin(), Hout_S(), Hout_V(), ErrOut)
  Declare Sub PROC7B4_7 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef WatsonKin As Double, ByRef SpGrIn As Double, ByRef Tin As Double, ByRef Pin As Double, ByRef Hout As Double, ByRef HVaporOut As Double, ByRef ErrOut As Short)


  'PROC7C1_1 (OUin, CNAMEin, l, Tin, TCin, Hout, ErrOut)
  Declare Sub PROC7C1_1 Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef TCin As Double, ByRef Hout As Double, ByRef ErrOut As Short)


  'PROC7D2_1 (IUin, OUin, n, Tin, vXin(), vTCin(), vMWin(), vCPin(), _
  'CPout, ErrOut)
  Declare Sub PROC7D2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vMWin As Double, ByRef vCPin As Double, ByRef CPout As Double, ByRef ErrOut As Short)

  'PROC7D2_2 (IUin, OUin, WatsonKin, SpGrIn, Tin, CPout, ErrOut)
  Declare Sub PROC7D2_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef WatsonKin As Double, ByRef SpGrIn As Double, ByRef Tin As Double, ByRef CPout As Double, ByRef ErrOut As Short)


  'PROC7D3_6 (OUin, CNAMEin, l, Tin, Pin, TCin, PCin, AFin, MWin, Hout, ErrOut)
  Declare Sub PROC7D3_6 Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef MWin As Double, ByRef Hout As Double, ByRef ErrOut As Short)


  'PROC7D4_1 (IUin, OUin, n, Tin, Pin, vXin(), vTCin(), vPCin(), vAFin(), vMWin(), vCP0in(), CPout,  ErrOut)
  Declare Sub PROC7D4_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vAFin As Double, ByRef vMWin As Double, ByRef vCP0in As Double, ByRef CPout As Double, ByRef ErrOut As Short)

  'PROC7D4_2 (IUin, OUin, WatsonKin, SpGrln, Tin, Pin, CPout, ErrOut)
  Declare Sub PROC7D4_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef WatsonKin As Double, ByRef SpGrIn As Double, ByRef Tin As Double, ByRef Pin As Double, ByRef CPout As Double, ByRef ErrOut As Short)


  'PROC7H1_1 (IUin, OUin, n, Tin, Pin, vXin(), vTCin(), vPCin(), vAFin(), vMWin(), vH0in(), vHFin(), Hout, Hfout, ErrOut)
  Declare Sub PROC7H1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef vXin As Double, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vAFin As Double, ByRef vMWin As Double, ByRef vH0in As Double, ByRef vHFin As Double, ByRef Hout As Double, ByRef Hfout As Double, ByRef ErrOut As Short)

  'TAB7A1_2 (OUin, CNAMEin, l, Aout, Bout, Cout, Dout, Eout, Fout, Gout, TMINout, TMAXout, ErrOut)
  Declare Sub TAB7A1_2 Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Aout As Double, ByRef Bout As Double, ByRef Cout As Double, ByRef Dout As Double, ByRef Eout As Double, ByRef Fout As Double, ByRef Gout As Double, ByRef TMINout As Double, ByRef TMAXout As Double, ByRef ErrOut As Short)

  'TAB7H1_2 (OUin, CNAMEin, l, HF77out, H77out, ErrOut)
  Declare Sub TAB7H1_2 Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef HF77out As Double, ByRef H77out As Double, ByRef ErrOut As Short)


  ''' <summary>
  ''' Declared with DllImport instead of Declare so that the entry point and the StdCall convention
  ''' are explicit. The empty body never runs, because the runtime binds the call to the native
  ''' export. STRINGin carries all component names joined into one string, and m is its length.
  ''' </summary>
  <DllImport("API2005.DLL", EntryPoint:="PROC8D1_1NET", CallingConvention:=CallingConvention.StdCall)>
  Public Sub PROC8D1_1NET(ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByVal STRINGin As String, ByVal m As Integer, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vZCin As Double, ByRef vAFin As Double, ByRef vXin As Double, ByRef Tin As Double, ByRef Pin As Double, ByRef DLout As Double, ByRef DGout As Double, ByRef vFLout As Double, ByRef vFGout As Double, ByRef ErrOut As Short)
  End Sub

  ''' <summary>
  ''' Extends PROC8D1_1NET with an OVin switch placed before n. It also adds two outputs, HLout and
  ''' HGout, between the densities and the vFLout and vFGout arrays.
  ''' </summary>
  <DllImport("API2005.DLL", EntryPoint:="PROC8D1_1NET_H", CallingConvention:=CallingConvention.StdCall)>
  Public Sub PROC8D1_1NET_H(ByRef IUin As Short, ByRef OUin As Short, ByRef OVin As Short, ByRef n As Short, ByVal STRINGin As String, ByVal m As Integer, ByRef vTCin As Double, ByRef vPCin As Double, ByRef vZCin As Double, ByRef vAFin As Double, ByRef vXin As Double, ByRef Tin As Double, ByRef Pin As Double, ByRef DLout As Double, ByRef DGout As Double, ByRef HLout As Double, ByRef HGout As Double, ByRef vFLout As Double, ByRef vFGout As Double, ByRef ErrOut As Short)
  End Sub


  ''' <summary>
  ''' Single-fluid counterpart of the mixture call: takes one set of TCin, PCin and AFin plus IBPin
  ''' instead of component arrays, and returns DLout and DGout. CalcMDensSRK2 builds these inputs
  ''' before calling it.
  ''' </summary>
  <DllImport("API2005.DLL", EntryPoint:="PROC8D1_6", CallingConvention:=CallingConvention.StdCall)>
  Public Sub PROC8D1_6(ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef IBPin As Double, ByRef DLout As Double, ByRef DGout As Double, ByRef ErrOut As Short)
  End Sub


  'TAB11A5_4 (OUin, CNAMEin, l, DVCout, ErrOut)
  Declare Sub TAB11A5_4 Lib "API2005.dll" (ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef DVCout As Double, ByRef ErrOut As Short)

  'PROC11A1_1 (IUin, Tin,  KVin, SUVout, ErrOut)
  Declare Sub PROC11A1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef Tin As Double, ByRef KVin As Double, ByRef SUVout As Double, ByRef ErrOut As Short)

  'PROC11A1_4 (IUin, KV122in, SFV122out, ErrOut)
  Declare Sub PROC11A1_4 Lib "API2005.dll" (ByRef IUin As Short, ByRef KV122in As Double, ByRef SFV122out As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Same shape as PROC11A1_4, but for the KV210 and SFV210 pair.
  ''' </summary>
  Declare Sub PROC11A1_4B Lib "API2005.dll" (ByRef IUin As Short, ByRef KV210in As Double, ByRef SFV210out As Double, ByRef ErrOut As Short)

  'PROC11A1_6 (IUin, OUin, Tin, SUVin, KVout, ErrOut)
  Declare Sub PROC11A1_6 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef SUVin As Double, ByRef KVout As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Unlike PROC11A1_6, takes only an output unit code, with no input unit code and no temperature.
  ''' </summary>
  Declare Sub PROC11A1_6B Lib "API2005.dll" (ByRef OUin As Short, ByRef SFV122in As Double, ByRef KVout As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Like PROC11A1_6B, but also takes Tin alongside the SFV210 input.
  ''' </summary>
  Declare Sub PROC11A1_6C Lib "API2005.dll" (ByRef OUin As Short, ByRef Tin As Double, ByRef SFV210in As Double, ByRef KVout As Double, ByRef ErrOut As Short)

  'PROC11A2_1 (IUin, OUin, CNAMEin, l, Tin, DVout, ErrOut)
  Declare Sub PROC11A2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef DVout As Double, ByRef ErrOut As Short)


  'PROC11A3_1 (n, XMOL(), DVin(), DVout, ErrOut)
  Declare Sub PROC11A3_1 Lib "API2005.dll" (ByRef n As Short, ByRef XMOLin As Double, ByRef DVin As Double, ByRef DVout As Double, ByRef ErrOut As Short)


  'PROC11A4_1 (IUin, OUin, Tin, KV100in, KVout, ErrOut)
  Declare Sub PROC11A4_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef KV100in As Double, ByRef KVout As Double, ByRef ErrOut As Short)

  'PROC11A4_2 (IUin, OUin, MeABPin, SGin, KV100out, ErrOut)
  Declare Sub PROC11A4_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SGin As Double, ByRef KV100out As Double, ByRef ErrOut As Short)
  ''' <summary>
  ''' Same arguments as PROC11A4_2 but returns KV210out; CalcKViscPetroLowP2 calls the two in a row
  ''' with the same inputs.
  ''' </summary>
  Declare Sub PROC11A4_2B Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MeABPin As Double, ByRef SGin As Double, ByRef KV210out As Double, ByRef ErrOut As Short)

  'PROC11A4_4 (IUin, OUin, Tin, T1in, KV1in, T2in, KV2in KVout, ErrOut)
  Declare Sub PROC11A4_4 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef T1in As Double, ByRef KV1in As Double, ByRef T2in As Double, ByRef KV2in As Double, ByRef KVout As Double, ByRef ErrOut As Short)

  'PROC11A4_5 (XmassLin, XmassHin, Tin, T1in, T2in, KVL1in, KVL2in, KVH1in, KVH2in, KVout, ErrOut)
  Declare Sub PROC11A4_5 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef XmassLin As Double, ByRef XmassHin As Double, ByRef Tin As Double, ByRef T1in As Double, ByRef T2in As Double, ByRef KVL1in As Double, ByRef KVL2in As Double, ByRef KVH1in As Double, ByRef KVH2in As Double, ByRef KVout As Double, ByRef ErrOut As Short)


  'PROC11A5_1 (IUin, OUin, Tin, Pin, TCin, PCin, AFin, DVCin, DV1in, DVout,  ErrOut)
  Declare Sub PROC11A5_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef AFin As Double, ByRef DVCin As Double, ByRef DV1in As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11A5_5 (IUin, OUin, DV1in, Pin, DVout,  ErrOut)
  Declare Sub PROC11A5_5 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef DV1in As Double, ByRef Pin As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11A6_1 (IUin, KV40Cin, KV100Cin, VIout, ErrOut)
  Declare Sub PROC11A6_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef KV40Cin As Double, ByRef KV100Cin As Double, ByRef VIout As Double, ByRef ErrOut As Short)

  'PROC11B1_1 (IUin, OUin, CNAMEin, l, Tin, DVout, ErrOut)
  Declare Sub PROC11B1_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByVal CNAMEin As String, ByVal l As Integer, ByRef Tin As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11B1_3 (IUin, OUin, MWin, Tin, TCin, PCin, DVout, ErrOut)
  Declare Sub PROC11B1_3 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MWin As Double, ByRef Tin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11B2_1 (IUin, OUin, n, XMOLin(), MWin(), DVin(), DVout, ErrOut)
  Declare Sub PROC11B2_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef n As Short, ByRef XMOLin As Double, ByRef MWin As Double, ByRef DVin As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11B3_1 (IUin, OUin, MWin, Tin, DVout, ErrOut)
  Declare Sub PROC11B3_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef MWin As Double, ByRef Tin As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11B4_1 (IUin, OUin, DV1in, MWin, DRin, TCin, PCin, DVout, ErrOut)
  Declare Sub PROC11B4_1 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef DV1in As Double, ByRef MWin As Double, ByRef DRin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef DVout As Double, ByRef ErrOut As Short)

  'PROC11C1_2 (IUin, OUin, DV1in, Tin, Pin, TCin, PCin, DVout, ErrOut)
  Declare Sub PROC11C1_2 Lib "API2005.dll" (ByRef IUin As Short, ByRef OUin As Short, ByRef DV1in As Double, ByRef Tin As Double, ByRef Pin As Double, ByRef TCin As Double, ByRef PCin As Double, ByRef DVout As Double, ByRef ErrOut As Short)


  ''' <summary>
  ''' Computed in VB instead of natively: the cube root of the mean boiling point in Rankine divided
  ''' by the specific gravity. ErrOut is an Integer here, unlike the Short codes elsewhere. On a
  ''' failed check, ErrOut keeps the code of that check and the result is 0. Example with IUin 1:
  ''' MeABPin 1000 and SpGrIn 0.8 give 10 / 0.8, about 12.5.
  ''' </summary>
  Function GetWatsonFact(ByVal IUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef ErrOut As Integer) As Double
    ' The code is set before each check so that an early Return carries the code of the input that
    ' failed: 101 for the boiling point, 105 for the gravity.
    ErrOut = 101
    If IsLEZero(MeABPin) Then Return 0
    ErrOut = 105
    If IsLEZero(SpGrIn) Then Return 0
    ' Both checks passed, so the status is cleared before the arithmetic; the formula below does
    ' not set ErrOut again.
    ErrOut = 0
    Dim ff As Double = 0
    ' A unit code above 1 means the boiling point arrives in Kelvin and is converted to Rankine.
    ' The parameter is ByVal, so the caller's value is left unchanged.
    If IUin > 1 Then
      MeABPin = RecalcT("K", "R", MeABPin)
    End If
    ' The exponent 1 / 3 is evaluated in Double. A non-positive gravity never reaches this
    ' division, because the check above returns first.
    ff = MeABPin ^ (1 / 3) / SpGrIn
    Return ff
  End Function


  ''' <summary>
  ''' Converts specific gravity to density with a fixed factor: 8.33718 when OUin is 1 or below,
  ''' giving lb/gal, and 999.015 when OUin is above 1, giving kg/m^3. Example: SpGrIn 0.85 gives
  ''' about 7.0866 or 849.16. A non-positive gravity returns 0 and leaves ErrOut at 106.
  ''' </summary>
  Function GetDens60(ByVal OUin As Short, ByVal SpGrIn As Double, ByRef ErrOut As Short) As Double
    ErrOut = 106
    If IsLEZero(SpGrIn) Then Return 0
    Dim ff As Double = SpGrIn * 8.33718 '(lb/gal)
    ' Any unit code above 1 selects the metric factor and overwrites the English value just
    ' computed.
    If OUin > 1 Then
      ff = SpGrIn * 999.015 'kg/m^3)
    End If
    ErrOut = 0
    Return ff
  End Function


  ''' <summary>
  ''' Inverts the correlation used by GetSpGrPetro. Solving SG = 0.7717 x KV100^0.1157 x
  ''' KV210^-0.1616 for KV210 gives KV210 = (SG / 0.7717 / KV100^0.1157)^(-1/0.1616), and
  ''' -6.188118811881188 is that -1/0.1616. Passing the result back through GetSpGrPetro returns the
  ''' original gravity, up to rounding.
  ''' </summary>
  Function GetKViscPetro210(ByVal IUin As Short, ByVal OUin As Short, ByVal SpGrIn As Double, ByVal KV100in As Double, ByRef ErrOut As Short) As Double
    ErrOut = 106
    ' Code 106 marks a non-positive gravity and code 107, set next, a non-positive KV100in; either
    ' way the result is 0.
    If IsLEZero(SpGrIn) Then Return 0
    ErrOut = 107
    If IsLEZero(KV100in) Then Return 0
    ' When IUin is above 1, the input viscosity is converted from M^2/s to cSt, because the
    ' correlation constants apply to cSt values.
    If IUin > 1 Then
      KV100in = RecalcKV("M^2/s", "CST", KV100in)
    End If
    ' Example: SpGrIn 0.7717 and KV100in 1 give a base of 1, so the result is 1. A smaller gravity
    ' lowers the base, and the negative exponent then raises the result.
    Dim ff As Double = SpGrIn / 0.7717 / KV100in ^ 0.1157
    ff = ff ^ (-6.188118811881188)
    ErrOut = 0
    ' The result is converted back to M^2/s only when OUin is above 1, so the input and output
    ' unit codes act independently.
    If OUin > 1 Then
      ff = RecalcKV("CST", "M^2/s", ff)
    End If
    Return ff
  End Function

  ''' <summary>
  ''' Estimates specific gravity from two kinematic viscosities with SG = 0.7717 x KV100^0.1157 x
  ''' KV210^-0.1616, both in cSt. Example: 1 for both gives 0.7717. A non-positive value for either
  ''' viscosity returns 0 with ErrOut 107, so the caller cannot tell which input failed.
  ''' </summary>
  Function GetSpGrPetro(ByVal IUin As Short, ByVal KV100in As Double, ByVal KV210in As Double, ByRef ErrOut As Short) As Double
    ErrOut = 107
    If IsLEZero(KV100in) Then Return 0
    If IsLEZero(KV210in) Then Return 0
    ' When IUin is above 1, both inputs arrive in M^2/s and are converted to cSt. The result is
    ' dimensionless, so there is no output unit code.
    If IUin > 1 Then
      KV100in = RecalcKV("M^2/s", "CST", KV100in)
      KV210in = RecalcKV("M^2/s", "CST", KV210in)
    End If
    Dim ff As Double = 0.7717 * KV100in ^ 0.1157 * KV210in ^ (-0.1616)
    ErrOut = 0
    Return ff
  End Function


  ''' <summary>
  ''' Looks up TC, PC, VC, ZC and the acentric factor for a named component through TABCRIT. Returns
  ''' 0 on success, 100 plus the native code when the lookup reports an error, or a negative runtime
  ''' error number when the call itself fails, such as when the DLL cannot be loaded. The output
  ''' arguments are not reset on failure.
  ''' </summary>
  Function ReadTabCrit(ByVal OUin As Short, ByVal CNAMEin As String, ByRef TCout As Double, ByRef PCout As Double, ByRef VCout As Double, ByRef ZCout As Double, ByRef AFout As Double) As Integer
    ' Turns any exception from the interop call, such as a missing DLL or entry point, into an Err
    ' value that is examined at L0 instead of propagating to the caller.
    On Error GoTo L0

    Dim ErrNum As Short = 0
    Dim l As Integer

    ' The native side takes the name length as a separate argument. Len counts characters, and a
    ' Declare without a charset keyword passes the string as ANSI.
    l = Len(CNAMEin)
    TABCRIT(OUin, CNAMEin, l, TCout, PCout, VCout, ZCout, AFout, ErrNum)
' Both paths end here: normal completion falls through, and a trapped exception jumps here with
' Err set.
L0:
    ' Err.Number is 0 when nothing was trapped. A trapped error replaces the native code with its
    ' negated number, which marks a failed call rather than a rejected input.
    If Err.Number > 0 Then ErrNum = -Err.Number
    ' Native codes are shifted by 100 to keep them apart from 0; for example, a native ErrOut of 3
    ' is returned as 103. Zero and negative values pass through unchanged.
    If ErrNum > 0 Then ErrNum = 100 + ErrNum
    Return ErrNum
  End Function

  ''' <summary>
  ''' Fills the five critical constants for the table entry "Steam", using output unit code 2. The
  ''' caller receives only the five ByRef values; the lookup status stays inside this routine.
  ''' </summary>
  Sub CritWater(ByRef TC As Double, ByRef PC As Double, ByRef VC As Double, ByRef ZC As Double, ByRef AF As Double)
    Dim lRet As Integer = ReadTabCrit(2, "Steam", TC, PC, VC, ZC, AF)
  End Sub


  ''' <summary>
  ''' Wraps PROC2B2_1, passing MeABPin, SpGrIn and ApiGrIn straight through. Unlike the other
  ''' wrappers, it sets MWout to 0 when the native routine reports a positive code. After a trapped
  ''' runtime error, MWout is left untouched because the status is then negative.
  ''' </summary>
  Function CalcPetroMW(ByVal IUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByVal ApiGrIn As Double, ByRef MWout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC2B2_1(IUin, MeABPin, SpGrIn, ApiGrIn, MWout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      MWout = 0
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Wraps PROC2B2_3, which returns MWout from the two kinematic viscosities plus gravity. MWout is
  ''' not reset on a native error, so check the status before using it.
  ''' </summary>
  Function CalcMWeightHPetro(ByVal IUin As Short, ByVal KV100in As Double, ByVal KV210in As Double, ByVal SpGrIn As Double, ByVal ApiGrIn As Double, ByRef MWout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC2B2_3(IUin, KV100in, KV210in, SpGrIn, ApiGrIn, MWout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC2B3_1 to get the acentric factor of a fraction from MeABPin, SpGrIn and ApiGrIn.
  ''' CalcMDensSRK2 calls the same routine directly, passing 0 for the API gravity.
  ''' </summary>
  Function CalcAFactPetro(ByVal IUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByVal ApiGrIn As Double, ByRef AFout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC2B3_1(IUin, MeABPin, SpGrIn, ApiGrIn, AFout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Computes the mixture critical temperature through PROC4B1_1 from four parallel 1-based arrays.
  ''' N comes from Xin alone, so MWin, TCin and AFin must reach at least the same upper bound.
  ''' </summary>
  Function CalcCritTempMix(ByVal IUin As Short, ByVal OUin As Short, ByRef Xin As Double(), ByRef MWin As Double(), ByRef TCin As Double(), ByRef AFin As Double(), ByRef TCout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim i0 As Short, N As Short

    i0 = 1
    ' With 1-based arrays the count equals UBound: an Xin dimensioned (3) holds slots 0 to 3, and
    ' N = 3 - 1 + 1 = 3, with slot 0 ignored.
    N = UBound(Xin) - i0 + 1

    ErrNum = 0
    ' Element 1 of each array is passed by reference together with N. Passing element 0 instead
    ' would shift every component by one position.
    PROC4B1_1(IUin, OUin, N, Xin(1), MWin(1), TCin(1), AFin(1), TCout, ErrNum)


L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Computes the mixture critical pressure through PROC4B2_1. TCmIn is an input, so the mixture
  ''' critical temperature must already be known, for instance from CalcCritTempMix.
  ''' </summary>
  Function CalcCritPresMix(ByVal IUin As Short, ByVal OUin As Short, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef AFin As Double(), ByRef TCmIn As Double, ByRef PCmOut As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim i0 As Short, N As Short

    i0 = 1
    N = UBound(Xin) - i0 + 1

    ErrNum = 0
    ' Uses the same 1-based handover as the other mixture wrappers; TCmIn and PCmOut are scalars
    ' and are passed by reference directly.
    PROC4B2_1(IUin, OUin, N, Xin(1), TCin(1), PCin(1), AFin(1), TCmIn, PCmOut, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Computes the mixture critical volume through PROC4B3_1. NonHCin is a Short array with one flag
  ''' per component, passed by its element 1 like the Double arrays; its upper bound must match that
  ''' of Xin.
  ''' </summary>
  Function CalcCritVolMix(ByVal IUin As Short, ByVal OUin As Short, ByRef NonHCin As Short(), ByRef Xin As Double(), ByRef MWin As Double(), ByRef VCin As Double(), ByRef VCmOut As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim i0 As Short, N As Short

    i0 = 1
    N = UBound(Xin) - i0 + 1

    ErrNum = 0
    PROC4B3_1(IUin, OUin, N, NonHCin(1), Xin(1), MWin(1), VCin(1), VCmOut, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC4D1_1, which takes VABPin rather than MeABPin, to get TCMout for a fraction.
  ''' </summary>
  Function CalcCritTempPetro(ByVal IUin As Short, ByVal OUin As Short, ByVal VABPin As Double, ByVal SpGrIn As Double, ByRef TCMout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    PROC4D1_1(IUin, OUin, VABPin, SpGrIn, TCMout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC4D3_1 and returns the result in Tout. CalcMDensSRK2 calls the same routine to get TC
  ''' before its density call.
  ''' </summary>
  Function CalcPCritTempPetro(ByVal IUin As Short, ByVal OUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef Tout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    PROC4D3_1(IUin, OUin, MeABPin, SpGrIn, Tout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC4D4_1 to get Pout from MeABPin and SpGrIn. CalcMDensSRK2 calls the same routine to
  ''' get PC.
  ''' </summary>
  Function CalcPCritPresPetro(ByVal IUin As Short, ByVal OUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef Pout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC4D4_1(IUin, OUin, MeABPin, SpGrIn, Pout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a pure-component vapour pressure by name through PROC5A1_1, passing the name and its Len
  ''' together.
  ''' </summary>
  Function CalcVaporPresPure(ByVal IUin As Short, ByVal OUin As Short, ByVal CName As String, ByVal Tin As Double, ByRef Pout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC5A1_1(IUin, OUin, CName, Len(CName), Tin, Pout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Same as CalcVaporPresPure, but also passes PCin to PROC5A1_3.
  ''' </summary>
  Function CalcVaporPresPure2(ByVal IUin As Short, ByVal OUin As Short, ByVal CName As String, ByVal Tin As Double, ByVal PCin As Double, ByRef Pout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC5A1_3(IUin, OUin, CName, Len(CName), Tin, PCin, Pout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a vapour pressure from TCin, PCin and AFin alone through PROC5A1_16, with no name lookup.
  ''' </summary>
  Function CalcVaporPresPureHC(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal AFin As Double, ByRef Pout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC5A1_16(IUin, OUin, Tin, TCin, PCin, AFin, Pout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the vapour pressure of a fraction described by MeABPin and SpGrIn through PROC5A1_19.
  ''' </summary>
  Function CalcVaporPresPureHC2(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef Pout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC5A1_19(IUin, OUin, Tin, MeABPin, SpGrIn, Pout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a blend Reid vapour pressure through PROC5B1_3 from volume fractions and component RVPs,
  ''' both 1-based. N comes from xVolIn, so RVPin must reach the same upper bound.
  ''' </summary>
  Function CalcReidVaporPresBlend(ByVal IUin As Short, ByVal OUin As Short, ByRef xVolIn As Double(), ByRef RVPin As Double(), ByRef Pout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(xVolIn) - n0 + 1

    ErrNum = 0
    PROC5B1_3(IUin, OUin, N, xVolIn(1), RVPin(1), Pout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Reads ZraOut, AFsrkOut and Vout for a named component from TAB6A2_14, using the same status
  ''' scheme as ReadTabCrit.
  ''' </summary>
  Function ReadTab6A2_14(ByVal OUin As Short, ByVal CNAMEin As String, ByRef ZraOut As Double, ByRef AFsrkOut As Double, ByRef Vout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    Dim l As Integer

    l = Len(CNAMEin)
    TAB6A2_14(OUin, CNAMEin, l, ZraOut, AFsrkOut, Vout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Gets a saturated liquid density through PROC6A2_13 from TCin, PCin and ZraIn; ReadTab6A2_14
  ''' can supply ZraIn.
  ''' </summary>
  Function CalcSatLiquidDensR(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal ZraIn As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A2_13(IUin, OUin, Tin, TCin, PCin, ZraIn, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Inverse of CalcSatLiquidDensR: given a density Din, returns ZraOut through PROC6A2_13B. It
  ''' takes no output unit code, matching the native signature.
  ''' </summary>
  Function CalcSatLiquidZra(ByVal IUin As Short, ByVal Tin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal Din As Double, ByRef ZraOut As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A2_13B(IUin, Tin, TCin, PCin, Din, ZraOut, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a saturated liquid density through PROC6A2_15 from Vin and AFsrkIn, the other two values
  ''' that ReadTab6A2_14 returns.
  ''' </summary>
  Function CalcSatLiquidDensC(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal TCin As Double, ByVal Vin As Double, ByVal AFsrkIn As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A2_15(IUin, OUin, Tin, TCin, Vin, AFsrkIn, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a compressed liquid density through PROC6A2_23. SVPin and SLDin are passed in the native
  ''' positions of SVPin and SDin, after Pin, PCin and AFsrkIn.
  ''' </summary>
  Function CalcCompLiquidDens(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal TCin As Double, ByVal Pin As Double, ByVal PCin As Double, ByVal AFsrkIn As Double, ByVal SVPin As Double, ByVal SLDin As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A2_23(IUin, OUin, Tin, TCin, Pin, PCin, AFsrkIn, SVPin, SLDin, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a mixture liquid density through PROC6A3_1 with five parallel 1-based arrays. N comes
  ''' from Xin, and n0 is the index used in the call, so each array is passed from its first used
  ''' element.
  ''' </summary>
  Function CalcLiquidDensMixR(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef VCin As Double(), ByRef ZraIn As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC6A3_1(IUin, OUin, N, Tin, Xin(n0), TCin(n0), PCin(n0), VCin(n0), ZraIn(n0), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a mixture liquid density through PROC6A3_2, using Vin and AFsrkIn arrays instead of PC,
  ''' VC and Zra arrays.
  ''' </summary>
  Function CalcLiquidDensMixC(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef Vin As Double(), ByRef AFsrkIn As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC6A3_2(IUin, OUin, N, Tin, Xin(n0), TCin(n0), Vin(n0), AFsrkIn(n0), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the liquid density of a mixture from mole fractions, molecular weights and D60 values
  ''' through PROC6A3_3; no temperature is passed.
  ''' </summary>
  Function CalcHCLiquidDens(ByVal IUin As Short, ByVal OUin As Short, ByRef Xin As Double(), ByRef MWin As Double(), ByRef D60in As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC6A3_3(IUin, OUin, N, Xin(n0), MWin(n0), D60in(n0), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Compute Liquid Density with Mixing Rules and Interpolation Formulae
  ''' </summary>
  Function CalcLiquidDensMix2(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef Vin As Double(), ByRef AFsrkIn As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    ' Same handover as CalcLiquidDensMixC, except that PROC6A3_4 also receives Pin.
    PROC6A3_4(IUin, OUin, N, Tin, Pin, Xin(n0), TCin(n0), Vin(n0), AFsrkIn(n0), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC6A3_5 to get the density of a fraction at Tin from MeABPin and SpGrIn.
  ''' </summary>
  Function CalcDensPetroAtmP(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A3_5(IUin, OUin, Tin, MeABPin, SpGrIn, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Same argument list as CalcDensPetroAtmP, but routed to PROC6A3_6.
  ''' </summary>
  Function CalcDensPetroLowP(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A3_6(IUin, OUin, Tin, MeABPin, SpGrIn, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC6A3_10. D1in is a density the caller supplies along with Pin, MeABPin and SpGrIn.
  ''' </summary>
  Function CalcDensPetroHighP(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByVal D1in As Double, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A3_10(IUin, OUin, Tin, Pin, D1in, MeABPin, SpGrIn, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC6A3_11 to get ShrinkOut from two volumes and two API gravities; takes no unit codes.
  ''' </summary>
  Function CalcShrinkagePercent(ByVal Vlin As Double, ByVal VHin As Double, ByVal ApiGrLin As Double, ByVal ApiGrHin As Double, ByRef ShrinkOut As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6A3_11(Vlin, VHin, ApiGrLin, ApiGrHin, ShrinkOut, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the gas density of a single nonpolar component through PROC6B1_8 from Tin, Pin and the
  ''' three critical inputs.
  ''' </summary>
  Function CalcDensNonpolarGas(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal AFin As Double, ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC6B1_8(IUin, OUin, Tin, Pin, TCin, PCin, AFin, Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a mixture gas density through PROC6B2_1 with four parallel 1-based arrays whose count
  ''' comes from Xin.
  ''' </summary>
  Function CalcDensNonpolarGasMix(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef AFin As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC6B2_1(IUin, OUin, N, Tin, Pin, Xin(1), TCin(1), PCin(1), AFin(1), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a mixture gas density through PROC6B2_1B, taking VCin and ZCin arrays in place of PCin.
  ''' All five arrays must share the upper bound of Xin.
  ''' </summary>
  Function CalcDensNonpolarGasMix2(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef VCin As Double(), ByRef ZCin As Double(), ByRef AFin As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC6B2_1B(IUin, OUin, N, Tin, Pin, Xin(1), TCin(1), VCin(1), ZCin(1), AFin(1), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Same arguments as CalcDensNonpolarGasMix, but routed to PROC6B2_2 instead of PROC6B2_1.
  ''' </summary>
  Function CalcDensNonpolarGasMix3(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef AFin As Double(), ByRef Dout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC6B2_2(IUin, OUin, N, Tin, Pin, Xin(1), TCin(1), PCin(1), AFin(1), Dout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the enthalpy, heat capacity and entropy of a named component at Tin through PROC7A1_1;
  ''' one call fills all three outputs.
  ''' </summary>
  Function CalcCompTPropIGas(ByVal IUin As Short, ByVal OUin As Short, ByVal CNAMEin As String, ByVal Tin As Double, ByRef Hout As Double, ByRef CPout As Double, ByRef Sout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC7A1_1(IUin, OUin, CNAMEin, Len(CNAMEin), Tin, Hout, CPout, Sout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets an enthalpy through PROC7B3_7 from critical constants, MWin and a caller-supplied H0in,
  ''' which CalcCompTPropIGas's Hout can provide.
  ''' </summary>
  Function CalcEnthHC(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal AFin As Double, ByVal MWin As Double, ByVal H0in As Double, ByRef Hout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC7B3_7(IUin, OUin, Tin, Pin, TCin, PCin, AFin, MWin, H0in, Hout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Mixture version of CalcEnthHC through PROC7B4_1. Six arrays, including the per-component H0in,
  ''' must share the upper bound of Xin.
  ''' </summary>
  Function CalcEnthHCMix(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef AFin As Double(), ByRef MWin As Double(), ByRef H0in As Double(), ByRef Hout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC7B4_1(IUin, OUin, N, Tin, Pin, Xin(1), TCin(1), PCin(1), AFin(1), MWin(1), H0in(1), Hout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Wraps PROC7B4_7, which takes WatsonKin (as produced by GetWatsonFact) and SpGrIn and returns
  ''' both Hout and HVaporOut.
  ''' </summary>
  Function CalcEnthPetro(ByVal IUin As Short, ByVal OUin As Short, ByVal WatsonKin As Double, ByVal SpGrIn As Double, ByVal Tin As Double, ByVal Pin As Double, ByRef Hout As Double, ByRef HVaporOut As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC7B4_7(IUin, OUin, WatsonKin, SpGrIn, Tin, Pin, Hout, HVaporOut, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a heat of vaporization through PROC7C1_1. A non-positive TCin is replaced by the table
  ''' value before the call, so a caller can pass 0 to have the critical temperature looked up.
  ''' </summary>
  Function CalcHeatVaporPure(ByVal OUin As Short, ByVal CNAMEin As String, ByVal Tin As Double, ByVal TCin As Double, ByRef Hout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    Dim CName As String, l As Integer

    ' TCin is ByVal, so filling it from the table changes only the local copy that is then passed
    ' to PROC7C1_1.
    If IsLEZero(TCin) Then
      ' The lookup uses the name returned by GetApiName, while PROC7C1_1 still receives the
      ' caller's CNAMEin.
      CName = GetApiName(CNAMEin)
      Dim PC As Double = 0, VC As Double = 0, ZC As Double = 0, AF As Double = 0
      ' The lookup always uses unit code 2, whatever OUin is; only TCin is kept from its results.
      ErrNum = ReadTabCrit(2, CName, TCin, PC, VC, ZC, AF)
      ' ReadTabCrit has already added 100 to any native code, so returning here skips L0 and
      ' avoids shifting the code a second time.
      If ErrNum <> 0 Then Return ErrNum
    End If

    l = Len(CNAMEin)
    PROC7C1_1(OUin, CNAMEin, l, Tin, TCin, Hout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Gets a mixture liquid heat capacity through PROC7D2_1 from mole fractions, TC, MW and
  ''' per-component CP arrays, all 1-based with the count taken from Xin.
  ''' </summary>
  Function CalcHCapacityLiquidMix(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef MWin As Double(), ByRef CPin As Double(), ByRef CPout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC7D2_1(IUin, OUin, N, Tin, Xin(1), TCin(1), MWin(1), CPin(1), CPout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the liquid heat capacity of a fraction through PROC7D2_2 from WatsonKin, SpGrIn and Tin.
  ''' </summary>
  Function CalcHCapacityPetroLiquid(ByVal IUin As Short, ByVal OUin As Short, ByVal WatsonKin As Double, ByVal SpGrIn As Double, ByVal Tin As Double, ByRef CPout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC7D2_2(IUin, OUin, WatsonKin, SpGrIn, Tin, CPout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Calls PROC7D3_6 with the name and its Len. The native routine takes OUin as its only unit code
  ''' and returns its result in the argument named Hout.
  ''' </summary>
  Function CalcHCapacityPure(ByVal IUin As Short, ByVal OUin As Short, ByVal CNAMEin As String, ByVal Tin As Double, ByVal Pin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal AFin As Double, ByVal MWin As Double, ByRef Hout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC7D3_6(OUin, CNAMEin, Len(CNAMEin), Tin, Pin, TCin, PCin, AFin, MWin, Hout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Gets a mixture gas heat capacity through PROC7D4_1. CP0in holds per-component values and, like
  ''' the other five arrays, is read from element 1.
  ''' </summary>
  Function CalcHCapacityGasMix(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef AFin As Double(), ByRef MWin As Double(), ByRef CP0in As Double(), ByRef CPout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC7D4_1(IUin, OUin, N, Tin, Pin, Xin(1), TCin(1), PCin(1), AFin(1), MWin(1), CP0in(1), CPout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the vapour heat capacity of a fraction through PROC7D4_2; same inputs as
  ''' CalcHCapacityPetroLiquid, plus Pin.
  ''' </summary>
  Function CalcHCapacityPetroVapor(ByVal IUin As Short, ByVal OUin As Short, ByVal WatsonKin As Double, ByVal SpGrIn As Double, ByVal Tin As Double, ByVal Pin As Double, ByRef CPout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC7D4_2(IUin, OUin, WatsonKin, SpGrIn, Tin, Pin, CPout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a mixture enthalpy through PROC7H1_1, returning both Hout and Hfout. HFin holds
  ''' per-component values, such as the HF77out values from ReadTab7H1_2.
  ''' </summary>
  Function CalcEnthRMix(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByRef Xin As Double(), ByRef TCin As Double(), ByRef PCin As Double(), ByRef AFin As Double(), ByRef MWin As Double(), ByRef H0in As Double(), ByRef HFin As Double(), ByRef Hout As Double, ByRef Hfout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short
    Dim n0 As Short, N As Short

    n0 = 1
    N = UBound(Xin) - n0 + 1

    ErrNum = 0
    PROC7H1_1(IUin, OUin, N, Tin, Pin, Xin(1), TCin(1), PCin(1), AFin(1), MWin(1), H0in(1), HFin(1), Hout, Hfout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Reads HF77out and H77out for a named component from TAB7H1_2, using the same status scheme as
  ''' ReadTabCrit.
  ''' </summary>
  Function ReadTab7H1_2(ByVal OUin As Short, ByVal CNAMEin As String, ByRef HF77out As Double, ByRef H77out As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    Dim l As Integer

    l = Len(CNAMEin)
    TAB7H1_2(OUin, CNAMEin, l, HF77out, H77out, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Reads seven coefficients and the TMINout to TMAXout range for a named component from TAB7A1_2.
  ''' This wrapper does not check temperatures against that range.
  ''' </summary>
  Function ReadTab7A1_2(ByVal OUin As Short, ByVal CNAMEin As String, ByRef Aout As Double, ByRef Bout As Double, ByRef Cout As Double, ByRef Dout As Double, ByRef Eout As Double, ByRef Fout As Double, ByRef Gout As Double, ByRef TMINout As Double, ByRef TMAXout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    Dim l As Integer

    l = Len(CNAMEin)
    TAB7A1_2(OUin, CNAMEin, l, Aout, Bout, Cout, Dout, Eout, Fout, Gout, TMINout, TMAXout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the liquid and vapour densities of a named mixture through PROC8D1_1NET. Component names
  ''' are joined into one pipe-separated string so that a single argument carries all of them. The
  ''' critical constants come from the TC, PC, ZC and AF arrays of utpCRT, each read from element 1.
  ''' The fugacity arrays are local and are not returned.
  ''' </summary>
  Function CalcMDensSRK(ByVal IUin As Short, ByVal OUin As Short, ByRef CNAMEin As String(), ByRef xMole As Double(), ByRef utpCRT As TypeCRT, ByVal Tin As Double, ByVal Pin As Double, ByRef DLout As Double, ByRef DGout As Double) As Integer
    On Error GoTo L0

    Dim ErrCode As Short
    Dim i0 As Integer = 1, N As Short, M As Integer
    Dim STRING_ As String
    Dim vFLout(), vFGout() As Double
    ' N counts mole fractions from index 1; CNAMEin and each utpCRT array must line up with xMole
    ' index by index.
    N = UBound(xMole) - i0 + 1
    ' The arrays are sized with upper bound N, so each holds N + 1 slots.
    ReDim vFLout(N), vFGout(N)

    ' CNAMEin is ByRef, so filling a Nothing slot 0 with an empty string changes the caller's
    ' array; slot 0 is never part of the joined string.
    If IsNothing(CNAMEin(0)) Then CNAMEin(0) = ""
    ErrCode = 0
    ' Joining starts at index 1 with "|" as separator: the names Methane and Ethane give
    ' "Methane|Ethane", so M = 14. A single name produces no separator.
    STRING_ = CNAMEin(1)
    ' The upper bound of the names array, not N, decides how many names are joined.
    For i0 = 2 To CNAMEin.GetUpperBound(0)
      STRING_ = STRING_ + "|" + CNAMEin(i0)
    Next
    M = Len(STRING_)

    ' ErrCode is a Short to match the native error argument; the densities are written straight
    ' into the caller's DLout and DGout.
    PROC8D1_1NET(IUin, OUin, N, STRING_, M, utpCRT.TC(1), utpCRT.PC(1), utpCRT.ZC(1), utpCRT.AF(1), xMole(1), Tin, Pin, DLout, DGout, vFLout(0), vFGout(1), ErrCode)
L0:
    If Err.Number > 0 Then ErrCode = -Err.Number
    If ErrCode > 0 Then
      ErrCode = 100 + ErrCode
    End If
    Return ErrCode
  End Function


  ''' <summary>
  ''' Gets densities for a petroleum fraction without a component table. It first derives AF, TC and
  ''' PC from MeABPin and SpGrIn with three native correlations, then passes them with IBP to
  ''' PROC8D1_6. The first nonzero code stops the chain and is shifted by 100 at L0.
  ''' </summary>
  Function CalcMDensSRK2(ByVal IUin As Short, ByVal OUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByVal IBP As Double, ByVal Tin As Double, ByVal Pin As Double, ByRef DLout As Double, ByRef DGout As Double) As Integer
    On Error GoTo L0

    Dim AF As Double, PC As Double, TC As Double
    Dim API As Double = 0

    Dim ErrNum As Short = 0

    ' AF, TC and PC start unassigned and are set only by these calls; any failure jumps to L0
    ' before the density routine runs.
    PROC2B3_1(IUin, MeABPin, SpGrIn, API, AF, ErrNum)
    If ErrNum <> 0 Then GoTo L0
    PROC4D3_1(IUin, OUin, MeABPin, SpGrIn, TC, ErrNum)
    If ErrNum <> 0 Then GoTo L0
    PROC4D4_1(IUin, OUin, MeABPin, SpGrIn, PC, ErrNum)
    If ErrNum <> 0 Then GoTo L0

    ' IBP is passed unchanged as the native IBPin, next to the three derived constants.
    PROC8D1_6(IUin, OUin, Tin, Pin, TC, PC, AF, IBP, DLout, DGout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Prepares its arguments the same way as CalcMDensSRK, but calls PROC8D1_1NET_H, which adds the
  ''' OVin switch and returns HLout and HGout besides the two densities.
  ''' </summary>
  Function CalcMEnthSRK(ByVal IUin As Short, ByVal OUin As Short, ByVal OVin As Short, ByRef CNAMEin As String(), ByRef xMole As Double(), ByRef utpCRT As TypeCRT, ByVal Tin As Double, ByVal Pin As Double, ByRef DLout As Double, ByRef DGout As Double, ByRef HLout As Double, ByRef HGout As Double) As Integer
    On Error GoTo L0

    Dim ErrCode As Short
    Dim i0 As Integer = 1, N As Short, M As Integer
    Dim STRING_ As String
    Dim vFLout(), vFGout() As Double
    N = UBound(xMole) - i0 + 1
    ReDim vFLout(N), vFGout(N)

    If IsNothing(CNAMEin(0)) Then CNAMEin(0) = ""
    ErrCode = 0
    STRING_ = CNAMEin(1)
    For i0 = 2 To CNAMEin.GetUpperBound(0)
      STRING_ = STRING_ + "|" + CNAMEin(i0)
    Next
    M = Len(STRING_)

    PROC8D1_1NET_H(IUin, OUin, OVin, N, STRING_, M, utpCRT.TC(1), utpCRT.PC(1), utpCRT.ZC(1), utpCRT.AF(1), xMole(1), Tin, Pin, DLout, DGout, HLout, HGout, vFLout(0), vFGout(0), ErrCode)
L0:
    If Err.Number > 0 Then ErrCode = -Err.Number
    If ErrCode > 0 Then
      ErrCode = 100 + ErrCode
    End If
    Return ErrCode
  End Function


  ''' <summary>
  ''' Gets the liquid viscosity of a named component at Tin through PROC11A2_1.
  ''' </summary>
  Function CalcLiquidViscPure(ByVal IUin As Short, ByVal OUin As Short, ByVal CNAMEin As String, ByVal Tin As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A2_1(IUin, OUin, CNAMEin, Len(CNAMEin), Tin, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Gets a mixture liquid viscosity through PROC11A3_1 from mole fractions and component
  ''' viscosities. No unit codes are passed to the native routine.
  ''' </summary>
  Function CalcLiquidViscMix(ByRef XMOLin As Double(), ByRef DVin As Double(), ByRef DVout As Double) As Integer

    On Error GoTo L0

    Dim n0 As Short = 1, N As Short
    N = UBound(XMOLin) - n0 + 1

    Dim ErrNum As Short = 0

    PROC11A3_1(N, XMOLin(n0), DVin(n0), DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC11A4_1 to get KVout at Tin from a single KV100in.
  ''' </summary>
  Function CalcKViscPetroLowP(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal KV100in As Double, ByRef KVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A4_1(IUin, OUin, Tin, KV100in, KVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC11A4_2, whose KVout is the KV100 estimate from MeABPin and SpGrIn.
  ''' </summary>
  Function CalcKViscPetro100(ByVal IUin As Short, ByVal OUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef KVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A4_2(IUin, OUin, MeABPin, SpGrIn, KVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Twin of CalcKViscPetro100 that calls PROC11A4_2B to get the KV210 estimate.
  ''' </summary>
  Function CalcKViscPetro210(ByVal IUin As Short, ByVal OUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByRef KVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A4_2B(IUin, OUin, MeABPin, SpGrIn, KVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Estimates both reference viscosities from MeABPin and SpGrIn, then interpolates to Tin through
  ''' CalcKViscPetroLowP3. Inputs are converted to Rankine at the start so that each native call
  ''' below runs with unit code 1 for input, and only the final result follows OUin.
  ''' </summary>
  Function CalcKViscPetroLowP2(ByVal IUin As Short, ByVal OUin As Short, ByVal MeABPin As Double, ByVal SpGrIn As Double, ByVal Tin As Double, ByRef KVout As Double) As Integer
    On Error GoTo L0

    Dim KV100in As Double, KV210in As Double
    ' Cleared first, so an early exit through L0 after a failed estimate leaves 0 in KVout.
    KVout = 0
    ' Only MeABPin is converted here; Tin is converted later, just before the interpolation.
    If IUin > 1 Then
      MeABPin = RecalcT("K", "R", MeABPin)
    End If
    Dim ErrNum As Short = 0
    Dim iUin1 As Short = 1, iUout1 As Short = 1
    ' The unit codes are held in variables because the native parameters are ByRef. Both are set
    ' to 1, so the viscosities come back in the units CalcKViscPetroLowP3 expects when its IUin is
    ' 1.
    PROC11A4_2(iUin1, iUout1, MeABPin, SpGrIn, KV100in, ErrNum)
    If ErrNum <> 0 Then GoTo L0
    ' Both codes are reset before the second call, in case the first call wrote back through the
    ' ByRef unit-code arguments.
    iUin1 = 1 : iUout1 = 1
    PROC11A4_2B(iUin1, iUout1, MeABPin, SpGrIn, KV210in, ErrNum)
    If ErrNum <> 0 Then GoTo L0
    Dim KV_100in As Double = KV100in
    Dim KV_210in As Double = KV210in

    ' Tin is converted here, and the call below passes IUin 1, so CalcKViscPetroLowP3 does not
    ' convert it again.
    If IUin > 1 Then
      Tin = RecalcT("K", "R", Tin)
    End If
    ' KV_100in and KV_210in are passed by value with IUin 1, so LowP3 uses them without any
    ' viscosity conversion.
    ErrNum = CalcKViscPetroLowP3(1, OUin, KV_100in, KV_210in, Tin, KVout)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Interpolates kinematic viscosity at Tin from KV100in and KV210in through PROC11A4_4, with both
  ''' reference temperatures fixed in Rankine. When IUin is above 1, Tin is converted from Kelvin
  ''' and both viscosities from M^2/s before the call. The native call always receives input code 1,
  ''' and OUin alone sets the output units.
  ''' </summary>
  Function CalcKViscPetroLowP3(ByVal IUin As Short, ByVal OUin As Short, ByVal KV100in As Double, ByVal KV210in As Double, ByVal Tin As Double, ByRef KVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    KVout = 0
    ' 559.67 and 669.67 are 100 and 210 plus 459.67, the Rankine values that pair with KV100in and
    ' KV210in. They stay in Rankine whatever IUin is, which is why the native call gets input code
    ' 1.
    Dim T1in As Double = 559.67, T2in As Double = 669.67
    ' Working copies, so the conversion below can read the ByVal originals while writing KV1in and
    ' KV2in.
    Dim KV1in As Double = KV100in, KV2in As Double = KV210in

    If IUin > 1 Then
      Tin = RecalcT("K", "R", Tin)
      KV1in = RecalcKV("M^2/S", "CST", KV100in)
      KV2in = RecalcKV("M^2/S", "CST", KV210in)
    End If

    ' Held in a variable because the native parameter is ByRef.
    Dim iUin1 As Short = 1
    PROC11A4_4(iUin1, OUin, Tin, T1in, KV1in, T2in, KV2in, KVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a blend viscosity through PROC11A4_5 from the mass fractions of a light and a heavy stock
  ''' and each stock's viscosity at T1in and T2in. All unit handling is left to the native routine.
  ''' </summary>
  Function CalcViscPetroBlend(ByVal IUin As Short, ByVal OUin As Short, ByVal XmassLin As Double, ByVal XmassHin As Double, ByVal Tin As Double, ByVal T1in As Double, ByVal T2in As Double, ByVal KVL1in As Double, ByVal KVL2in As Double, ByVal KVH1in As Double, ByVal KVH2in As Double, ByRef KVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A4_5(IUin, OUin, XmassLin, XmassHin, Tin, T1in, T2in, KVL1in, KVL2in, KVH1in, KVH2in, KVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC11A5_1. DVCin can come from ReadTab11A5_4, and DV1in is a viscosity the caller
  ''' supplies.
  ''' </summary>
  Function GetLiquidViscHeighP(ByVal IUin As Short, ByVal OUin As Short, ByVal Tin As Double, ByVal Pin As Double, ByVal TCin As Double, ByVal PCin As Double, ByVal AFin As Double, ByVal DVCin As Double, ByVal DV1in As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A5_1(IUin, OUin, Tin, Pin, TCin, PCin, AFin, DVCin, DV1in, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Reads DVCout for a named component from TAB11A5_4, using the same status scheme as
  ''' ReadTabCrit.
  ''' </summary>
  Function ReadTab11A5_4(ByVal OUin As Short, ByVal CNAMEin As String, ByRef DVCout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0
    Dim l As Integer

    l = Len(CNAMEin)
    TAB11A5_4(OUin, CNAMEin, l, DVCout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC11A5_5, which needs only DV1in and Pin.
  ''' </summary>
  Function GetLiquidViscHeighP2(ByVal IUin As Short, ByVal OUin As Short, ByVal DV1in As Double, ByVal Pin As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11A5_5(IUin, OUin, DV1in, Pin, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets the gas viscosity of a named component at Tin through PROC11B1_1.
  ''' </summary>
  Function CalcGasViscPure(ByVal IUin As Short, ByVal OUin As Short, ByVal CNAMEin As String, ByVal Tin As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11B1_1(IUin, OUin, CNAMEin, Len(CNAMEin), Tin, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a gas viscosity from MWin, Tin, TCin and PCin through PROC11B1_3, with no name lookup.
  ''' </summary>
  Function CalcGasViscHC(ByVal IUin As Short, ByVal OUin As Short, ByVal MWin As Double, ByVal Tin As Double, ByVal TCin As Double, ByVal PCin As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11B1_3(IUin, OUin, MWin, Tin, TCin, PCin, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Gets a mixture gas viscosity through PROC11B2_1 from mole fractions, molecular weights and
  ''' component viscosities.
  ''' </summary>
  Function CalcGasViscMix(ByVal IUin As Short, ByVal OUin As Short, ByRef XMOLin As Double(), ByRef MWin As Double(), ByRef DVin As Double(), ByRef DVout As Double) As Integer

    On Error GoTo L0

    Dim ErrNum As Short

    Dim n0 As Short = 1, N As Short
    ' Unlike the other mixture wrappers, this one takes the count from MWin, so XMOLin and DVin
    ' must reach at least the upper bound of MWin.
    N = UBound(MWin) - n0 + 1

    ErrNum = 0
    PROC11B2_1(IUin, OUin, N, XMOLin(n0), MWin(n0), DVin(n0), DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC11B4_1, which takes DV1in with MWin, DRin and the two critical constants.
  ''' </summary>
  Function CalcGasViscMixHeighP(ByVal IUin As Short, ByVal OUin As Short, ByVal DV1in As Double, ByVal MWin As Double, ByVal DRin As Double, ByVal TCin As Double, ByVal PCin As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11B4_1(IUin, OUin, DV1in, MWin, DRin, TCin, PCin, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function

  ''' <summary>
  ''' Wraps PROC11C1_2, which takes DV1in together with Tin, Pin, TCin and PCin.
  ''' </summary>
  Function CalcGasViscNonHcHeigh(ByVal IUin As Short, ByVal OUin As Short, ByVal DV1in As Double, ByVal Tin As Double, ByVal Pin As Double, ByVal TCin As Double, ByVal PCin As Double, ByRef DVout As Double) As Integer
    On Error GoTo L0

    Dim ErrNum As Short = 0

    PROC11C1_2(IUin, OUin, DV1in, Tin, Pin, TCin, PCin, DVout, ErrNum)
L0:
    If Err.Number > 0 Then ErrNum = -Err.Number
    If ErrNum > 0 Then
      ErrNum = 100 + ErrNum
    End If
    Return ErrNum
  End Function


  ''' <summary>
  ''' Compacts NAMEin to the components whose mole fraction passes IsGTZero, keeping their order and
  ''' the 1-based layout, and returns the number kept in M. Example: xMole(1..3) = 0.5, 0, 0.5 gives
  ''' NAMEout(1) = NAMEin(1), NAMEout(2) = NAMEin(3) and M = 2.
  ''' </summary>
  Public Sub SelectRelevantNames(ByRef xMole As Double(), ByRef NAMEin As String(), ByRef NAMEout As String(), ByRef M As Short)
    ' NAMEout is rebuilt at the size of xMole, so anything the caller passed in is dropped and
    ' slot 0 is Nothing, which CalcMDensSRK replaces with an empty string.
    ReDim NAMEout(UBound(xMole))
    M = 0
    ' NAMEin is indexed with the same i0 as xMole, so it must reach the upper bound of xMole.
    For i0 As Short = 1 To xMole.GetUpperBound(0)
      If IsGTZero(xMole(i0)) Then

        M = M + 1
        NAMEout(M) = NAMEin(i0)

      End If
    Next
    ' Trims NAMEout to upper bound M; when no fraction is positive, M is 0 and only slot 0
    ' remains.
    ReDim Preserve NAMEout(M)
  End Sub


  ''' <summary>
  ''' Same compaction as SelectRelevantNames, applied to a Double array, so names and parameters
  ''' selected with the same xMole stay aligned.
  ''' </summary>
  Public Sub SelectRelevantParams(ByRef xMole As Double(), ByRef VALin As Double(), ByRef VALout As Double(), ByRef M As Short)
    ReDim VALout(UBound(xMole))
    M = 0
    For i0 As Short = 1 To xMole.GetUpperBound(0)
      If IsGTZero(xMole(i0)) Then

        M = M + 1
        VALout(M) = VALin(i0)

      End If
    Next
    ReDim Preserve VALout(M)
  End Sub


  ''' <summary>
  ''' Reverses SelectRelevantParams by spreading the compact VALin back to the positions of xMole
  ''' whose fraction passes IsGTZero. Example: xMole(1..3) = 0.5, 0, 0.5 and VALin(1..2) = 10, 20
  ''' give VALout(1) = 10, VALout(2) = 0 and VALout(3) = 20.
  ''' </summary>
  Public Sub AcceptRelevantParams(ByRef xMole As Double(), ByRef VALin As Double(), ByRef VALout As Double())
    ' VALout is a fresh array, so each skipped slot and slot 0 hold 0 rather than any earlier
    ' value.
    ReDim VALout(xMole.GetUpperBound(0))
    ' This L0 is a local counter into VALin and has nothing to do with the L0 labels used for
    ' error handling above.
    Dim L0 As Short = 0
    For i0 As Short = 1 To xMole.GetUpperBound(0)
      If IsGTZero(xMole(i0)) Then

        L0 = L0 + 1
        ' VALin must hold at least as many entries as there are positive fractions, which is the M
        ' produced by the matching Select call with the same xMole.
        VALout(i0) = VALin(L0)

      End If
    Next

  End Sub

End Module
End Namespace
