' When the control is data-bound, it reads the current institution and department ids from session
' and fills the court, address and section literals through a shared utility.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.UI

Partial Public Class ixridex_IxridexAdresaTribunal
    Inherits System.Web.UI.UserControl


    Protected Sub Page_DataBinding(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DataBinding
        ' A missing session entry converts to 0 rather than failing.
        Dim id_institutie_curenta As Integer = CInt(Session("id_institutie_curenta"))
        Dim id_departament As Integer = CInt(Session("id_departament"))

        With Me
            IxridexUtilities.GetDateInstantaDepartament(id_institutie_curenta, id_departament, .litTribunal.Text, .litAdresa.Text, .litSectie.Text)
        End With

    End Sub

End Class
