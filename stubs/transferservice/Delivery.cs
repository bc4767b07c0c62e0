// The delivery of the queued packages: the oldest package waiting in the output log goes to the
// data-transfer web service at its TargetIP. Reached (even if the institution refused what it
// carried), it is marked delivered (1); unreached, it is tried again, up to Attempts times, then
// marked failed (3). Either way the sending court's service is told, so its handler notes it;
// the partner institutions' answers go out after that.
using System;
using System.Threading;
using System.Web.Services.Protocols;
using DataTransferUtilities;

namespace TransferService
{
    static class Delivery
    {
        const int Attempts = 3;

        public static void Run()
        {
            var log = new DataTransporter(Program.ConnectionString);
            while (true)
            {
                bool worked = false;
                try
                {
                    clPackageSet package = log.GetPendingFromOutputLog(Attempts);
                    if (package != null) { worked = true; Deliver(log, package); }
                    package = log.GetFailedToTransfer(Attempts, 0);
                    if (package != null) { worked = true; GiveUp(log, package); }
                    Partners.SendAnswers();
                }
                catch (Exception ex)
                {
                    Program.Log("delivery: " + ex);
                    Thread.Sleep(1000);
                }
                if (!worked) Thread.Sleep(250);
            }
        }

        static void Deliver(DataTransporter log, clPackageSet package)
        {
            package.AssignEncryptionKey(Network.Key());
            clMetaData meta = package.MetaData;
            try
            {
                Network.Call(meta.TargetIP, package.BodyData.PackedDataSet, meta.PackedMetaData);
            }
            catch (SoapException ex)
            {
                log.EventLogWriteEntry(string.Format("{0} {1} to {2}: refused: {3}", meta.LogUniqueStamp, meta.DataIdentity, meta.TargetIP, ex.Message));
            }
            catch (Exception ex)
            {
                log.LogTransferFailure(meta.LogUniqueStamp);
                log.EventLogWriteEntry(string.Format("{0} {1} to {2}: not delivered: {3}", meta.LogUniqueStamp, meta.DataIdentity, meta.TargetIP, ex.Message));
                Thread.Sleep(1000);
                return;
            }
            log.UpdateStatusAtOutputLog(meta.LogUniqueStamp, TransferStatus.Transfered);
            Program.Log(meta.DataIdentity + " delivered to " + meta.TargetIP);
            Tell(package, 1);
        }

        static void GiveUp(DataTransporter log, clPackageSet package)
        {
            package.AssignEncryptionKey(Network.Key());
            log.UpdateStatusAtOutputLog(package.MetaData.LogUniqueStamp, TransferStatus.FailedToTransfer);
            Program.Log(package.MetaData.DataIdentity + " to " + package.MetaData.TargetIP + " failed");
            Tell(package, 3);
        }

        static void Tell(clPackageSet package, int status)
        {
            try
            {
                Network.NotifyStatus(package.MetaData.SourceIP, package.BodyData.PackedDataSet, package.MetaData.PackedMetaData, status);
            }
            catch (Exception ex)
            {
                Program.Log("status " + status + " of " + package.MetaData.DataIdentity + " not told: " + ex.Message);
            }
        }
    }
}
