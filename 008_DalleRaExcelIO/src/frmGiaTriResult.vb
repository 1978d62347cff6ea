' Shows a list of delimited entries in a six-column ListView and tells the caller whether Apply
' was chosen. The caller fills Values before the form loads. On Load the columns are sized first
' and then the list is filled, and any later resize sizes the columns again. Apply records its
' choice in DialogResultInfo and closes the dialog with OK.
Option Strict On
Option Explicit On
Friend Class frmGiaTriResult
    ''' <summary>
    ''' Stays empty unless Apply is clicked, so a caller can tell Apply apart from other ways of
    ''' closing.
    ''' </summary>
    Friend DialogResultInfo As String = ""
#Region " VALUES: List of string contains Code, Name, Unit, Value "
    Private _Values As List(Of String)
#End Region
    Public Property Values() As List(Of String)
        Get
            Return Me._Values
        End Get
        Set(ByVal value As List(Of String))
            Me._Values = value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set độ rộng cột ListView
    ''' </summary>
    Default Friend Property ColWidth(ByVal colIndex As Integer) As Integer
        Get
            Try
                Return ListView1.Columns(colIndex).Width
            Catch ex As Exception
                EEr.mEEr.Report(ex, "frmGiaTriResult.ColWidth_GET")
                ' If the index has no column, the error is reported and 60 is returned as the
                ' width.
                Return 60
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ListView1.Columns(colIndex).Width = value
            Catch ex As Exception
                EEr.mEEr.Report(ex, "frmGiaTriResult.ColWidth_SET")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Init Column Width of ListView
    ''' </summary>
    Private Sub Init_ColWidths()
        Try
            ' Column 3 takes the width the other five columns leave, less 28; for example, a
            ' 600-wide view whose other columns total 300 gives column 3 a width of 272.
            ListView1.Columns(3).Width = ListView1.Width - 28 - ListView1.Columns(0).Width - ListView1.Columns(1).Width - ListView1.Columns(2).Width - ListView1.Columns(4).Width - ListView1.Columns(5).Width
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmGiaTriResult.Init_ColWidths")
        End Try
    End Sub

    Private Sub frmGiaTriResult_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Init_ColWidths()
        Show_Values()
    End Sub

    Private Sub ListView1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SizeChanged
        Init_ColWidths()
    End Sub
    Private Sub Show_Values()
        Try
            With ListView1.Items
                .Clear()
                If Values Is Nothing Then Return
                If Values.Count = 0 Then Return
                Dim tmp() As String
                For i As Integer = 0 To Values.Count - 1
                    ' Entries with fewer than four fields are skipped, but i still advances, so
                    ' the shown row numbers have gaps where entries were skipped.
                    tmp = Split(Values(i), AppMain.sp_iDataRow)
                    If tmp.Length >= 4 Then
                        ' The item text is blank, so the subitems fill columns 1 to 5: row number,
                        ' the first three fields, then the value.
                        With .Add("").SubItems
                            .Add(CStr(i + 1))
                            .Add(tmp(0))
                            .Add(tmp(1))
                            .Add(tmp(2))
                            ' The value gets one decimal when it is below 10, negatives included,
                            ' and none otherwise; for example, 3.46 gets one and 25 gets none.
                            .Add(FormatDouble(ToDbl(tmp(3), 0), CInt(IIf(ToDbl(tmp(3), 0) < 10, 1, 0)), False, True))
                        End With
                    End If
                Next
            End With
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmGiaTriResult.Show_Values")
        End Try
    End Sub

    Private Sub cmd_Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Apply.Click
        ' Set before DialogResult, because setting DialogResult closes a modal form.
        DialogResultInfo = "Apply"
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
