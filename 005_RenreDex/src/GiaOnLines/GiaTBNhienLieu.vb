' Written for the build (the first commit has no GiaTBNhienLieu): the fuel prices (petrol, diesel, electricity)
' that a fuel price dialog (frmEtaGiaNL) hands to the machine price sheets.
Namespace Zendaria.GiaOnLines
    Public Class GiaTBNhienLieu
        Public Property GiaXang As Double
        Public Property GiaDau As Double
        Public Property GiaDien As Double
    End Class
End Namespace
