' Written for the build (the first commit has no GridChietTinhQT): the settlement editor's unit price breakdown page
' (UDuThau1.GridChietTinh1 of FrmQuyetToan): the item editor's page GridChietTinh (the breakdown table in use,
' BangChietTinh), whose table cGiaiDoan saves with the phase.
Public Class GridChietTinhQT
    Inherits GridChietTinh
End Class
