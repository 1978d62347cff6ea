Imports System.Globalization
Imports Newtonsoft.Json

''' <summary>
''' Writes Decimal, Single and Double values, and their nullable forms, as invariant-culture
''' strings, so the output never depends on the machine's decimal separator.
''' </summary>
Public Class DecimalJsonConverter
    Inherits JsonConverter

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            ' Let's have the default implementation for deserialization
            Return False
        End Get
    End Property

    Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
        Throw New NotImplementedException("Unnecessary because CanRead is false. The type will skip the converter.")
    End Function

    Public Overrides Function CanConvert(objectType As Type) As Boolean
        Return objectType Is GetType(Decimal) OrElse objectType Is GetType(Decimal?) OrElse objectType Is GetType(Single) OrElse objectType Is GetType(Single?) OrElse objectType Is GetType(Double) OrElse objectType Is GetType(Double?)
    End Function

    Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
        ' The value is written as a JSON string, e.g. 1.5 becomes "1.5". A Double or Single that
        ' Decimal can't hold (NaN, infinity, beyond its range, or so small that it would become 0)
        ' is written in round-trip form instead.
        If TypeOf value Is Double OrElse TypeOf value Is Single Then
            Dim d As Double = CDbl(value)
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) OrElse System.Math.Abs(d) > 7.9E+28 OrElse (d <> 0 AndAlso System.Math.Abs(d) < 1.0E-28) Then
                writer.WriteValue(DirectCast(value, IFormattable).ToString("R", CultureInfo.InvariantCulture))
                Return
            End If
        End If
        writer.WriteValue(CDec(value).ToString(CultureInfo.InvariantCulture))
    End Sub

End Class
