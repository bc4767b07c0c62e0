namespace SIMODovadaPublicare {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="BasicHttpBinding_ITwoWayAsync", Namespace="http://SIMO.DovadaPublicare")]
    public partial class BizTalkServiceInstance : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback DovadaPublicareOperationOperationCompleted;
        
        public BizTalkServiceInstance() {
            string urlSetting = System.Configuration.ConfigurationManager.AppSettings["SIMODovadaPublicare.DovadaPublicareService"];
            if ((urlSetting != null)) {
                this.Url = urlSetting;
            }
            else {
                this.Url = "http://biztalk-server.development.example/SIMO.DovadaPublicare/DovadaPu" +
                    "blicareService.svc";
            }
        }
        
        public event DovadaPublicareOperationCompletedEventHandler DovadaPublicareOperationCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("DovadaPublicareOperation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Bare)]
        [return: System.Xml.Serialization.XmlElementAttribute("Raspuns", Namespace="http://SIMO.Schemas.Common.Raspuns")]
        public Raspuns DovadaPublicareOperation([System.Xml.Serialization.XmlElementAttribute(Namespace="http://SIMO.Schemas.DovadaPublicare.DovadaPublicare")] DovadaPublicare DovadaPublicare) {
            object[] results = this.Invoke("DovadaPublicareOperation", new object[] {
                        DovadaPublicare});
            return ((Raspuns)(results[0]));
        }
        
        public System.IAsyncResult BeginDovadaPublicareOperation(DovadaPublicare DovadaPublicare, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DovadaPublicareOperation", new object[] {
                        DovadaPublicare}, callback, asyncState);
        }
        
        public Raspuns EndDovadaPublicareOperation(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Raspuns)(results[0]));
        }
        
        public void DovadaPublicareOperationAsync(DovadaPublicare DovadaPublicare) {
            this.DovadaPublicareOperationAsync(DovadaPublicare, null);
        }
        
        public void DovadaPublicareOperationAsync(DovadaPublicare DovadaPublicare, object userState) {
            if ((this.DovadaPublicareOperationOperationCompleted == null)) {
                this.DovadaPublicareOperationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDovadaPublicareOperationOperationCompleted);
            }
            this.InvokeAsync("DovadaPublicareOperation", new object[] {
                        DovadaPublicare}, this.DovadaPublicareOperationOperationCompleted, userState);
        }
        
        private void OnDovadaPublicareOperationOperationCompleted(object arg) {
            if ((this.DovadaPublicareOperationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DovadaPublicareOperationCompleted(this, new DovadaPublicareOperationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.DovadaPublicare.DovadaPublicare")]
    public partial class DovadaPublicare {
        
        private string numarInregistrareField;
        
        private string dataInregistrareField;
        
        private string codJudetField;
        
        private string codInstantaField;
        
        private string codSectieField;
        
        private string numarDosarInstantaField;
        
        private DovadaPublicareDebitor debitorField;
        
        private DovadaPublicareActProcedural actProceduralField;
        
        private string termenJudecataField;
        
        private DovadaPublicareBuletin buletinField;
        
        private string dataTransmiteriiField;
        
        private string iDMesajInitialField;
        
        private string numarDovadaField;
        
        private string dataDovadaField;
        
        private string dovadaField;

        private string iDInstantaField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarInregistrare {
            get {
                return this.numarInregistrareField;
            }
            set {
                this.numarInregistrareField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DataInregistrare {
            get {
                return this.dataInregistrareField;
            }
            set {
                this.dataInregistrareField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodJudet {
            get {
                return this.codJudetField;
            }
            set {
                this.codJudetField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodInstanta {
            get {
                return this.codInstantaField;
            }
            set {
                this.codInstantaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodSectie {
            get {
                return this.codSectieField;
            }
            set {
                this.codSectieField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarDosarInstanta {
            get {
                return this.numarDosarInstantaField;
            }
            set {
                this.numarDosarInstantaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DovadaPublicareDebitor Debitor {
            get {
                return this.debitorField;
            }
            set {
                this.debitorField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DovadaPublicareActProcedural ActProcedural {
            get {
                return this.actProceduralField;
            }
            set {
                this.actProceduralField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string TermenJudecata {
            get {
                return this.termenJudecataField;
            }
            set {
                this.termenJudecataField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DovadaPublicareBuletin Buletin {
            get {
                return this.buletinField;
            }
            set {
                this.buletinField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DataTransmiterii {
            get {
                return this.dataTransmiteriiField;
            }
            set {
                this.dataTransmiteriiField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IDMesajInitial {
            get {
                return this.iDMesajInitialField;
            }
            set {
                this.iDMesajInitialField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarDovada {
            get {
                return this.numarDovadaField;
            }
            set {
                this.numarDovadaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DataDovada {
            get {
                return this.dataDovadaField;
            }
            set {
                this.dataDovadaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Dovada {
            get {
                return this.dovadaField;
            }
            set {
                this.dovadaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IDInstanta {
            get {
                return this.iDInstantaField;
            }
            set {
                this.iDInstantaField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.DovadaPublicare.DovadaPublicare")]
    public partial class DovadaPublicareDebitor {
        
        private string numeField;
        
        private string codUnicField;
        
        private string anNumarRegistruField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Nume {
            get {
                return this.numeField;
            }
            set {
                this.numeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodUnic {
            get {
                return this.codUnicField;
            }
            set {
                this.codUnicField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string AnNumarRegistru {
            get {
                return this.anNumarRegistruField;
            }
            set {
                this.anNumarRegistruField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.DovadaPublicare.DovadaPublicare")]
    public partial class DovadaPublicareActProcedural {
        
        private string tipActField;
        
        private string numarActField;
        
        private string dataActField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string TipAct {
            get {
                return this.tipActField;
            }
            set {
                this.tipActField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarAct {
            get {
                return this.numarActField;
            }
            set {
                this.numarActField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DataAct {
            get {
                return this.dataActField;
            }
            set {
                this.dataActField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.DovadaPublicare.DovadaPublicare")]
    public partial class DovadaPublicareBuletin {
        
        private string numarBuletinField;
        
        private string dataBuletinField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarBuletin {
            get {
                return this.numarBuletinField;
            }
            set {
                this.numarBuletinField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DataBuletin {
            get {
                return this.dataBuletinField;
            }
            set {
                this.dataBuletinField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.Common.Raspuns")]
    public partial class Raspuns {
        
        private RaspunsAdmis admisField;
        
        private RaspunsRespins respinsField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public RaspunsAdmis Admis {
            get {
                return this.admisField;
            }
            set {
                this.admisField = value;
            }
        }
        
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.Common.Raspuns")]
    public partial class RaspunsAdmis {
        
        private System.DateTime dataPrimireField;
        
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.Common.Raspuns")]
    public partial class RaspunsRespins {
        
        private string codEroareField;
        
        private string detaliiEroareField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CodEroare {
            get {
                return this.codEroareField;
            }
            set {
                this.codEroareField = value;
            }
        }
        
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    public delegate void DovadaPublicareOperationCompletedEventHandler(object sender, DovadaPublicareOperationCompletedEventArgs e);
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class DovadaPublicareOperationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal DovadaPublicareOperationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public Raspuns Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((Raspuns)(this.results[0]));
            }
        }
    }
}
