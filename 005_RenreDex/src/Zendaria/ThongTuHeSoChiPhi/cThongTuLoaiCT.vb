' Stores one named entry with a Boolean flag and three percentage strings that round-trip through
' one delimited string: ToStrX joins the five values with ConstDefinition.sp_iDataRow, and the
' string constructor splits them back.
Imports BrameNix
Namespace Zendaria.ThongTuHeSoChiPhi
    Friend Class cThongTuLoaiCT
        Public Property Name As String = ""
        Public Property CPCTheoNC As Boolean = False
        Public Property hsTTPK As String = "2,5%"
        Public Property hsCPC As String = "6,5%"
        Public Property hsTLTTT As String = "5,5%"

        ''' <summary>
        ''' Resets every field to the same defaults as the property initializers.
        ''' </summary>
        Private Sub Clear()
            _Name = ""
            _CPCTheoNC = False
            _hsTTPK = "2,5%"
            _hsCPC = "6,5%"
            _hsTLTTT = "5,5%"
        End Sub

        Public Sub New(Optional ByVal str As String = "")
            Call Clear()

            If str <> "" Then
                Dim parts() As String = Split(str, ConstDefinition.sp_iDataRow)
                ' Input that does not split into exactly five parts is ignored, so the defaults
                ' from Clear remain; a four-part string leaves Name "".
                If parts.Length = 5 Then
                    _Name = parts(0)
                    _CPCTheoNC = Converts.ToBool(parts(1), False)
                    _hsTTPK = (parts(2))
                    _hsCPC = (parts(3))
                    _hsTLTTT = (parts(4))
                End If
            End If
        End Sub
        Public Sub New(ByVal iName As String, ByVal iCPCTheoNC As Boolean, _
                       ByVal ihsTTPK As String, ByVal ihsCPC As String, ByVal ihsTLTTT As String)
            _Name = iName
            _CPCTheoNC = iCPCTheoNC
            _hsTTPK = ihsTTPK
            _hsCPC = ihsCPC
            _hsTLTTT = ihsTLTTT
        End Sub
        ''' <summary>
        ''' Field order matches the indices the string constructor reads, so the result can rebuild
        ''' an equal object.
        ''' </summary>
        Public Function ToStrX() As String
            Return _Name & ConstDefinition.sp_iDataRow & _
                    _CPCTheoNC.ToString & ConstDefinition.sp_iDataRow & _
                    _hsTTPK & ConstDefinition.sp_iDataRow & _
                    _hsCPC & ConstDefinition.sp_iDataRow & _
                    _hsTLTTT
        End Function
    End Class
End Namespace
