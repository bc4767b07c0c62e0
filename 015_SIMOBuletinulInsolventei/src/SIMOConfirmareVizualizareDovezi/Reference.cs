namespace SIMOConfirmareVizualizareDovezi {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="BasicHttpBinding_ITwoWayAsync", Namespace="http://SIMO.ConfirmareVizualizareDovezi")]
    public partial class BizTalkServiceInstance : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback ConfirmareaVizualizariiDovezilorOperationOperationCompleted;
        
        public BizTalkServiceInstance() {
            string urlSetting = System.Configuration.ConfigurationManager.AppSettings["SIMOConfirmareVizualizareDovezi.ConfirmareVizualizareDoveziService"];
            if ((urlSetting != null)) {
                this.Url = urlSetting;
            }
            else {
                this.Url = "http://services-host.example/SIMO.ConfirmareVizualizareDovezi/ConfirmareVizua" +
                    "lizareDoveziService.svc";
            }
        }
        
        public event ConfirmareaVizualizariiDovezilorOperationCompletedEventHandler ConfirmareaVizualizariiDovezilorOperationCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("ConfirmareaVizualizariiDovezilorOperation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Bare)]
        [return: System.Xml.Serialization.XmlElementAttribute("Raspuns", Namespace="http://SIMO.Schemas.Common.Raspuns")]
        public Raspuns ConfirmareaVizualizariiDovezilorOperation([System.Xml.Serialization.XmlElementAttribute(Namespace="http://SIMO.Schemas.ConfirmareVizualizareDovezi.ConfirmareaVizualizariiDovezilor")] ConfirmareaVizualizariiDovezilor ConfirmareaVizualizariiDovezilor) {
            object[] results = this.Invoke("ConfirmareaVizualizariiDovezilorOperation", new object[] {
                        ConfirmareaVizualizariiDovezilor});
            return ((Raspuns)(results[0]));
        }
        
        public System.IAsyncResult BeginConfirmareaVizualizariiDovezilorOperation(ConfirmareaVizualizariiDovezilor ConfirmareaVizualizariiDovezilor, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ConfirmareaVizualizariiDovezilorOperation", new object[] {
                        ConfirmareaVizualizariiDovezilor}, callback, asyncState);
        }
        
        public Raspuns EndConfirmareaVizualizariiDovezilorOperation(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Raspuns)(results[0]));
        }
        
        public void ConfirmareaVizualizariiDovezilorOperationAsync(ConfirmareaVizualizariiDovezilor ConfirmareaVizualizariiDovezilor) {
            this.ConfirmareaVizualizariiDovezilorOperationAsync(ConfirmareaVizualizariiDovezilor, null);
        }
        
        public void ConfirmareaVizualizariiDovezilorOperationAsync(ConfirmareaVizualizariiDovezilor ConfirmareaVizualizariiDovezilor, object userState) {
            if ((this.ConfirmareaVizualizariiDovezilorOperationOperationCompleted == null)) {
                this.ConfirmareaVizualizariiDovezilorOperationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConfirmareaVizualizariiDovezilorOperationOperationCompleted);
            }
            this.InvokeAsync("ConfirmareaVizualizariiDovezilorOperation", new object[] {
                        ConfirmareaVizualizariiDovezilor}, this.ConfirmareaVizualizariiDovezilorOperationOperationCompleted, userState);
        }
        
        private void OnConfirmareaVizualizariiDovezilorOperationOperationCompleted(object arg) {
            if ((this.ConfirmareaVizualizariiDovezilorOperationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConfirmareaVizualizariiDovezilorOperationCompleted(this, new ConfirmareaVizualizariiDovezilorOperationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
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
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.ConfirmareVizualizareDovezi.ConfirmareaVizualizariiDovezilor")]
    public partial class ConfirmareaVizualizariiDovezilor {
        
        private string numarDovadaField;
        
        private System.DateTime dataDovadaField;
        
        private System.DateTime dataPrimiriiField;
        
        private string numePersoanaField;
        
        private string prenumePersoanaField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarDovada {
            get {
                return this.numarDovadaField;
            }
            set {
                this.numarDovadaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType="date")]
        public System.DateTime DataDovada {
            get {
                return this.dataDovadaField;
            }
            set {
                this.dataDovadaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public System.DateTime DataPrimirii {
            get {
                return this.dataPrimiriiField;
            }
            set {
                this.dataPrimiriiField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumePersoana {
            get {
                return this.numePersoanaField;
            }
            set {
                this.numePersoanaField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string PrenumePersoana {
            get {
                return this.prenumePersoanaField;
            }
            set {
                this.prenumePersoanaField = value;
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
    public delegate void ConfirmareaVizualizariiDovezilorOperationCompletedEventHandler(object sender, ConfirmareaVizualizariiDovezilorOperationCompletedEventArgs e);
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class ConfirmareaVizualizariiDovezilorOperationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal ConfirmareaVizualizariiDovezilorOperationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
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
