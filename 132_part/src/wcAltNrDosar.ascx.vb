' Shows a dossier's national number and lets the user switch to another dossier by typing a
' different one. On first load it fills the textbox and a hidden field from the dossier whose id
' is in the query string, provided the user created it or it is visible. A search compares the
' textbox with that hidden field and reloads the same page for the found dossier.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Partial Public Class _controls_wcAltNrDosar
    Inherits System.Web.UI.UserControl

#Region "Properties"
    Public ReadOnly Property NumarNational() As String
        Get
            ' After a failed search this holds the restored previous number, not what the user
            ' typed.
            Return tbxAltNrDosar.Text
        End Get
    End Property
#End Region


#Region "Page events"
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Try
                If Not IsNothing(Request.QueryString("id_dosar")) Then
                    Dim dc As New DossierController
                    Dim dos As Dossier = dc.GetDosarByDosarIDDepartmentID(CLng(Request.QueryString("id_dosar")), Convert.ToInt32(Session("id_departament")))

                    If Not IsNothing(dos) Then
                        If ((CStr(dos.Creator) = Session("id_user").ToString() Or dos.DossierIsVisible) = True) Then
                            If tbxAltNrDosar.Text <> dos.Numar_national Then
                                tbxAltNrDosar.Text = dos.Numar_national
                                ' Remembered so a later search can tell whether the number was
                                ' changed.
                                hfPreviousNrDosar.Value = dos.Numar_national
                            End If
                        Else
                            lblNrDosarError.Text = "Dosar confidential"
                        End If
                    End If
                End If
            Catch ex As Exception
                System.Diagnostics.Trace.TraceError(ex.ToString())
                ' Also reached when id_dosar is not a valid number.
                lblNrDosarError.Text = "Eroare la incarcarea dosarului"
            End Try
        End If
    End Sub

    Protected Sub btnSearchNrDosar_Click(sender As Object, e As EventArgs) Handles btnSearchNrDosar.Click
        ' An unchanged number triggers no lookup.
        If hfPreviousNrDosar.Value <> tbxAltNrDosar.Text Then ' se cauta un nou dosar
            Dim dc As New DossierController
            Dim dos As Dossier = dc.GetDossierObjectByNumarNational(NumarNational)

            ' Reset first: a successful redirect ends the response, so these values are only shown
            ' on failure.
            tbxAltNrDosar.Text = hfPreviousNrDosar.Value
            lblNrDosarError.Text = "Dosar inexistent"

            ' A dossier from another department is reported as nonexistent.
            If Not IsNothing(dos) AndAlso dos.Id_departament = Convert.ToInt32(Session("id_departament")) Then
                If ((CStr(dos.Creator) = Session("id_user").ToString() Or dos.DossierIsVisible) = True) Then
                    Response.Redirect(Me.Request.FilePath & "?id_dosar=" & CStr(dos.Id_dosar))
                Else
                    lblNrDosarError.Text = "Dosar confidential"
                End If
            Else
                Return
            End If
        End If
    End Sub
#End Region


End Class
