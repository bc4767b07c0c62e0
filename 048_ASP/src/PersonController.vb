''' <summary>
''' Values of a person's addresses.
''' </summary>
Public Class PersonController
    ''' <summary>
    ''' Tip_adresa of an address: 1 is a place of detention (the penitentiary).
    ''' </summary>
    Public Enum TypeOfAdress
        Penitenciar = 1
    End Enum
End Class
