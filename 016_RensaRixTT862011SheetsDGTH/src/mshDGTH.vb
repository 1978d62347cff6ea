' Turns the ĐGTH worksheet into a tagged list. Item headers become "HM¥name", and each item is
' closed by "THM¥TỔNG CỘNG". Rows whose column C formula references 'Tiên lượng' become
' "sourceRow¥columnGFormula". _GetRow extracts that zero-based source row from the formula.
Imports RensaRix.TT862011.DM
Imports RensaRix.TT862011.UI
Imports SpreadsheetGear
Imports SG = DalleRa.ExcelIO.SG.mSGFuncs

Module mshDGTH

#Region "Get List của toàn bộ bảng"
    Friend Function ListForPL03a(ByRef WB As IWorkbook) As List(Of String)
        Return _ListForPL03a(WB)
    End Function
    Private Function _ListForPL03a(ByRef WB As IWorkbook) As List(Of String)
        Try
            Dim Lst As New List(Of String)
            Dim MySheet As IWorksheet = WB.Worksheets("ĐGTH")
            If MySheet Is Nothing Then Return Lst
            Dim LastRow As Long = SG.GetLastRow(MySheet, 4, "C", "D", "H")
            Dim Code As String, Srow As Integer = 0, MyForm, Form As String
            For i As Long = 0 To LastRow
                MyForm = MySheet.Cells(i, 2).Formula
                If MyForm = "" OrElse MyForm.StartsWith("='Tiên lượng'") = False Then
                    Code = MySheet.Cells(i, 0).Value
                    If Code <> "" AndAlso Code.StartsWith("HẠNG MỤC: ") Then
                        Code = Code.Substring("HẠNG MỤC: ".Length)
                        ' Every header but the first closes the previous item first, and the check
                        ' after the loop closes the last one, so items and totals stay paired.
                        If Lst.Count > 0 Then Lst.Add("THM¥TỔNG CỘNG")
                        Lst.Add("HM¥" & Code)
                    End If
                Else ' Lấy dòng
                    Srow = _GetRow(MyForm)
                    ' Rows where parsing fails (-1) or gives row 0 are skipped.
                    If Srow > 0 Then
                        Form = MySheet.Cells(i, 6).Formula
                        Lst.Add(Srow & "¥" & Form)
                    End If
                End If
            Next
            With Lst
                If .Count > 0 Then
                    If .Item(.Count - 1).StartsWith("THM") = False Then .Add("THM¥TỔNG CỘNG")
                End If
            End With
            Return Lst
        Catch ex As Exception
            ' Errors give Nothing, while a Nothing sheet gives an empty list.
            Return Nothing
        End Try
    End Function

    Private Function _GetRow(ByVal f As String) As Integer
        Try
            If f = "" Then Return -1
            If f.Contains("!") = False Then Return -1
            Dim Ar() As String = Split(f, "!")
            f = ""
            ' Skips the single column letter at index 0 and collects the digits after it: for C15
            ' this gives "15", returned as 14.
            For i As Integer = 1 To Ar(1).Length - 1
                If Ar(1).Chars(i) < "0" OrElse Ar(1).Chars(i) > "9" Then Exit For
                f &= Ar(1).Chars(i)
            Next
            Return CInt(f) - 1
        Catch ex As Exception
            Return -1
        End Try
    End Function

#End Region

End Module
