' Creates and searches executions. The load handler sets the page and browser titles. Each button
' acts only when security_user_is_authorised is true and actiune holds its matching value. The add
' button shows success or failure depending on what validateGui returns, and validateGui records
' its errors through eroare_nr and WriteErrorMessage.
Partial Public Class Execution_Template
    Inherits PageBase

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        SetPageTitle("Create/Search executions")
        SetBrowserTitle("Create/Search executions")
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        If security_user_is_authorised Then
            ' With any other actiune value the click does nothing.
            If (actiune = "cauta") Then
                WriteInfoMessage("cauta succeded!!")
            End If
        End If
    End Sub

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        If security_user_is_authorised Then
            If (actiune = "adauga") Then
                If (validateGui() = True) Then
                    'ok
                    WriteInfoMessage("adauga succeded!!")
                Else
                    'nok
                    WriteErrorMessage("adauga failed!!")
                End If
            End If
        End If
    End Sub

    Protected Function validateGui() As Boolean
        ' The flag starts true, and each check that fails sets it false and writes its own
        ' message.
        Dim BValid As Boolean = True
        ' validare de tipul: ""
        eroare_nr = 1
        WriteErrorMessage("Control mycontrol is empty. You must select a value.")
        BValid = False
        ' validare de tipul: "" || ""
        eroare_nr = 1
        WriteErrorMessage("Control mycontrol is empty. You must select a value.")
        BValid = False
        'end validations
        Return BValid
    End Function

End Class
