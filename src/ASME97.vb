' Declares the entry points of the native steam property library ASME97.DLL, so managed code can
' call them as shared methods of ASME97. The entries come in pairs. A base routine is followed by
' an X routine that keeps the base parameters in the same order and inserts extra Double outputs
' just before IerrOut. STMPROP10 is the only entry without an X partner. Every argument of every
' entry is passed ByRef, so the native code receives an address for each one, inputs included.
' IerrOut is the last argument everywhere. The class keeps no state, so calls do not depend on
' each other's order.
Namespace Torlafen.Net
''' <summary>
''' Friend, so only this assembly reaches these entries. Each empty Sub body is never run: through
''' DllImport the runtime binds it to the export of the same name in ASME97.DLL, using stdcall. That
''' binding happens on the first call to each entry, so if the DLL or an export cannot be found, the
''' exception surfaces at that call rather than when the program starts. Because every parameter is
''' ByRef, a literal or expression passed as an argument goes through a temporary. Whatever the
''' native side writes into it is then lost to the caller.
''' </summary>
Friend Class ASME97
    '    1) Wet Steam Thermophysical Property Library
    '    Calculation of saturation properties when Pressure is known
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP1(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef IerrOut As Short)
    End Sub
    ''' <summary>
    ''' Keeps STMPROP1's first ten parameters unchanged. It then adds four single Doubles
    ''' (SurfTenOut, GamaOut, CritVelOut, CritFlowOut) followed by five f/g pairs (Cp, Cond, Visc,
    ''' Visk, PrandNum), fourteen extra outputs in all. The native side reads arguments purely by
    ''' position and size: Short is two bytes and Double is eight. Adding, dropping or reordering
    ''' one parameter here therefore shifts every later address, and IerrOut would land in the wrong
    ''' variable.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP1X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef Cpfout As Double, ByRef Cpgout As Double,
                    ByRef Condfout As Double, ByRef Condgout As Double,
                    ByRef Viscfout As Double, ByRef Viscgout As Double,
                    ByRef Viskfout As Double, ByRef Viskgout As Double,
                    ByRef PrandNumfOut As Double, ByRef PrandNumgOut As Double,
                    ByRef IerrOut As Short)
    End Sub

    '    2) Isobaric Sensible Heating of High Quality Water Steam at Atmospheric Pressure
    '    Calculation of Liquid and Vapor Enthalpies when Temperature is known
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP2(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Tin As Double, ByRef Pout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef IerrOut As Short)
    End Sub
    ''' <summary>
    ''' Has the same fourteen extras, in the same order, as STMPROP1X. Only the third and fourth
    ''' parameters differ: Tin and Pout here, against Pin and Tout there. Both are Double, so the
    ''' compiler cannot catch a call aimed at the wrong one of these two entries. Only the argument
    ''' names tell them apart.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP2X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Tin As Double, ByRef Pout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef Cpfout As Double, ByRef Cpgout As Double,
                    ByRef Condfout As Double, ByRef Condgout As Double,
                    ByRef Viscfout As Double, ByRef Viscgout As Double,
                    ByRef Viskfout As Double, ByRef Viskgout As Double,
                    ByRef PrandNumfOut As Double, ByRef PrandNumgOut As Double,
                    ByRef IerrOut As Short)
    End Sub

    '    3) Wet Steam Thermophysical Property Library
    '    Calculation of state properties when Temperature and Pressure are known
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP3(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tin As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub
    ''' <summary>
    ''' Adds nine Double outputs after IregionOut: the same four single values as STMPROP1X, then
    ''' one CPout, Condout, Viscout, Viskout and PrandNumOut rather than f/g pairs. STMPROP3X
    ''' through STMPROP9X all use this tail of extras in this order. They differ only in the names
    ''' of the five Doubles ahead of Xmoistout.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP3X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tin As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub

    '    4) Wet Steam Thermophysical Property Library
    '    Calculation of state properties when Pressure and Enthalpy are known
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP4(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Hin As Double,
                    ByRef Tout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub

    ''' <summary>
    ''' Pin and Hin lead, followed by Tout, Sout and Vout. Its parameter list matches STMPROP8X name
    ''' for name, so which native routine runs depends only on the method name the caller writes.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP4X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Hin As Double,
                    ByRef Tout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub

    '    5) Wet Steam Thermophysical Property Library
    '    Calculation of state properties when Pressure and Entropy are known
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP5(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Sin As Double,
                    ByRef Tout As Double, ByRef Hout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub

    ''' <summary>
    ''' Pin and Sin lead, followed by Tout, Hout and Vout. Compared with STMPROP4X, the enthalpy and
    ''' entropy roles swap between the inputs and the middle output. Since all five are Double,
    ''' arguments copied from a STMPROP4X call compile unchanged but bind to the wrong positions.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP5X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Sin As Double,
                    ByRef Tout As Double, ByRef Hout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub

    '    6) Wet Steam Thermophysical Property Library
    '    Calculation of state properties when Enthalpy and Entropy are known
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP6(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Hin As Double, ByRef Sin As Double,
                    ByRef Pout As Double, ByRef Tout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub

    ''' <summary>
    ''' Hin and Sin lead, and Pout is returned ahead of Tout. Unlike STMPROP4X and STMPROP5X,
    ''' pressure sits among the outputs here. A call converted from those entries has to reorder its
    ''' arguments, not just change the method name.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP6X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Hin As Double, ByRef Sin As Double,
                    ByRef Pout As Double, ByRef Tout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub

    '    7) Wet Steam Thermophysical Property Library
    '    Calculation of state properties for saturated region at known Temperature or Pressure
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP7(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tin As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub

    ''' <summary>
    ''' Its parameter list matches STMPROP3X name for name, Pin and Tin included. The two are
    ''' therefore interchangeable at compile time, and only the bound export name in ASME97.DLL
    ''' decides which routine runs.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP7X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tin As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub
    '    8) Wet Steam Thermophysical Property Library
    '    Calculation of state properties for saturated vapor or subcooled and superheated
    '    states at known Pressure and Enthalpy
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP8(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Hin As Double,
                    ByRef Tout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub

    ''' <summary>
    ''' Same shape as STMPROP4X. Like every input in this class, Hin is passed by address, so the
    ''' native routine receives a pointer to the caller's variable rather than a copy. Passing a
    ''' separate local keeps the caller's own enthalpy variable out of that routine's reach.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP8X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Hin As Double,
                    ByRef Tout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub
    '    9) Wet Steam Thermophysical Property Library
    '    Calculation of state properties for saturated vapor or subcooled and superheated
    '    states at known Pressure and Temperature
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP9(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tout As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
    End Sub

    ''' <summary>
    ''' Declared like STMPROP3X, except that the second Double is named Tout rather than Tin. Being
    ''' ByRef, it carries whatever the caller's variable holds into the call and can come back
    ''' changed. So that variable's value before the call is still handed to the native code.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP9X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tout As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
    End Sub
    '    10) Wet Steam Thermophysical Property Library
    '    Calculate H2 at P2 , Specified H1, P1, %Eff and Actual Exit Enthalpy H2
    <System.Runtime.InteropServices.DllImport("ASME97.DLL", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)>
    Public Shared Sub STMPROP10(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Hin As Double,
                    ByRef P2in As Double, ByRef H2in As Double, ByRef H2out As Double,
                    ByRef Sout As Double, ByRef AE As Double,
                    ByRef Eff As Double, ByRef IerrOut As Short)
    End Sub
End Class
End Namespace
