' Stand-in for the OPC HDA automation wrapper (GBHDAAutomation): no OPC HDA server can be had here.
Namespace GBHDAAutomation
    Public Interface IOPCHDAAutoServer
    End Interface
    Public Class OPCHDAServer
        Implements IOPCHDAAutoServer
    End Class
    Public Class OPCHDABrowser
    End Class
    Public Class OPCHDAHistory
    End Class
    Public Class OPCHDAItem
    End Class
    Public Class OPCHDAItems
    End Class
End Namespace
