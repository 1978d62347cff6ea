''' <summary>
''' Accumulates elapsed milliseconds per named event for simple timing of code sections. Each Log
''' call measures the time since the previous Log or Clear, or takes an explicit TotalMilliseconds,
''' and adds it to that name's total in a Hashtable. It then resets the mark, so calls must follow
''' the steps being timed in order. DisableLogging skips both the adding and the mark reset. Show
''' builds a table under a header, sorted by time by default: each total is left-padded to five
''' characters, so the ascending string sort orders totals of up to five digits; otherwise entries
''' sort by name.
''' </summary>
Public Class cTimeMap
    Public Property DisableLogging As Boolean = False
    Private Data As Hashtable
    Public Property Time As Date = Now
    Public Sub New()
        Clear()
    End Sub
    Public Sub Clear()
        Data = New Hashtable
        Time = Now
    End Sub
    Public Sub Log(ByVal Name As String, Optional TotalMilliseconds As Integer = -1)
        If Not DisableLogging Then
            If TotalMilliseconds = -1 Then TotalMilliseconds = CInt(Now.Subtract(Time).TotalMilliseconds)
            If Not Data.ContainsKey(Name) Then
                Data.Add(Name, TotalMilliseconds)
            Else
                Data(Name) += TotalMilliseconds
            End If
            Time = Now
        End If
    End Sub
    Private Function MakeTimeMapStr(Optional ByVal SortByTime As Boolean = True) As String
        Dim Ret As String = ""
        If Data.Count > 0 Then
            Dim K(Data.Count - 1) As String
            Data.Keys.CopyTo(K, 0)
            If SortByTime Then
                For I As Integer = 0 To K.Length - 1
                    Dim St As String = Math.Round(Data(K(I)), 0)
                    If St.Length < 5 Then
                        St = New String(CChar(" ".ToUpper), 5 - St.Length) + St
                    End If
                    K(I) = St & "      " & K(I)
                Next
            Else
                For I As Integer = 0 To K.Length - 1
                    K(I) = K(I) & "     " & Data(K(I))
                Next
            End If
            Array.Sort(K)
            Ret = " [ms]      [Events]"
            For I As Integer = 0 To K.Length - 1
                Ret = Ret & vbCrLf & K(I)
            Next
        End If
        Return Ret
    End Function
    Public Sub Show(Optional ByVal SortByTime As Boolean = True)
        MsgBox(MakeTimeMapStr(SortByTime), MsgBoxStyle.OkOnly)
    End Sub
    Public Sub Save(ByVal [file] As String, Optional HeaderStr As String = "", Optional ByVal SortByTime As Boolean = True)
    End Sub

End Class
