' Written for the build: the names that mThongTinPB and mReport pass to PAEnde.GS. Their hidden values did not
' ship with the code; they stay empty, like the strings of the GS("") calls.
Namespace Paende

Friend Module PAEndeNames
    Friend Const RepTo1 As String = ""
    Friend Const RepTo2 As String = ""
    Friend Const RepTo3 As String = ""
    Friend Const RepTo4 As String = ""
End Module

Friend Module Aa
    Friend Const VB As String = ""
    Friend Const NB As String = ""
    Friend Const Pro As String = ""
    Friend Const Demo As String = ""
End Module

End Namespace
