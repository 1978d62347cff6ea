' Written for the build: the members of GridTHCPTB that its callers use and the first commit lacks: its page
' (MyParent, uTHCPTB, whose print switches cGiaiDoan saves) and its table (Data).
Partial Public Class GridTHCPTB

    Friend Property MyParent() As uTHCPTB

    Friend ReadOnly Property Data() As DataTable
        Get
            Return _Data
        End Get
    End Property
End Class
