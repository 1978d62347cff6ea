''' <summary>
''' Turns a numeric printer state code into display text. The enum gives the codes 1 through 18 to
''' named states, and the lookup function matches a byte against those members and returns a fixed
''' string, with one fallback for any code outside that range.
''' </summary>
Public Module prEnums

    ''' <summary>
    ''' Members are numbered 1 to 18 with no gaps, and the lookup relies on these exact values, so
    ''' renumbering a member changes which code maps to which text.
    ''' </summary>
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
    ''' The parameter is a Byte, so only 0 to 255 can reach this lookup.
    ''' </summary>
    Public Function GetPrinterStatus(ByVal PrinterStatusNum As Byte) As String
        ' The byte is compared with each member's underlying integer value; the result is set by
        ' assigning to the function name, and the function returns once the Select ends.
        Select Case PrinterStatusNum
            Case prEnums.PrinterStatus.Other
                GetPrinterStatus = "Other"
            Case prEnums.PrinterStatus.Unknown
                GetPrinterStatus = "Unknown"
            ' For example, a code of 3 matches Idle here and returns "Idle".
            Case prEnums.PrinterStatus.Idle
                GetPrinterStatus = "Idle"
            Case prEnums.PrinterStatus.Printing
                GetPrinterStatus = "Printing"
            Case prEnums.PrinterStatus.WarmingUp
                GetPrinterStatus = "WarmingUp"
            Case prEnums.PrinterStatus.StoppedPrinting
                GetPrinterStatus = "StoppedPrinting"
            Case prEnums.PrinterStatus.Offline
                GetPrinterStatus = "Offline"
            Case prEnums.PrinterStatus.Paused
                GetPrinterStatus = "Paused"
            ' The member is ErrorPr, but the text returned is "Error".
            Case prEnums.PrinterStatus.ErrorPr
                GetPrinterStatus = "Error"
            Case prEnums.PrinterStatus.Busy
                GetPrinterStatus = "Busy"
            Case prEnums.PrinterStatus.NotAvailable
                GetPrinterStatus = "NotAvailable"
            Case prEnums.PrinterStatus.Waiting
                GetPrinterStatus = "Waiting"
            Case prEnums.PrinterStatus.Processing
                GetPrinterStatus = "Processing"
            Case prEnums.PrinterStatus.Initialization
                GetPrinterStatus = "Initialization"
            Case prEnums.PrinterStatus.PowerSave
                GetPrinterStatus = "PowerSave"
            Case prEnums.PrinterStatus.PendingDeletion
                GetPrinterStatus = "PendingDeletion"
            Case prEnums.PrinterStatus.IOActive
                GetPrinterStatus = "IOActive"
            ' Code 18 is the highest named case; adding a new state needs both a new enum member
            ' and a matching case here.
            Case prEnums.PrinterStatus.ManualFeed
                GetPrinterStatus = "ManualFeed"

            ' Codes 0 and 19 to 255 fall here and give the same "Unknown" text as code 2, so
            ' callers cannot tell them apart.
            Case Else
                GetPrinterStatus = "Unknown"

        End Select

    End Function
End Module
