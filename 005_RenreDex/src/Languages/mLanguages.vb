' Translates user-interface text from Vietnamese source strings into the language named by
' LanguageName, using a lookup table loaded from an Access database. LanguageData_Load fills
' LanguageData from the Vietnamese column and the chosen language's column. InitLanguage walks a
' form or control tree and rewrites the Text of controls, menus and toolstrip items through
' _Trans. _Trans records source strings that have no entry in the table. NeedTrans_Save later
' inserts those strings as new rows. LanguageName must be set before loading, and InitLanguage
' loads the table itself when it is empty.
Imports System.Data
Imports System.Windows.Forms
Imports BrameNix
Imports BrameNix.ZentaLio
Imports BrameNix.Converts
Imports System.Reflection

Namespace Languages
Module mLanguages
#Region "Normal"
    ''' <summary>
    ''' While this is "Vietnamese", loading, InitLanguage and Trans all return at once, because
    ''' Vietnamese is the key column.
    ''' </summary>
    Friend LanguageName As String = "Vietnamese"
    ''' <summary>
    ''' Maps Vietnamese source text to translated text, and is replaced as a whole on each load.
    ''' </summary>
    Friend LanguageData As New Hashtable
    ''' <summary>
    ''' Source strings seen by _Trans with no table entry, kept without duplicates until
    ''' NeedTrans_Save writes them.
    ''' </summary>
    Private _NeedTrans As New List(Of String)
    Friend Function LanguageData_Load() As Boolean
        Return _LanguageData_Load()
    End Function
    Private Function _LanguageData_Load() As Boolean
        Dim ret As Boolean
        Dim ado As MiraLio.MyADO, rows() As DataRow, row As DataRow
        Dim key As String
        ' Cleared before any early exit, so a skipped or failed load leaves an empty table, which
        ' callers treat as nothing to translate.
        LanguageData = New Hashtable
        If LanguageName = "Vietnamese" Then Return False
        If Not IO.File.Exists(PathData() & "Languages\Languages.mdb") Then
            Return False
        End If
        ado = New MiraLio.MyADO
        If ado.Connect(PathData() & "Languages\Languages.mdb", False) Then
            ' Closing brackets are stripped so the language name stays inside its bracketed column
            ' identifier.
            rows = ado.GetDataRows("SELECT Vietnamese, [" & LanguageName.Replace("]", "") & "] FROM Languages", True)
            If rows IsNot Nothing Then
                For i As Integer = 0 To rows.Length - 1
                    row = rows(i)
                    key = ToStr(row("Vietnamese"), "")
                    ' For duplicate Vietnamese keys the first row wins, since Hashtable.Add throws
                    ' on an existing key.
                    If Not LanguageData.ContainsKey(key) Then
                        LanguageData.Add(key, ToStr(row(LanguageName), ""))
                    End If
                    row = Nothing
                Next
            End If
            ado.Disconnect()
        End If
        If ado IsNot Nothing Then
            GC.SuppressFinalize(ado)
            ado = Nothing
        End If
        ret = (LanguageData.Count > 0)
        Return ret
    End Function
    Friend Function InitLanguage(ByRef obj As Object) As Integer
        Return _InitLanguage(obj)
    End Function
    Private Function _InitLanguage(ByRef obj As Object) As Integer
        Dim ret As Integer = 0
        If LanguageName = "Vietnamese" Then Return 0
        Try
            Dim have_control As Boolean = False
            Dim have_context As Boolean = False
            ' Loads lazily on each call while the table is empty; if it is still empty, nothing is
            ' translated.
            If LanguageData.Count = 0 Then _LanguageData_Load()
            If LanguageData.Count = 0 Then Return ret
            Select Case obj.GetType.Name
                ' Simple text controls are translated and returned from directly, so their
                ' children are not visited.
                Case "Label", "TextBox", "Button", "InvTab", "CheckBox", "RadioButton", "GroupBox"
                    Return _ControlTrans_TextObj(obj)
                ' Forms and tab pages continue after their own Text is translated, so their child
                ' controls are visited below.
                Case "Form1"
                    _ControlTrans_TextObj(obj)
                Case "TabPage"
                    _ControlTrans_TextObj(obj)
                Case "MenuStrip"
                    _ControlTrans_MenuStrip(obj)
                Case "ToolStrip"
                    _ControlTrans_ToolStrip(obj)
                Case "ContextMenuStrip"
                    _ControlTrans_ToolStrip(obj)
            End Select

            ' Property names are checked first, so late-bound access to Controls and
            ' ContextMenuStrip happens only on objects that have them.
            For Each pi As PropertyInfo In obj.GetType.GetProperties
                If pi.Name = "Controls" Then
                    have_control = True
                ElseIf pi.Name = "ContextMenuStrip" Then
                    have_context = True
                End If
            Next
            If have_control Then
                Dim obj_control As Object
                For Each obj_control In obj.Controls
                    _InitLanguage(obj_control)
                Next
            End If
            If have_context Then
                If obj.ContextMenuStrip IsNot Nothing Then
                    _ControlTrans_ToolStrip(obj.ContextMenuStrip)
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the walk below this object, is reported, and returns 0.
            mEEr.Report(ex, "_InitLanguage", "", Nothing)
            Return ret
        End Try
    End Function
    Friend Function Trans(ByVal txt As String) As String
        Return _Trans(txt)
    End Function
    Private Function _Trans(ByVal txt As String) As String
        ' Nothing becomes an empty string, and whitespace-only text is returned unchanged and not
        ' recorded.
        If txt Is Nothing Then Return ""
        If txt.Trim = "" Then Return txt
        If LanguageName = "Vietnamese" Then Return txt
        If LanguageData.Count = 0 Then Return txt
        ' Recorded before the lookup, so every missing key is queued even though the text is
        ' returned unchanged.
        NeedTrans_Add(txt)
        If Not LanguageData.ContainsKey(txt) Then Return txt
        Dim tran As String = LanguageData(txt)
        ' An empty translation cell, such as a row added by NeedTrans_Save and not yet filled in,
        ' falls back to the source text.
        If tran.Trim = "" Then Return txt
        Return tran
    End Function
    Private Function _ControlTrans_TextObj(ByRef obj As Object) As Boolean
        obj.Text = _Trans(obj.Text)
    End Function
    Private Function _ControlTrans_MenuStrip(ByRef obj As MenuStrip) As Boolean
        For Each td As ToolStripItem In obj.Items
            _ControlTrans_ToolStripMenuItem(td)
        Next
    End Function
    Private Function _ControlTrans_ToolStripMenuItem(ByRef obj As Object) As Boolean
        Select Case obj.GetType.Name
            Case "ToolStripSeparator"

            Case Else
                obj.Text = _Trans(obj.Text)
                ' Submenus are translated recursively through this same method.
                If TypeOf obj Is ToolStripDropDownItem AndAlso obj.HasDropDownItems Then
                    For Each obj1 As Object In obj.DropDownItems
                        _ControlTrans_ToolStripMenuItem(obj1)
                    Next
                End If
        End Select
    End Function
    Private Function _ControlTrans_ToolStrip(ByRef obj As ToolStrip) As Boolean
        For Each td As ToolStripItem In obj.Items
            _ControlTrans_ToolStripItem(td)
        Next
    End Function
    Private Function _ControlTrans_ToolStripItem(ByRef obj As Object) As Boolean
        Try
            ' Matches the exact runtime type name, so derived types fall to Case Else.
            Select Case obj.GetType.Name
                Case "ToolStripSeparator"

                Case "ToolStripComboBox"

                    ' Combo items are replaced in place by their translations, each converted to a
                    ' string first.
                    For i As Integer = 0 To obj.Items.Count - 1
                        obj.Items(i) = _Trans(CStr(obj.Items(i)))
                    Next

                Case "ToolStripSplitButton" 'Button
                    obj.Text = _Trans(obj.Text)

                    If obj.HasDropDownItems Then
                        For Each td As ToolStripItem In obj.DropDownItems
                            _ControlTrans_ToolStripItem(td)
                        Next
                    End If
                ' Other items have only their own Text translated, and any drop-down items they
                ' hold are not visited.
                Case Else
                    obj.Text = _Trans(obj.Text)
            End Select
        Catch ex As Exception
            ' A failure on one item is reported and swallowed, so the caller goes on to the next
            ' sibling.
            mEEr.Report(ex, "_ControlTrans_ToolStripItem", "", Nothing)
        End Try
    End Function

    Private Sub NeedTrans_Add(ByVal txt As String)
        ' Skips text that is already in the table or already queued.
        If LanguageData.ContainsKey(txt) Then Return
        If _NeedTrans.Contains(txt) Then Return
        _NeedTrans.Add(txt)
    End Sub
    Friend Sub NeedTrans_Save()
        If _NeedTrans.Count = 0 Then Return
        Dim ado As MiraLio.MyADO
        ado = New MiraLio.MyADO
        If ado.Connect(PathData() & "Languages\Languages.mdb", False) Then
            For Each txt As String In _NeedTrans
                ' Each queued text becomes a row with only the Vietnamese column filled, and
                ' single quotes are doubled for the SQL literal.
                ado.Execute("INSERT INTO Languages(Vietnamese) VALUES('" & txt.Replace("'", "''") & "')")
            Next
            ado.Disconnect()
        End If
        If ado IsNot Nothing Then
            GC.SuppressFinalize(ado)
            ado = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Parses the two characters at index 14 as an integer, subtracts 2 and returns that character
    ''' code, so "67" gives 65, "A". Input shorter than 16 characters throws.
    ''' </summary>
    Friend Function getp03(ByVal tempM1 As String) As String
        Return Chr(CInt(tempM1.Substring(14, 2)) - 2)
    End Function
#End Region
End Module
End Namespace
