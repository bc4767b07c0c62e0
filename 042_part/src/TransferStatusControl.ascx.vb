' A user control that shows how a notification transfer is progressing for one record, which is
' chosen by ObjectID and NotificationType. StartTrackingOfNotificationStatus and each timer tick
' call ProvideFeedback. ProvideFeedback calls GetRecordStatus, which picks a reader for the
' notification type; the reader loads the record and copies its status, dates and sent flag into
' ViewState-backed properties. ProvideFeedback then rebuilds the status text, the date lines and
' the message visibility from those properties. While the status counts as in progress, the timer
' stays on and the send button is off, so the page keeps polling until the status settles.
Imports System.Web.UI.WebControls

Partial Class _controls_Executions_TransferStatusControl
    Inherits System.Web.UI.UserControl


#Region "  Default Page Values & Constant Values  "


    ''' <summary>
    ''' Runs on every load: it keeps the status image and label inline and sets the polling period
    ''' of the timer to 1.5 seconds.
    ''' </summary>
    Protected Overloads Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        uxImageSendStatus.Style.Add("display", "inline")
        uxLabelSendStatus.Style.Add("display", "inline")
        uxTimerSendStatus.Interval = 1500
    End Sub

    Public Event TranferButton_Click As EventHandler
    ''' <summary>
    ''' Passes the click on to the page through TranferButton_Click, with this control as the
    ''' sender, so the page decides what sending means.
    ''' </summary>
    Protected Sub uxSendBTN_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent TranferButton_Click(Me, e)
    End Sub


    ''' <summary>
    ''' Updates the GUI to reflect the status of the city control transfer.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateGuiTranferMessage()
        ' The status text always follows Status. The background colour is applied for every type
        ' except ExecutionNotification.
        uxLabelSendStatus.Text = NotificationStatusUtils.GetMessage(Status)
        If NotificationType <> NotificationTypes.ExecutionNotification Then
            ContainerForTranferStatus.Style.Add("background-color", NotificationStatusUtils.GetBGColor(Status))
        Else
            'GUI progress is handled diferently for the ExecutionNotification transfer
        End If
    End Sub


    ''' <summary>
    ''' NotificationType must be set beforehand. Otherwise its NotDefined default falls to the Case
    ''' Else in GetRecordStatus and throws.
    ''' </summary>
    Public Sub StartTrackingOfNotificationStatus(ByVal _objectID As Long)

        Me.ObjectID = _objectID

        ProvideFeedback()

    End Sub

    Protected Sub EndProgress()
        uxTimerSendStatus.Enabled = False
        uxImageSendStatus.Visible = False
    End Sub


    Protected Sub StartProgress()
        ' Enables the timer so the next tick calls ProvideFeedback again.
        If uxTimerSendStatus.Enabled = False Then uxTimerSendStatus.Enabled = True
        uxImageSendStatus.Visible = True
    End Sub


    Private Sub CheckMessagesVisibility()

        ' Hides a label whose text is empty or only whitespace, and shows it otherwise. This runs
        ' last in ProvideFeedback, so it has the final say over both labels.
        If String.IsNullOrEmpty(uxLabelSystemInfo.Text.Trim) Then
            uxLabelSystemInfo.Visible = False
        Else
            uxLabelSystemInfo.Visible = True
        End If


        If String.IsNullOrEmpty(uxLabelCustomMessage.Text.Trim) Then
            uxLabelCustomMessage.Visible = False
        Else
            uxLabelCustomMessage.Visible = True
        End If

    End Sub


    Private Sub ProvideFeedback()

        ' The read must come first, because every later step uses the Status, DateSent and
        ' DateConfirmationReceived values it stores.
        Call GetRecordStatus()
        Call UpdateGuiTranferMessage()

        ' DateSent is a plain DateTime, so Nothing here means DateTime.MinValue. A record with no
        ' send date gets no "initiated" line.
        If (Not DateSent = Nothing Or DateConfirmationReceived.HasValue) Then

            Dim msgSent As String = ""
            ' Dates are shown day first on a 24-hour clock. When both dates exist, the two lines
            ' are joined with a line break.
            If DateSent <> Nothing Then msgSent = Resources.GlobalResources.Date_Initiated & DateSent.ToString("dd/MM/yyyy HH:mm")

            If DateConfirmationReceived.HasValue Then
                msgSent &= IIf(msgSent.Length > 0, "<br/>", "")
                msgSent &= Resources.GlobalResources.Date_Confirmation & DateConfirmationReceived.Value.ToString("dd/MM/yyyy HH:mm")
            End If


            uxLabelSystemInfo.Text = msgSent
            uxLabelSystemInfo.Visible = True

        Else

            uxLabelSystemInfo.Text = ""


        End If


        ' ReadyToTransfer and Retrying keep polling on and block a second send. Any other status
        ' stops the timer and allows sending again.
        If IsOnProgressStatus(Me.Status) Then
            StartProgress()
            uxSendBTN.Enabled = False
        Else
            EndProgress()
            uxSendBTN.Enabled = True
        End If

        CheckMessagesVisibility()

    End Sub


