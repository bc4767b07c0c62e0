Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsDataTransfer

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            Dim urlSetting As String = System.Configuration.ConfigurationManager.AppSettings("wsDataTransfer.Service")
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = urlSetting
            Else
                Me.Url = "http://localhost/ECRISDataTransferWebService/DataTransferWS.asmx"
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CallRemoteFunction", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CallRemoteFunction(ByVal PackedBodyData As System.Data.DataSet, ByVal PackedMetaData As System.Data.DataSet) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("CallRemoteFunction", New Object() {PackedBodyData, PackedMetaData})
            Return CType(results(0), System.Data.DataSet)
        End Function
    End Class
End Namespace
