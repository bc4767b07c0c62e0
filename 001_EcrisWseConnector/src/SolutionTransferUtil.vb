Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic

''' <summary>
''' Keeps the file and document ids; ReadStateAndSendSolutions passes them to a new
''' SolutionTransferObj each call.
''' </summary>
Public Class SolutionTransferUtil
    Protected IsDocumentClosedBeforeUpdate As Boolean = False
    Protected IsDocumentClosedAfterUpdate As Boolean = False
    Public id_dosar As Long
    Public id_document As Long

    Public Sub New(ByVal dosar_id As Long, ByVal document_id As Long)
        id_dosar = dosar_id
        id_document = document_id
    End Sub

    Public Sub ReadStateAndSendSolutions()


        Dim sto As New SolutionTransferObj(id_dosar, id_document)
        ' The notifications are sent synchronously; exceptions reach the caller.
        sto.SendNotifications()

        Return

    End Sub

End Class
