namespace SIMOSearchCompany {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="VerificareDebitorWebServiceImplServiceSoapBinding", Namespace="http://verificaredebitor.ws.portal.ixridex.romsys.ro/")]
    public partial class VerificareDebitorWebServiceImplService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback verificaDebitorOperationCompleted;
        
        public VerificareDebitorWebServiceImplService() {
            string urlSetting = System.Configuration.ConfigurationManager.AppSettings["SIMOSearchCompany.VerificareDebitorWebServiceImplService"];
            if ((urlSetting != null)) {
                this.Url = urlSetting;
            }
            else {
                this.Url = "http://203.0.113.72:7004/IXRIDEXPortalWeb/wservices/WSVerificareDebitor";
            }
        }
        
        public event verificaDebitorCompletedEventHandler verificaDebitorCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace="http://verificaredebitor.ws.portal.ixridex.romsys.ro/", ResponseNamespace="http://verificaredebitor.ws.portal.ixridex.romsys.ro/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute("ResDebitor", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ResDebitor verificaDebitor([System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)] ReqDebitor ReqDebitor) {
            object[] results = this.Invoke("verificaDebitor", new object[] {
                        ReqDebitor});
            return ((ResDebitor)(results[0]));
        }
        
        public System.IAsyncResult BeginverificaDebitor(ReqDebitor ReqDebitor, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("verificaDebitor", new object[] {
                        ReqDebitor}, callback, asyncState);
        }
        
        public ResDebitor EndverificaDebitor(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ResDebitor)(results[0]));
        }
        
        public void verificaDebitorAsync(ReqDebitor ReqDebitor) {
            this.verificaDebitorAsync(ReqDebitor, null);
        }
        
        public void verificaDebitorAsync(ReqDebitor ReqDebitor, object userState) {
            if ((this.verificaDebitorOperationCompleted == null)) {
                this.verificaDebitorOperationCompleted = new System.Threading.SendOrPostCallback(this.OnverificaDebitorOperationCompleted);
            }
            this.InvokeAsync("verificaDebitor", new object[] {
                        ReqDebitor}, this.verificaDebitorOperationCompleted, userState);
        }
        
        private void OnverificaDebitorOperationCompleted(object arg) {
            if ((this.verificaDebitorCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.verificaDebitorCompleted(this, new verificaDebitorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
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
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://verificaredebitor.ws.portal.ixridex.romsys.ro/")]
    public partial class ReqDebitor {
        
        private string cuiField;
        
        private string numarInmatriculareField;
        
        private string denumireField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string cui {
            get {
                return this.cuiField;
            }
            set {
                this.cuiField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string numarInmatriculare {
            get {
                return this.numarInmatriculareField;
            }
            set {
                this.numarInmatriculareField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string denumire {
            get {
                return this.denumireField;
            }
            set {
                this.denumireField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://verificaredebitor.ws.portal.ixridex.romsys.ro/")]
    public partial class ResDebitor {
        
        private ResDetaliiDebitor[] detaliiDebitorField;
        
        [System.Xml.Serialization.XmlElementAttribute("detaliiDebitor", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ResDetaliiDebitor[] detaliiDebitor {
            get {
                return this.detaliiDebitorField;
            }
            set {
                this.detaliiDebitorField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://verificaredebitor.ws.portal.ixridex.romsys.ro/")]
    public partial class ResDetaliiDebitor {
        
        private string cuiField;
        
        private string numarInmatriculareField;
        
        private string denumireField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string cui {
            get {
                return this.cuiField;
            }
            set {
                this.cuiField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string numarInmatriculare {
            get {
                return this.numarInmatriculareField;
            }
            set {
                this.numarInmatriculareField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string denumire {
            get {
                return this.denumireField;
            }
            set {
                this.denumireField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    public delegate void verificaDebitorCompletedEventHandler(object sender, verificaDebitorCompletedEventArgs e);
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class verificaDebitorCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal verificaDebitorCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ResDebitor Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((ResDebitor)(this.results[0]));
            }
        }
    }
}
