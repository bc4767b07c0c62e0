' Serializable base that holds an execution id. Only the id-taking constructor rejects zero; the
' parameterless constructor and the setter accept any value.
Imports System.Web.UI.WebControls
Imports ECRIS.Court

<Serializable()> _
Public Class ExecutionBaseObject

    Protected _Execution_ID As Long

    Sub New()
    End Sub

    Sub New(ByVal executionID As Long)
        _Execution_ID = executionID
        ' Throwing here aborts construction, so this path never returns an instance with id 0.
        If executionID = 0 Then _
           Throw New ApplicationException("Invalid execution id provided")
    End Sub

    Property Execution_ID() As Long
        Get
            Return _Execution_ID
        End Get
        Set(ByVal Value As Long)
            _Execution_ID = Value
        End Set
    End Property

End Class
