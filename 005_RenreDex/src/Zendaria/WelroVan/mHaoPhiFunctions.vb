' Written for the build (cTLData.VL imports RenreDex.mHaoPhiFunctions, which the first commit declares nowhere): the
' parts of a mortar's or concrete's name that cTLData.getVTArr searches the price books by.
Imports System.Text.RegularExpressions

Friend Module mHaoPhiFunctions

    ''' <summary>
    ''' The cement grade of a mortar: "PC30", "PC40" ... as its name writes it, else from its code (B1.../C2... are
    ''' PC30, B2.../C3... PC40, as cTLData's mortar grade change reads them); "" when neither tells.
    ''' </summary>
    Friend Function GetPCVua(ByVal MaVua As String, ByVal TenVua As String) As String
        Dim m As Match = Regex.Match(If(TenVua, ""), "PC\s*(\d+)", RegexOptions.IgnoreCase)
        If m.Success Then Return "PC" & m.Groups(1).Value
        Dim ma As String = If(MaVua, "").Trim.ToUpper
        If ma.StartsWith("B1") OrElse ma.StartsWith("C2") Then Return "PC30"
        If ma.StartsWith("B2") OrElse ma.StartsWith("C3") Then Return "PC40"
        Return ""
    End Function

    ''' <summary>The strength grade as the name writes it ("mác 75", "mác 200"); "" without one.</summary>
    Friend Function GetMacVua(ByVal TenVua As String) As String
        Dim m As Match = Regex.Match(If(TenVua, ""), "mác\s*\d+", RegexOptions.IgnoreCase)
        Return If(m.Success, m.Value, "")
    End Function

    ''' <summary>The slump of a concrete as the name writes it after "độ sụt" ("6÷8", "2-4"); "" without one.</summary>
    Friend Function GetDoSutVua(ByVal TenVua As String) As String
        Dim m As Match = Regex.Match(If(TenVua, ""), "độ sụt\s*(\d+\s*[÷\-]\s*\d+)", RegexOptions.IgnoreCase)
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    ''' <summary>The stone size as the name writes it ("1x2", "2x4", "0,5x1"); "" without one.</summary>
    Friend Function GetCoDaVua(ByVal TenVua As String) As String
        Dim m As Match = Regex.Match(If(TenVua, ""), "\d+(?:[,.]\d+)?\s*x\s*\d+", RegexOptions.IgnoreCase)
        Return If(m.Success, m.Value, "")
    End Function

End Module