#End Region


#Region "   Retrieve Previous Values   "

    ''' <summary>
    ''' Each reader first resets Status to 0. When the load fails it also clears DateSent and
    ''' HasBeenSent, so a missing record reads as status 0 and not sent. GetRecordStatus ignores the
    ''' returned value and uses only these side effects.
    ''' </summary>
    Private Function ReadValuesForSupervisionRequest() As NotificationStatus

        Me.Status = 0

        Dim m As New SupervisionRequest(Me.ObjectID)

        If m.Load Then

            Me.Status = m.s_NotificationStatus
            Me.DateSent = m.s_DateSended
            Me.HasBeenSent = True

            ' Shows the stored request message in the custom message label.
            _SetCustomMessage = m.Message

        Else

            Me.Status = 0
            Me.DateSent = Nothing
            Me.HasBeenSent = False
        End If

        Return Me.Status

    End Function


    Private Function ReadValuesForOutgoingAction() As NotificationStatus

        Me.Status = 0

        Dim m As New ExecutionAction

        If m.Load(Me.ObjectID) Then

            ' Missing values become defaults. A null send date becomes DateTime.MinValue, which
            ' ProvideFeedback treats as not sent.
            Me.Status = m.s_NotificationStatus.GetValueOrDefault()
            Me.DateSent = m.s_DateSent.GetValueOrDefault()
            Me.HasBeenSent = m.s_HasBeenSent

        Else

            Me.Status = 0
            Me.DateSent = Nothing
            Me.HasBeenSent = False
        End If

        Return Me.Status

    End Function


    Private Function ReadValuesForExecutionTransfer()

        Me.Status = 0

        Dim exec As New ExecutionTransferMgr()

        If exec.Load(Me.ObjectID) Then

            Me.Status = exec.s_NotificationStatus
            ' No send date is kept for this type, so only the custom message and the status text
            ' describe it.
            Me.DateSent = Nothing
            Me.HasBeenSent = True
            ' Wraps the message in a left-aligned div, and the label shows that markup.
            _SetCustomMessage = "<div style=""text-align:left"">" & exec.s_Message & "</div>"

        Else

            Me.Status = 0
            Me.DateSent = Nothing
            Me.HasBeenSent = False
        End If

        Return Me.Status

    End Function

    Private Function ReadValuesForWarrantTransfer()

        Me.Status = 0

        Dim exec As New ExecutionWarrantTrasnfer

        If exec.Load(Me.ObjectID) Then

            Me.Status = exec.s_NotificationStatus
            Me.DateSent = exec.s_Initiated_date
            ' This is the only reader that assigns DateConfirmationReceived.
            Me.DateConfirmationReceived = exec.v_ConfirmingTheReception_Received_Date
            Me.HasBeenSent = True

        Else

            Me.Status = 0
            Me.DateSent = Nothing
            Me.HasBeenSent = False
        End If

        Return Me.Status

    End Function

    Private Sub GetRecordStatus()

        ' Any NotificationType other than these four, including the NotDefined default, throws.
        Select Case (NotificationType)
            Case NotificationTypes.ActionRequest
                ReadValuesForOutgoingAction()
            Case NotificationTypes.SupervisionRequest
                ReadValuesForSupervisionRequest()
            Case NotificationTypes.ExecutionNotification
                ReadValuesForExecutionTransfer()
            Case NotificationTypes.WarrantTransfer
                ReadValuesForWarrantTransfer()
            Case Else
                Throw New ApplicationException("Unrecognized NotificationStatusType value in ExecutionNotificationStatus Object!!")
        End Select

    End Sub

#End Region


#Region " Time Event Handlers "

    ''' <summary>
    ''' Fires every 1.5 seconds while the timer is enabled. Each tick reloads the record and may
    ''' turn the timer off again.
    ''' </summary>
    Protected Sub uxTimerSendStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxTimerSendStatus.Tick
        ProvideFeedback()
    End Sub


#End Region


#Region " Class Functions "

    ''' <summary>
    ''' Reports true for Sent, ExecutionNotSent and WarrantError, and false for every other status.
    ''' </summary>
    Protected Function IsFinalStatus(ByVal status As NotificationStatus)
        If status = NotificationStatus.Sent Or _
            status = NotificationStatus.ExecutionNotSent Or _
            status = NotificationStatus.WarrantError Then

            Return True
        Else
            Return False
        End If

    End Function


    Protected Function IsOnProgressStatus(ByVal status As NotificationStatus)
        If status = NotificationStatus.ReadyToTransfer Or _
            status = NotificationStatus.Retrying Then

            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Clears all feedback, stops polling and re-enables the button. The ViewState-backed
    ''' properties are left as they are.
    ''' </summary>
    Public Sub ResetGuiTransferFeedback()

        uxLabelSendStatus.Text = ""
        uxImageSendStatus.Visible = False
        uxTimerSendStatus.Enabled = False
        uxLabelCustomMessage.Text = ""
        uxLabelSystemInfo.Text = ""
        uxSendBTN.Enabled = True

    End Sub

