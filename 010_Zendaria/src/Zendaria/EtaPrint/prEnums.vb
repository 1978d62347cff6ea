' Maps a numeric printer status code to display text through the PrinterStatus enum, whose members
' run from 1 to 18. GetPrinterStatus compares the Byte input with each member value, so the text
' follows the numbers assigned in the enum and not the order of the Case lines.
Namespace Zendaria.EtaPrint
Public Module prEnums
    Public Enum PrinterStatus
        Other = 1
        Unknown = 2
        Idle = 3
        Printing = 4
        WarmingUp = 5
        StoppedPrinting = 6
        Offline = 7
        Paused = 8
        ErrorPr = 9
        Busy = 10
        NotAvailable = 11
        Waiting = 12
        Processing = 13
        Initialization = 14
        PowerSave = 15
        PendingDeletion = 16
        IOActive = 17
        ManualFeed = 18
    End Enum
    ''' <summary>
    ''' Any value outside 1 to 18, such as 0 or 200, falls to Case Else and gives Unknown, the same
    ''' text as code 2, so callers cannot tell those two apart from the result.
    ''' </summary>
    Public Function GetPrinterStatus(ByVal PrinterStatusNum As Byte) As String
        Select Case PrinterStatusNum
            Case PrinterStatus.Other : GetPrinterStatus = "Other"
            Case PrinterStatus.Unknown : GetPrinterStatus = "Unknown"
            Case PrinterStatus.Idle : GetPrinterStatus = "Idle"
            Case PrinterStatus.Printing : GetPrinterStatus = "Printing"
            Case PrinterStatus.WarmingUp : GetPrinterStatus = "WarmingUp"
            Case PrinterStatus.StoppedPrinting : GetPrinterStatus = "StoppedPrinting"
            Case PrinterStatus.Offline : GetPrinterStatus = "Offline"
            Case PrinterStatus.Paused : GetPrinterStatus = "Paused"
            ' ErrorPr is returned as the text Error, the one case whose text differs from its
            ' member name.
            Case PrinterStatus.ErrorPr : GetPrinterStatus = "Error"
            Case PrinterStatus.Busy : GetPrinterStatus = "Busy"
            Case PrinterStatus.NotAvailable : GetPrinterStatus = "NotAvailable"
            Case PrinterStatus.Waiting : GetPrinterStatus = "Waiting"
            Case PrinterStatus.Processing : GetPrinterStatus = "Processing"
            Case PrinterStatus.Initialization : GetPrinterStatus = "Initialization"
            Case PrinterStatus.PowerSave : GetPrinterStatus = "PowerSave"
            Case PrinterStatus.PendingDeletion : GetPrinterStatus = "PendingDeletion"
            Case PrinterStatus.IOActive : GetPrinterStatus = "IOActive"
            Case PrinterStatus.ManualFeed : GetPrinterStatus = "ManualFeed"
            Case Else : GetPrinterStatus = "Unknown"
        End Select
    End Function
End Module
End Namespace
