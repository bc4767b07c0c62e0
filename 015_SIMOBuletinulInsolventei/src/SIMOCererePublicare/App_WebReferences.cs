namespace SIMOCererePublicare {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="BasicHttpBinding_ITwoWayAsync", Namespace="http://SIMO.CererePublicare/")]
    public partial class BizTalkServiceInstance : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback CererePublicareOperationOperationCompleted;
        
        /// <remarks/>
        public BizTalkServiceInstance() {
            string urlSetting = System.Configuration.ConfigurationManager.AppSettings["SIMOCererePublicare.CererePublicareService"];
            if ((urlSetting != null)) {
                this.Url = urlSetting;
            }
            else {
                this.Url = "http://services-host.example/SIMO.CererePublicare/CererePub" +
                    "licareService.svc";
            }
        }
        
        /// <remarks/>
        public event CererePublicareOperationCompletedEventHandler CererePublicareOperationCompleted;
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("CererePublicareOperation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Bare)]
        [return: System.Xml.Serialization.XmlElementAttribute("Raspuns", Namespace="http://SIMO.Schemas.Common.Raspuns")]
        public Raspuns CererePublicareOperation([System.Xml.Serialization.XmlElementAttribute(Namespace="http://SIMO.Schemas.CererePublicare.CererePublicare")] CererePublicare CererePublicare) {
            object[] results = this.Invoke("CererePublicareOperation", new object[] {
                        CererePublicare});
            return ((Raspuns)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginCererePublicareOperation(CererePublicare CererePublicare, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CererePublicareOperation", new object[] {
                        CererePublicare}, callback, asyncState);
        }
        
        /// <remarks/>
        public Raspuns EndCererePublicareOperation(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Raspuns)(results[0]));
        }
        
        /// <remarks/>
        public void CererePublicareOperationAsync(CererePublicare CererePublicare) {
            this.CererePublicareOperationAsync(CererePublicare, null);
        }
        
        /// <remarks/>
        public void CererePublicareOperationAsync(CererePublicare CererePublicare, object userState) {
            if ((this.CererePublicareOperationOperationCompleted == null)) {
                this.CererePublicareOperationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCererePublicareOperationOperationCompleted);
            }
            this.InvokeAsync("CererePublicareOperation", new object[] {
                        CererePublicare}, this.CererePublicareOperationOperationCompleted, userState);
        }
        
        private void OnCererePublicareOperationOperationCompleted(object arg) {
            if ((this.CererePublicareOperationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CererePublicareOperationCompleted(this, new CererePublicareOperationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.CererePublicare.CererePublicare")]
    public partial class CererePublicare {
        
        private string debitorField;
        
        private string judetField;
        
        private string localitateField;
        
        private string stradaField;
        
        private string numarField;
        
        private string blocField;
        
        private string scaraField;
        
        private string apartamentField;
        
        private string etajField;
        
        private string codPostalField;
        
        private string sirutaField;
        
        private string telefonField;
        
        private string faxField;
        
        private string emailField;
        
        private string cUI_CNPField;
        
        private string jField;
        
        private string instantaField;
        
        private string sectieField;
        
        private string numarDosarField;
        
        private string[] dosareSubsecventeField;
        
        private System.DateTime termenJudecataField;
        
        private CererePublicareParticipant[] participantiField;
        
        private string numeJudecatorField;
        
        private string prenumeJudecatorField;
        
        private string numeGrefierField;
        
        private string prenumeGrefierField;
        
        private string tipSolutieField;
        
        private System.DateTime dataTransmitereField;
        
        private CererePublicareFisier[] listaFisiereField;
        
        private string iDTranzactieField;
        
        private string tipulCereriiField;
        
        private System.DateTime dataActuluiField;
        
        private string tipulMesajuluiField;
        
        private string iDTranzactieCorelataField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Debitor {
            get {
                return this.debitorField;
            }
            set {
                this.debitorField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Judet {
            get {
                return this.judetField;
            }
            set {
                this.judetField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Localitate {
            get {
                return this.localitateField;
            }
            set {
                this.localitateField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Strada {
            get {
                return this.stradaField;
            }
            set {
                this.stradaField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Numar {
            get {
                return this.numarField;
            }
            set {
                this.numarField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Bloc {
            get {
                return this.blocField;
            }
            set {
                this.blocField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Scara {
            get {
                return this.scaraField;
            }
            set {
                this.scaraField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Apartament {
            get {
                return this.apartamentField;
            }
            set {
                this.apartamentField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Etaj {
            get {
                return this.etajField;
            }
            set {
                this.etajField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodPostal {
            get {
                return this.codPostalField;
            }
            set {
                this.codPostalField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Siruta {
            get {
                return this.sirutaField;
            }
            set {
                this.sirutaField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Telefon {
            get {
                return this.telefonField;
            }
            set {
                this.telefonField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Fax {
            get {
                return this.faxField;
            }
            set {
                this.faxField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Email {
            get {
                return this.emailField;
            }
            set {
                this.emailField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CUI_CNP {
            get {
                return this.cUI_CNPField;
            }
            set {
                this.cUI_CNPField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string J {
            get {
                return this.jField;
            }
            set {
                this.jField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Instanta {
            get {
                return this.instantaField;
            }
            set {
                this.instantaField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Sectie {
            get {
                return this.sectieField;
            }
            set {
                this.sectieField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarDosar {
            get {
                return this.numarDosarField;
            }
            set {
                this.numarDosarField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("DosarSubsecvent", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public string[] DosareSubsecvente {
            get {
                return this.dosareSubsecventeField;
            }
            set {
                this.dosareSubsecventeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType="date")]
        public System.DateTime TermenJudecata {
            get {
                return this.termenJudecataField;
            }
            set {
                this.termenJudecataField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Participant", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public CererePublicareParticipant[] Participanti {
            get {
                return this.participantiField;
            }
            set {
                this.participantiField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumeJudecator {
            get {
                return this.numeJudecatorField;
            }
            set {
                this.numeJudecatorField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string PrenumeJudecator {
            get {
                return this.prenumeJudecatorField;
            }
            set {
                this.prenumeJudecatorField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumeGrefier {
            get {
                return this.numeGrefierField;
            }
            set {
                this.numeGrefierField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string PrenumeGrefier {
            get {
                return this.prenumeGrefierField;
            }
            set {
                this.prenumeGrefierField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string TipSolutie {
            get {
                return this.tipSolutieField;
            }
            set {
                this.tipSolutieField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType="date")]
        public System.DateTime DataTransmitere {
            get {
                return this.dataTransmitereField;
            }
            set {
                this.dataTransmitereField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Fisier", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public CererePublicareFisier[] ListaFisiere {
            get {
                return this.listaFisiereField;
            }
            set {
                this.listaFisiereField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IDTranzactie {
            get {
                return this.iDTranzactieField;
            }
            set {
                this.iDTranzactieField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string TipulCererii {
            get {
                return this.tipulCereriiField;
            }
            set {
                this.tipulCereriiField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType="date")]
        public System.DateTime DataActului {
            get {
                return this.dataActuluiField;
            }
            set {
                this.dataActuluiField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string TipulMesajului {
            get {
                return this.tipulMesajuluiField;
            }
            set {
                this.tipulMesajuluiField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IDTranzactieCorelata {
            get {
                return this.iDTranzactieCorelataField;
            }
            set {
                this.iDTranzactieCorelataField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.CererePublicare.CererePublicare")]
    public partial class CererePublicareParticipant {
        
        private string numeParticipantField;
        
        private string calitateParticipantField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumeParticipant {
            get {
                return this.numeParticipantField;
            }
            set {
                this.numeParticipantField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CalitateParticipant {
            get {
                return this.calitateParticipantField;
            }
            set {
                this.calitateParticipantField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.CererePublicare.CererePublicare")]
    public partial class CererePublicareFisier {
        
        private string denumireFisierField;
        
        private string continutFisierField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DenumireFisier {
            get {
                return this.denumireFisierField;
            }
            set {
                this.denumireFisierField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string ContinutFisier {
            get {
                return this.continutFisierField;
            }
            set {
                this.continutFisierField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.Common.Raspuns")]
    public partial class Raspuns {
        
        private RaspunsAdmis admisField;
        
        private RaspunsRespins respinsField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public RaspunsAdmis Admis {
            get {
                return this.admisField;
            }
            set {
                this.admisField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public RaspunsRespins Respins {
            get {
                return this.respinsField;
            }
            set {
                this.respinsField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.Common.Raspuns")]
    public partial class RaspunsAdmis {
        
        private System.DateTime dataPrimireField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public System.DateTime DataPrimire {
            get {
                return this.dataPrimireField;
            }
            set {
                this.dataPrimireField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.Common.Raspuns")]
    public partial class RaspunsRespins {
        
        private string codEroareField;

        private string detaliiEroareField;

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodEroare {
            get {
                return this.codEroareField;
            }
            set {
                this.codEroareField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DetaliiEroare {
            get {
                return this.detaliiEroareField;
            }
            set {
                this.detaliiEroareField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    public delegate void CererePublicareOperationCompletedEventHandler(object sender, CererePublicareOperationCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class CererePublicareOperationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal CererePublicareOperationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public Raspuns Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((Raspuns)(this.results[0]));
            }
        }
    }
}
