' Holds running statistics for one tag: sample count, sum, extremes, gaps, and a time-weighted sum
' with its total seconds. The averages are computed on read.
Namespace Torlafen.Net
Public Class TagStatistika
    Public Property TagName As String

    Public Property SampleCount As Integer = 0
    Public Property Suma As Double = 0.0
    ''' <summary>
    ''' The max starts at Double.MinValue and the min at Double.MaxValue, so any real value beats
    ''' them in a comparison.
    ''' </summary>
    Public Property MaxVal As Double = Double.MinValue
    Public Property MinVal As Double = Double.MaxValue
    Public Property LastVal As Object = DBNull.Value 'slouží při vícero valuesample v pulllogg pro výpočet vážené hodnoty
    Public Property SumaVazenychHodnot As Double = 0.0
    Public Property CelkovaDobaVterin As Double = 0.0
    Public Property MaxGapSeconds As Double = Double.MinValue
    Public Property MinGapSeconds As Double = Double.MaxValue

    ' Read-only  non-override helpers
    Public ReadOnly Property AvgVal As Double
        Get
            Return If(SampleCount = 0, 0.0, Suma / SampleCount)
        End Get
    End Property

    Public ReadOnly Property TimeWeightedAvg As Object
        Get
            ' Returns DBNull instead of dividing by zero; for example, a weighted sum of 50 over
            ' 10 seconds gives 5.
            Return If(CelkovaDobaVterin = 0.0, DBNull.Value, SumaVazenychHodnot / CelkovaDobaVterin)
        End Get
    End Property
End Class
End Namespace
