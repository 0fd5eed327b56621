' Stand-in for the PI SDK (PISDK, PISDKCommon): no PI server can be had here.
Namespace PISDK
    Public Class PISDK
    End Class
    Public Interface IPICalculation
    End Interface
    Public Class Server
        Implements IPICalculation
    End Class
    Public Class PIPoint
    End Class
    Public Interface IPIData2
    End Interface
    Public Class PIData
        Implements IPIData2
    End Class
    Public Class PIValue
    End Class
    Public Class PIValues
    End Class
End Namespace
Namespace PISDKCommon
End Namespace
