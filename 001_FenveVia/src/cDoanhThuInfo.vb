' Keeps an Id and a reason code (LyDo), stores them as one "Id|LyDo" string in slot 4 of whatever
' SDX_Find and SDX_Open reach, and maps the reason code to display texts. Read and Write only
' forward to their private versions. Each of those opens its own handle from mFriends.UID and
' aPublic.HID and closes it in Finally, so no handle outlives a call. A failed read leaves Id at 0
' and LyDo empty, because both are reset before the first step.
Option Strict Off
Option Explicit On
Imports MiraLio
Imports FenveVia.Paende
Public Class cDoanhThuInfo
    Public Property Id As Integer
    Public Property LyDo As String

    Public ReadOnly Property LyDoText() As String
        Get
            ' LyDo must not be Nothing here, and Read sets it to an empty string even when it
            ' fails. The match ignores case and surrounding spaces, so " tsv " takes the "TSV"
            ' branch.
            Select Case Me.LyDo.Trim.ToUpper
                Case "T"
                    Return PAEnde.GS("")
                Case "TSXD"
                    Return PAEnde.GS("")
                Case "TSV"
                    Return PAEnde.GS("")
                Case Else
                    Return PAEnde.GS("")
            End Select
        End Get
    End Property
    Public ReadOnly Property FormTitleLyDoText() As String
        Get
            ' Unlike LyDoText, this also knows "M", and any unknown code yields an empty string.
            Select Case Me.LyDo.Trim.ToUpper
                Case "T"
                    Return PAEnde.GS("")
                Case "TSXD"
                    Return PAEnde.GS("")
                Case "M"
                    Return PAEnde.GS("")
                Case "TSV"
                    Return PAEnde.GS("")
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    Public Function Read() As Boolean
        Return Me._Read()
    End Function
    Public Function Write() As Boolean
        Return Me._Write()
    End Function
    Private Function _Read() As Boolean
        Dim i_Handle As Integer = -1
        Me.Id = 0
        Me.LyDo = ""
        Try
            ' A result of zero or less ends with False before any handle exists, so Finally closes
            ' nothing.
            Dim i_Result As Integer = SDX_Find()
            If i_Result <= 0 Then Return False

            i_Result = SDX_Open(1, mFriends.UID(), aPublic.HID)
            If i_Result < 0 Then Return False

            i_Handle = i_Result
            ' The buffer is pre-filled with 512 NUL characters so the read has room to fill.
            Dim s As String = New String(Chr(0), 512)
            i_Result = SDX_Read(i_Handle, 4, s) 'Gan theo ID cua cDoanhThuInfo
            If i_Result < 0 Then Return False
            Dim i As Integer = 0
            ' Stops at the first character whose code is below 13, such as the NUL padding or a
            ' tab; i is then the length of the text. With no terminator, i ends at 512.
            For i = 0 To s.Length - 1
                If Asc(s.Chars(i)) < 13 Then Exit For
            Next
            If i = 0 Then Return False
            s = s.Substring(0, i)
            ' For example "42|TSV" gives Id 42 and LyDo "TSV". Fields after the second are
            ' ignored, and fewer than two fail.
            Dim ss() As String = Split(s, "|")
            If ss.Length < 2 Then Return False
            Me.Id = Converts.ToDbl(ss(0), 0)
            Me.LyDo = ss(1).Trim
            Return True
        Catch ex As Exception
            EEr.Report(ex, "", "")
            Return False
        Finally
            If i_Handle >= 0 Then
                SDX_Close(i_Handle)
            End If
        End Try

    End Function
    Private Function _Write() As Boolean
        Dim i_Handle As Integer = -1
        Try
            Dim s As String = ""
            ' An empty string is written only when Id <= 0 and LyDo is empty. Id 7 with LyDo "T"
            ' writes "7|T", and Id 0 with "T" writes "0|T".
            If Not (Me.Id <= 0 AndAlso Me.LyDo = "") Then
                s = Me.Id & "|" & Me.LyDo

            End If
            Dim i_Result As Integer = SDX_Find()
            If i_Result <= 0 Then Return False

            i_Result = SDX_Open(1, mFriends.UID(), aPublic.HID)
            If i_Result < 0 Then Return False

            i_Handle = i_Result
            i_Result = SDX_Write(i_Handle, 4, s)
            Return i_Result >= 0

        Catch ex As Exception
            EEr.Report(ex, "", "")
            Return False
        Finally
            If i_Handle >= 0 Then
                SDX_Close(i_Handle)
            End If
        End Try

    End Function

End Class
