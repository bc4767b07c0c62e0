' A user control that shows progress while a notification is being sent. StartProgress turns on a
' timer and a progress image, and EndProgress turns both off. The send button's click is passed on
' to the page as the TranferButton_Click event. The current status is kept in view state so it
' survives postbacks. Helper functions sort statuses into final and in-progress groups.
Partial Public Class ixridex_CommunicationStatusControl
    Inherits System.Web.UI.UserControl

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The interval is in milliseconds, so the timer ticks every 1.5 seconds; it is set again
        ' on every load.
        uxTimerSendStatus.Interval = 1500
    End Sub

    Public Event TranferButton_Click As EventHandler
    Protected Sub uxSendBTN_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Passes Me as the sender, so handlers receive this control rather than the inner button.
        RaiseEvent TranferButton_Click(Me, e)
    End Sub

    Protected Sub EndProgress()
        uxTimerSendStatus.Enabled = False
        uxImageSendStatus.Visible = False
    End Sub

    Protected Sub StartProgress()
        If uxTimerSendStatus.Enabled = False Then
            uxTimerSendStatus.Enabled = True
        End If
        uxImageSendStatus.Visible = True
    End Sub

    Private Sub ProvideFeedback()
    End Sub

    Protected Sub uxTimerSendStatus_Tick(sender As Object, e As System.EventArgs) Handles uxTimerSendStatus.Tick
        ProvideFeedback()
    End Sub


    Protected Function IsFinalStatus(ByVal status As NotificationStatus)
        ' Broadcasted, Completed and Refused count as final; Sent, for example, returns False here
        ' and True from IsOnProgressStatus.
        If (status = NotificationStatus.Broadcasted Or status = NotificationStatus.Completed Or status = NotificationStatus.Refused) Then
            Return True
        End If
        Return False
    End Function

    Protected Function IsOnProgressStatus(ByVal status As NotificationStatus)
        If (status = NotificationStatus.SendRequested Or status = NotificationStatus.Sent) Then
            Return True
        End If
        Return False
    End Function

    Public Property Status As NotificationStatus
        Get
            ' View state has no entry until the setter first runs, so a new control reports
            ' Unknown.
            If IsNothing(ViewState("Status")) Then
                Return NotificationStatus.Unknown
            End If
            ' The stored enum is read back as an integer and implicitly converted to
            ' NotificationStatus.
            Return CInt(ViewState("Status"))
        End Get

        Protected Set(value As NotificationStatus)
            ViewState("Status") = value
        End Set
    End Property

End Class
