''' <summary>
''' The data sources' stored passwords.
''' </summary>
Public Class SourcePasswordTests
    Implements IDisposable

    Public Sub New()
        ImportData.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ImportData.Finish()
    End Sub

    ''' <summary>
    ''' A source's password, stored Blowfish-coded in DSOURCES.ACCDB, reads back as typed.
    ''' </summary>
    <Fact>
    Public Sub SourcePasswordReadsBackAsSaved()
        MakeNarrowDb(IO.Path.Combine(StandIns.ServerStandIn.DataFolder, "SQLSRV.DB"))
        DefineSource("SQL", "SQLPW", "PLANT", "reader", "SQLSRV", "secret", NarrowBoxes()).Close()
        ReadSources("", "")
        Assert.Equal("secret", src.PSW(GetSourceIdx("SQLPW")))
    End Sub

End Class
