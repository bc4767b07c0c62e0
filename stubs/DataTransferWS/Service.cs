// Stand-in for the court's data-transfer web service (ECRISDataTransferWebService/DataTransferWS.asmx),
// which can't be had. It is the door of a court of this installation to the other institutions:
//   CallRemoteFunction     a package of another institution for this court, encrypted with the key
//                          of the network (WebCrypto_GetKey): noted in the input log, handed to the
//                          incoming handler of 001 its DataIdentity names, and answered with what
//                          the handler returns (the answer of a synchronous call) or a message,
//                          packed with the same key;
//   NotifyTransferStatus   what became of a package this court sent (1 delivered, 3 failed), handed
//                          to the handler that notes it where the package came from.
// It runs in the site, so the handlers have the site's configuration and request.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Web.Services;
using System.Web.Services.Protocols;
using DataTransferUtilities;
using EcrisWseConnector;

namespace DataTransferWebService
{
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(Name = "ServiceSoap", Namespace = "http://tempuri.org/")]
    public class Service : WebService
    {
        delegate DataSet Handler(clBodyData body, clMetaData meta);
        delegate void StatusHandler(clBodyData body, clMetaData meta, int status);

        static DataSet Ds(Action<DataSet> receive, clBodyData body) { receive(body.UnpackedDataSet); return null; }

        // The incoming handlers, by the DataIdentity of the package.
        static readonly Dictionary<string, Handler> handlers = new Dictionary<string, Handler>
        {
            { NotificationTypeLiterals.ExecutionTransfer, (b, m) => Ds(ds => ExecutionTransfer.ReceiveExecution(ds), b) },
            { NotificationTypeLiterals.ExecutionTransferConfirmation, (b, m) => Ds(ds => ExecutionTransfer.ReceiveExecutionConfirmation(ds), b) },
            { NotificationTypeLiterals.ActionNotification, (b, m) => { ExecutionAction.AcceptIncomingAction(b, m); return null; } },
            { NotificationTypeLiterals.ActionNotificationConfirmation, (b, m) => { ExecutionAction.ReceiveActionConfirmation(b, m); return null; } },
            { NotificationTypeLiterals.SolutionAutoNotification, (b, m) => Ds(SolutionTransferObj.ReceiveNotification, b) },
            { "Court->Court:GetCreatedDossiersNumber", RemoteBusinessActions.GetCreatedDossiersNumber },
            { "Court->Court:GetDossierFromCourt", RemoteBusinessActions.GetDossierFromCourt },
            { "A->B:TestCase:", (b, m) => { RemoteBusinessActions.AB_TestCase(b, m); return null; } },
            { "Probation->Court:EvaluationRequestResponse:", (b, m) => { RemoteBusinessActions.ProbCourt_EvaluationRequestResponse(b, m); return null; } },
            { "Probation->Court:SubpoenaResponse:", (b, m) => { RemoteBusinessActions.ProbCourt_SubpoenaResponse(b, m); return null; } },
            { "Probation->Court:IntermediateSolution:", RemoteBusinessActions.ProbationCourt_NotifyIntermediateSolution },
            { "Probation->Court:SupervisionRequestConfirmation:", (b, m) => Ds(ds => SupervisionRequest.ReceiveConfirmation(ds), b) },
            { "Probation->Court:PersonAttended:", (b, m) => Ds(ds => SupervisionRequest.ReceivePersonAttended(ds), b) },
            { "Probation->Court:PersonNotAttended:", (b, m) => Ds(ds => SupervisionRequest.ReceivePersonNotAttended(ds), b) },
            { "Probation->Court:PersonDoesNotObserve:", (b, m) => Ds(ds => SupervisionRequest.ReceivePersonDoesNotObserve(ds), b) },
            { "Probation->Court:SupervisionPeriodEnd:", (b, m) => Ds(ds => SupervisionRequest.ReceivePeriodEnd(ds), b) },
            { "EVDET->Court:PersonMovement:", (b, m) => { RemoteBusinessActions.EVDETCourt_PersonMovement(b, m); return null; } },
            { "EVDET->Court:SubpoenaConfirmation:", (b, m) => { RemoteBusinessActions.Evdet_SubpoenaConfirmation(b, m); return null; } },
            { "EVDET->Court:WarrantConfirmation:", (b, m) => Ds(ds => ExecutionWarrantTrasnfer.ReceiveWarrantConfirmation(ds), b) },
            { "EVDET->Court:WarrantHardCopyConfirmation:", (b, m) => Ds(ds => ExecutionWarrantTrasnfer.ReceiveConfirmingTheReceptionOfHardCopy(ds), b) },
            { "EVDET->Court:WarrantIsEnforced:", (b, m) => Ds(ds => ExecutionWarrantTrasnfer.ReceiveWarrantIsEnforced(ds), b) },
            { "EVDET->Court:WarrantPersonReleased:", (b, m) => Ds(ds => ExecutionWarrantTrasnfer.ReceiveWarrantPersonReleased(ds), b) },
            { "EVDET->Court:WarrantRequest:", (b, m) => Ds(ds => ExecutionWarrantTrasnfer.ReceiveWarrantRequest(ds), b) },
            { "Prosecutor->Court:Dossier", (b, m) => { RemoteBusinessActions.ProsecutorToCourtDossier(b, m); return null; } },
            { "Prosecutor->Court:Error", (b, m) => { RemoteBusinessActions.ProsecutorToCourtError(b, m); return null; } },
        };

        // The handlers of what became of a package sent, by its DataIdentity.
        static readonly Dictionary<string, StatusHandler> statusHandlers = new Dictionary<string, StatusHandler>
        {
            { "Court->Probation:EvaluationRequest:", NotificationsAboutTheTransfer.CourtProb_EvaluationRequest },
            { "Court->Probation:Subpoena:", NotificationsAboutTheTransfer.CourtProb_Subpoena },
            { "Court->EVDET:RequestInfoAboutParty:", NotificationsAboutTheTransfer.CourtEvdet_RequestInfoAboutParty },
            { "Court->Prosecutor:GetFisaDosar", NotificationsAboutTheTransfer.ProsecutorToCourtErrorInCommunication },
            { NotificationTypeLiterals.ExecutionTransfer, (b, m, s) => ExecutionTransfer.UpdateExecutionOutgoingTransferStatus(b, m, s) },
            { NotificationTypeLiterals.ActionNotification, (b, m, s) => ExecutionAction.UpdateActionOutgoingTransferStatus(b, m, s) },
            { NotificationTypeLiterals.ExecutionSupervisionRequest, (b, m, s) => SupervisionRequest.UpdateSupervisionOutgoingTransferStatus(b, m, s) },
            { NotificationTypeLiterals.ExecutionWarrantNotification, (b, m, s) => ExecutionWarrantTrasnfer.UpdateWarrantOutgoingTransferStatus(b, m, s) },
        };

        static DataTransporter Transporter()
        {
            return new DataTransporter(ConfigurationManager.ConnectionStrings["ConnectionString"].ConnectionString);
        }

        [WebMethod]
        public DataSet CallRemoteFunction(DataSet PackedBodyData, DataSet PackedMetaData)
        {
            DataTransporter transporter = Transporter();
            string key = transporter.GetEncryptionKey();
            clMetaData meta = new clMetaData(PackedMetaData, key);
            clBodyData body = new clBodyData(PackedBodyData, key);
            Handler handler;
            if (!handlers.TryGetValue(meta.DataIdentity, out handler))
                throw new SoapException("No handler for " + meta.DataIdentity, SoapException.ClientFaultCode);
            transporter.PutPackageToInputLog(new clPackageSet(body, meta));
            DataSet answer = handler(body, meta);
            transporter.UpdateStatusAtInputLog(meta.LogUniqueStamp, TransferStatus.Processed);
            return new clBodyData(answer ?? DataEncryptionUtilities.CreateMessage(0, meta.DataIdentity), key).PackedDataSet;
        }

        [WebMethod]
        public void NotifyTransferStatus(DataSet PackedBodyData, DataSet PackedMetaData, int Status)
        {
            string key = Transporter().GetEncryptionKey();
            clMetaData meta = new clMetaData(PackedMetaData, key);
            StatusHandler handler;
            if (statusHandlers.TryGetValue(meta.DataIdentity, out handler))
                handler(new clBodyData(PackedBodyData, key), meta, Status);
        }
    }
}