#End Region


#Region "   Control State   "

    Public Property NotificationType() As NotificationTypes
        Get
            ' A missing ViewState entry reads as an empty string, so an unset type reports
            ' NotDefined.
            If String.IsNullOrEmpty(ViewState("ExecutionNotificationStatusType")) Then
                Return NotificationTypes.NotDefined
            Else
                Return ViewState("ExecutionNotificationStatusType")
            End If
        End Get
        Set(ByVal Value As NotificationTypes)
            ViewState("ExecutionNotificationStatusType") = Value
        End Set
    End Property

    Public Property ObjectID() As Long
        Get
            ' Returns 0 when no record id has been stored.
            If String.IsNullOrEmpty(ViewState("SourceObjectRecordID")) Then
                Return 0
            Else
                Return ViewState("SourceObjectRecordID")
            End If
        End Get
        Set(ByVal Value As Long)
            ViewState("SourceObjectRecordID") = Value
        End Set
    End Property


    Public Property Status() As NotificationStatus
        Get
            ' Returns 0 when no status has been stored. The setter is protected, so only this
            ' control or a derived one writes Status.
            If IsNothing(ViewState("Status")) Then
                Return 0
            Else
                Return ViewState("Status")
            End If
        End Get
        Protected Set(ByVal Value As NotificationStatus)
            ViewState("Status") = Value
        End Set
    End Property

    Public Property DateSent() As DateTime
        Get
            If IsNothing(ViewState("DateSent")) Then
                ' Returns DateTime.MinValue when no date has been stored, which ProvideFeedback
                ' treats as not sent.
                Return Nothing
            Else
                Return ViewState("DateSent")
            End If
        End Get
        Protected Set(ByVal Value As DateTime)
            ViewState("DateSent") = Value
        End Set
    End Property

    Public Property DateConfirmationReceived() As DateTime?
        Get
            If IsNothing(ViewState("DateConfirmationReceived")) Then
                Return Nothing
            Else
                Return ViewState("DateConfirmationReceived")
            End If
        End Get
        Protected Set(ByVal Value As DateTime?)
            ViewState("DateConfirmationReceived") = Value
        End Set
    End Property

    Public Property HasBeenSent() As Boolean
        Get
            If IsNothing(ViewState("HasBeenSent")) Then
                Return False
            Else
                Return ViewState("HasBeenSent")
            End If
        End Get
        Protected Set(ByVal Value As Boolean)
            ViewState("HasBeenSent") = Value
        End Set
    End Property

    Public Property _ButtonText() As String
        Get
            Return uxSendBTN.Text
        End Get
        Set(ByVal Value As String)
            ' A Nothing value leaves the current button text unchanged.
            If Not IsNothing(Value) And uxSendBTN IsNot Nothing Then
                uxSendBTN.Text = Value
            End If
        End Set
    End Property

    Public Property _ButtonWidth() As Unit
        Get
            Return uxSendBTN.Width
        End Get
        Set(ByVal Value As Unit)
            uxSendBTN.Width = Value
        End Set
    End Property

    Public Property _SetCustomMessage() As String
        Get
            Return uxLabelCustomMessage.Text
        End Get
        Set(ByVal Value As String)
            ' Keeps the label's visibility in step with its text, so an empty message also hides
            ' the label.
            If String.IsNullOrEmpty(Value) Then
                uxLabelCustomMessage.Text = ""
                uxLabelCustomMessage.Visible = False
            Else
                uxLabelCustomMessage.Text = Value
                uxLabelCustomMessage.Visible = True
            End If
        End Set
    End Property


    Public Property _SetErrorMessage() As String
        Get
            Return uxErrorPlaceHolder.Text
        End Get
        Set(ByVal Value As String)
            ' Works like _SetCustomMessage: an empty or null value clears the error text and hides
            ' the placeholder.
            If String.IsNullOrEmpty(Value) Then
                uxErrorPlaceHolder.Text = ""
                uxErrorPlaceHolder.Visible = False
            Else
                uxErrorPlaceHolder.Text = Value
                uxErrorPlaceHolder.Visible = True
            End If
        End Set
    End Property


#End Region


End Class
