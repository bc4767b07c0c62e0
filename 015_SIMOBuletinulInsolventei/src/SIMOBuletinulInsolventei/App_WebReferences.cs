namespace SIMOBuletinulInsolventei {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="BasicHttpBinding_ITwoWayAsync", Namespace="http://SIMO.BuletinulInsolventei")]
    public partial class BizTalkServiceInstance : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback BuletinulInsolventeiOperationOperationCompleted;
        
        /// <remarks/>
        public BizTalkServiceInstance() {
            string urlSetting = System.Configuration.ConfigurationManager.AppSettings["SIMOBuletinulInsolventei.BuletinulInsolventeiService"];
            if ((urlSetting != null)) {
                this.Url = urlSetting;
            }
            else {
                this.Url = "http://services-host.example/SIMO.BuletinulInsolventei/Buleti" +
                    "nulInsolventeiService.svc";
            }
        }
        
        /// <remarks/>
        public event BuletinulInsolventeiOperationCompletedEventHandler BuletinulInsolventeiOperationCompleted;
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("BuletinulInsolventeiOperation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Bare)]
        [return: System.Xml.Serialization.XmlElementAttribute("RaspunsBuletinulInsolventei", Namespace="http://SIMO.Schemas.BuletinulInsolventei.RaspunsBuletinulInsolventei")]
        public RaspunsBuletinulInsolventei BuletinulInsolventeiOperation([System.Xml.Serialization.XmlElementAttribute(Namespace="http://SIMO.Schemas.BuletinulInsolventei.CerereBuletinulInsolventei")] CerereBuletinulInsolventei CerereBuletinulInsolventei) {
            object[] results = this.Invoke("BuletinulInsolventeiOperation", new object[] {
                        CerereBuletinulInsolventei});
            return ((RaspunsBuletinulInsolventei)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginBuletinulInsolventeiOperation(CerereBuletinulInsolventei CerereBuletinulInsolventei, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("BuletinulInsolventeiOperation", new object[] {
                        CerereBuletinulInsolventei}, callback, asyncState);
        }
        
        /// <remarks/>
        public RaspunsBuletinulInsolventei EndBuletinulInsolventeiOperation(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RaspunsBuletinulInsolventei)(results[0]));
        }
        
        /// <remarks/>
        public void BuletinulInsolventeiOperationAsync(CerereBuletinulInsolventei CerereBuletinulInsolventei) {
            this.BuletinulInsolventeiOperationAsync(CerereBuletinulInsolventei, null);
        }
        
        /// <remarks/>
        public void BuletinulInsolventeiOperationAsync(CerereBuletinulInsolventei CerereBuletinulInsolventei, object userState) {
            if ((this.BuletinulInsolventeiOperationOperationCompleted == null)) {
                this.BuletinulInsolventeiOperationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnBuletinulInsolventeiOperationOperationCompleted);
            }
            this.InvokeAsync("BuletinulInsolventeiOperation", new object[] {
                        CerereBuletinulInsolventei}, this.BuletinulInsolventeiOperationOperationCompleted, userState);
        }
        
        private void OnBuletinulInsolventeiOperationOperationCompleted(object arg) {
            if ((this.BuletinulInsolventeiOperationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.BuletinulInsolventeiOperationCompleted(this, new BuletinulInsolventeiOperationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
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
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.BuletinulInsolventei.CerereBuletinulInsolventei")]
    public partial class CerereBuletinulInsolventei {
        
        private string numarBuletinField;
        
        private System.DateTime dataBuletinField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarBuletin {
            get {
                return this.numarBuletinField;
            }
            set {
                this.numarBuletinField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public System.DateTime DataBuletin {
            get {
                return this.dataBuletinField;
            }
            set {
                this.dataBuletinField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://SIMO.Schemas.BuletinulInsolventei.RaspunsBuletinulInsolventei")]
    public partial class RaspunsBuletinulInsolventei {
        
        private string numarBuletinField;
        
        private System.DateTime dataBuletinField;
        
        private string linkBuletinField;
        
        private string mesajEroareField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string NumarBuletin {
            get {
                return this.numarBuletinField;
            }
            set {
                this.numarBuletinField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType="date")]
        public System.DateTime DataBuletin {
            get {
                return this.dataBuletinField;
            }
            set {
                this.dataBuletinField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LinkBuletin {
            get {
                return this.linkBuletinField;
            }
            set {
                this.linkBuletinField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string MesajEroare {
            get {
                return this.mesajEroareField;
            }
            set {
                this.mesajEroareField = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    public delegate void BuletinulInsolventeiOperationCompletedEventHandler(object sender, BuletinulInsolventeiOperationCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class BuletinulInsolventeiOperationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal BuletinulInsolventeiOperationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public RaspunsBuletinulInsolventei Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((RaspunsBuletinulInsolventei)(this.results[0]));
            }
        }
    }
}
