Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ExecutionsTest
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState




    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Messages are appended, so the literal is emptied on every load; control event handlers
        ' run after load, so what they write is kept.
        UserMessagesPlaceHolder.Text = ""

        ' libSecurity_load actually perform the security checks and setup several variables for us to use.
        ' It also handles the redirect to main page or to the login page in case of invalid credentials
        ' and returns here only if they are OK
        libSecurity_load()

        ' ########################################################
        ' From this point you can add your custom page load code.
        ' ########################################################


    End Sub


    Protected Sub dd_Click(sender As Object, e As EventArgs) Handles dd.Click
        ' Each handler checks authorisation itself before acting on the request.
        If security_user_is_authorised Then
            If actiune = "adauga" Then


                _WriteErrorMessage("Invalid value provided.")

            End If


        End If

    End Sub

    Protected Sub DropDownList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList1.SelectedIndexChanged
        If security_user_is_authorised Then
            If actiune = "sterge" Then

            End If
        End If
    End Sub

    Protected Sub sssss_SelectedIndexChanged(sender As Object, e As EventArgs) Handles sssss.SelectedIndexChanged
        If security_user_is_authorised Then
            If actiune = "adauga" Then


                _WriteInfoMessage("Saved Succesfull.")

            End If

        End If
    End Sub


    ' ========================================================================================================================================
    ' Internet messages display subroutines. Use them to take the application messages and display them to the user. 
    ' ========================================================================================================================================
    Public Sub _WriteErrorMessage(ByVal message As String)
        _WriteMessage("mesajEroare", message)
    End Sub
    Public Sub _WriteInfoMessage(ByVal message As String)
        _WriteMessage("mesajInformare", message)
    End Sub
    Public Sub _WriteAttentionMessage(ByVal message As String)
        _WriteMessage("mesajAvertizare", message)
    End Sub
    Private Sub _WriteMessage(ByVal className As String, ByVal message As String)
        ' Only the message is HTML-encoded. The class name goes in raw and unquoted, so it must be
        ' a single word with no spaces or markup, as the three constants above are.
        UserMessagesPlaceHolder.Text &= String.Format("<div class={0}>{1}</div>", className, Server.HtmlEncode(message))
    End Sub
End Class
