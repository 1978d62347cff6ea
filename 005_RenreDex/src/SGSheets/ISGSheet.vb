' Defines a sheet contract built on a SpreadsheetGear WorkbookView: set up through a host, filled
' by FillData from a string, and turned into a string by ToStrX.
Imports SpreadsheetGear
Imports MiraLio
Imports MiraLio.ZendariaData

Namespace SGSheets

    Public Interface ISGSheet

        ''' <summary>
        ''' One event with an EventName string serves many kinds of notification.
        ''' </summary>
        Event CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object)

        Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost)
        Property WBV() As SpreadsheetGear.Windows.Forms.WorkbookView
        Property Infos() As MiraLio.EtaData.StringHash
        Function FillData(ByVal oldDataStr As String) As Boolean
        Function ToStrX() As String

    End Interface
End Namespace
