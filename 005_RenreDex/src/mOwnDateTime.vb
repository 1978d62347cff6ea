' Written for the build (the first commit names DateTime.mOwnDateTime and declares it nowhere): what Form1's
' real-time timer asks of it, in its plainest working form. It sits in the base library's date namespace, where
' Form1 looks for it.
Namespace Global.BrameNix.DateTime
    Friend Module mOwnDateTime
        ''' <summary>True when a newer version is known (mUpdate leaves PathApp\Update\notifyUpdate.txt when the user puts it off).</summary>
        Friend Function HasNewUpdate() As Boolean
            Return System.IO.File.Exists(BrameNix.ZentaLio.PathApp & "Update\notifyUpdate.txt")
        End Function
    End Module
End Namespace
