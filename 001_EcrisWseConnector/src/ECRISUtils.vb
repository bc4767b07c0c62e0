''' <summary>
''' Values the executions module reads from the database.
''' </summary>
Public Class ECRISUtils
    Public Class ExecutionsObjects
        ''' <summary>
        ''' tip_adresa of a person's address.
        ''' </summary>
        Public Enum PersonAddressType
            PostalAddress = 0
            Penitenciar = 1
            UnknownAddress = 2
        End Enum
    End Class
End Class
