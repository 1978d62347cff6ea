' Written for the build: the designer editor that SoltaVex.DesignForm names in its Editor attribute.
Public Class myFormPropertyEditor
    Inherits System.Drawing.Design.UITypeEditor
End Class
