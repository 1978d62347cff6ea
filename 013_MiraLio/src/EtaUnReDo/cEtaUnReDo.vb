' Written for the build from its callers (the grids and sheets of 005): the undo/redo history of a sheet.
' A step is a cEtaUnReDoItem holding the data before the change; Store adds the data after it and puts
' the step on the undo stack, which empties the redo stack.
Namespace EtaUnReDo
    Public Enum enuType
        DataTable
        CellChanged
        RangeChanged
        DiscreteColumnsRangeChanged
        Sheet
        RowInsert
        RowRemove
        ColumnInsert
        ColumnRemove
    End Enum

    Public Class cEtaUnReDoItem
        Public Name As String
        ''' <summary>What the step holds; the callers restore "DataTable" steps.</summary>
        Public Type As String
        Public Description As String
        Public Key As String
        Public DataBefore As Object
        Public DataAfter As Object
        Public Tag As Object
        Public Sub New(ByVal Name As String, ByVal Type As String, Optional ByVal Description As String = "", Optional ByVal Key As String = "",
                       Optional ByVal DataBefore As Object = Nothing, Optional ByVal DataAfter As Object = Nothing, Optional ByVal Tag As Object = Nothing)
            Me.Name = Name
            Me.Type = Type
            Me.Description = Description
            Me.Key = Key
            Me.DataBefore = DataBefore
            Me.DataAfter = DataAfter
            Me.Tag = Tag
        End Sub
        Public Sub New(ByVal Name As String, ByVal Type As enuType, Optional ByVal Description As String = "", Optional ByVal Key As String = "",
                       Optional ByVal DataBefore As Object = Nothing, Optional ByVal DataAfter As Object = Nothing, Optional ByVal Tag As Object = Nothing)
            Me.New(Name, Type.ToString, Description, Key, DataBefore, DataAfter, Tag)
        End Sub
    End Class

    Public Class cEtaUnReDo
        Private _Undos As New Stack(Of cEtaUnReDoItem)
        Private _Redos As New Stack(Of cEtaUnReDoItem)

        Public Sub Store(ByVal Item As cEtaUnReDoItem, ByVal DataAfter As Object)
            If Item Is Nothing Then Exit Sub
            Item.DataAfter = DataAfter
            _Undos.Push(Item)
            _Redos.Clear()
        End Sub
        ''' <summary>The step to take back (its DataBefore is restored), or Nothing when there is none.</summary>
        Public Function Undo() As cEtaUnReDoItem
            If _Undos.Count = 0 Then Return Nothing
            Dim Item As cEtaUnReDoItem = _Undos.Pop()
            _Redos.Push(Item)
            Return Item
        End Function
        ''' <summary>The step to do again (its DataAfter is restored), or Nothing when there is none.</summary>
        Public Function Redo() As cEtaUnReDoItem
            If _Redos.Count = 0 Then Return Nothing
            Dim Item As cEtaUnReDoItem = _Redos.Pop()
            _Undos.Push(Item)
            Return Item
        End Function
        Public ReadOnly Property CanUndo() As Boolean
            Get
                Return _Undos.Count > 0
            End Get
        End Property
        Public ReadOnly Property CanRedo() As Boolean
            Get
                Return _Redos.Count > 0
            End Get
        End Property
        Public Sub Clear(ByVal ClearUndo As Boolean, ByVal ClearRedo As Boolean)
            If ClearUndo Then _Undos.Clear()
            If ClearRedo Then _Redos.Clear()
        End Sub
    End Class
End Namespace
