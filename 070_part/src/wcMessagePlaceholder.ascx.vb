''' <summary>
''' Collects status messages in one div on the page. The error, warning and success setters each add
''' their text plus a line break, and each recolors the whole div. The color of the last setter
''' called therefore applies to every message already shown. ClearMessage resets both text and
''' color, and IsErrorMessage reads back the red style that only the error setter writes.
''' </summary>
Public Class _controls_wcMessagePlaceholder
    Inherits System.Web.UI.UserControl

    Protected WithEvents divSystemMessages As System.Web.UI.HtmlControls.HtmlGenericControl

    WriteOnly Property ErrorMessage() As Object
        Set(ByVal value As Object)
            divSystemMessages.Attributes("Style") = "color:Red;"
            ' Appends rather than replaces, so repeated sets stack messages one per line.
            divSystemMessages.InnerHtml += value + "<br />"
        End Set
    End Property

    ReadOnly Property IsErrorMessage() As Object
        Get
            ' Detects an error by the style text, so it is True only while the most recent setter
            ' was ErrorMessage.
            Return divSystemMessages.Attributes("Style").Contains("color:Red")
        End Get
    End Property

    WriteOnly Property WarningMessage() As Object
        Set(ByVal value As Object)
            divSystemMessages.Attributes("Style") = "color:Chocolate;"
            divSystemMessages.InnerHtml += value + "<br />"
        End Set
    End Property

    WriteOnly Property SuccesfulMessage() As Object
        Set(ByVal value As Object)
            divSystemMessages.Attributes("Style") = "color:Green;"
            divSystemMessages.InnerHtml += value + "<br />"
        End Set
    End Property

    ReadOnly Property MessageText() As String
        Get
            Return divSystemMessages.InnerText
        End Get
    End Property

    Sub ClearMessage()
        divSystemMessages.InnerHtml = String.Empty
        ' Setting the style to an empty string makes IsErrorMessage return False until another
        ' message is set.
        divSystemMessages.Attributes("Style") = ""
    End Sub

    WriteOnly Property ErrorLabel() As System.Web.UI.WebControls.Label
        Set(ByVal value As System.Web.UI.WebControls.Label)
            ' Only styles the given label; the label is not kept by this control.
            value.Attributes("Style") = "color:Red"
            value.Font.Bold = True
        End Set
    End Property

End Class
