' Summarizes the transfers of one execution into a single status and an HTML block with one
' colored entry per transfer. Load must be called first. It fills the two protected fields that
' s_NotificationStatus and s_Message then read. If a later Load finds no transfers, it resets the
' status to None but leaves the earlier message in place.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Net.Mail

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities


Public Class ExecutionTransferMgr
    Public Sub New()
    End Sub

    Protected _s_notififactionStatus As NotificationStatus
    Protected _s_Message As String
    ''' <summary>
    ''' Returns False when the execution has no transfers, and True once a status and message are
    ''' built.
    ''' </summary>
    Public Function Load(ByVal execution_id As Long) As Boolean

        Dim colList As List(Of ExecutionTransfer) = ExecutionTransfer.GetTransfersFromExecutionID(execution_id)
        If colList.Count = 0 Then
            _s_notififactionStatus = NotificationStatus.None
            Return False
        End If

        ' Determinam statusul transferului si compunem mesajul
        Dim s_transfering As NotificationStatus = NotificationStatus.None
        Dim s_failedToTransfer As Boolean = False
        Dim s_ConfirmedAndProcessed As Boolean = False

        ' The loop only raises flags. Which flag wins is decided after the loop, so the order of
        ' transfers in the list does not matter.
        For Each s As ExecutionTransfer In colList
            ' compunem statusul
            If s.s_NotificationStatus = NotificationStatus.Transfering Then
                s_transfering = NotificationStatus.Transfering
            ElseIf s.s_NotificationStatus = NotificationStatus.Transfered Then
                ' Transfering is never lowered to Transfered. For example, [Transfering,
                ' Transfered] in either order yields Transfering.
                If s_transfering <> NotificationStatus.Transfering Then
                    s_transfering = NotificationStatus.Transfered
                End If
            End If
            ' Pt  NotificationStatus.FailedToTransfer as NotificationStatus.ConfirmedButNOTProcessed avem nevoie doar de un pt confirmationBoxView
            If s.s_NotificationStatus = NotificationStatus.FailedToTransfer OrElse s.s_NotificationStatus = NotificationStatus.ConfirmedButNOTProcessed Then
                s_failedToTransfer = True
            End If

            ' compunem NotificationStatus.ConfirmedAndProcessed
            If s.s_NotificationStatus = NotificationStatus.ConfirmedAndProcessed Then
                s_ConfirmedAndProcessed = True
            End If
        Next

        ' Priority is Transfering, then Transfered, then failed, then ConfirmedAndProcessed.
        ' [Transfered, FailedToTransfer] gives Transfered. When no flag is set, the field keeps
        ' its previous value.
        If s_transfering <> NotificationStatus.None Then
            _s_notififactionStatus = s_transfering
        ElseIf s_failedToTransfer = True Then
            _s_notififactionStatus = NotificationStatus.FailedToTransfer
        ElseIf s_ConfirmedAndProcessed = True Then
            _s_notififactionStatus = NotificationStatus.ConfirmedAndProcessed
        End If

        'compun mesajul
        _s_Message = String.Empty
        _s_Message += "<div style=""font-size:9px""> "
        For Each s As ExecutionTransfer In colList
            ' Each transfer gets its own div, colored by that transfer's status rather than by the
            ' overall status.
            _s_Message += "<div style=""background-color:" + NotificationStatusUtils.GetBGColor(s.s_NotificationStatus) + """ >"
            _s_Message += s.GetMessage()
            _s_Message += "<br />"
            _s_Message += "</div> "
        Next
        _s_Message += "</div> "

        Return True
    End Function

    Public ReadOnly Property s_NotificationStatus() As NotificationStatus
        Get
            Return _s_notififactionStatus
        End Get
    End Property

    Public ReadOnly Property s_Message() As String
        Get
            Return _s_Message
        End Get
    End Property
End Class
