' Event data for a change to a _controls_Executions_DossierObjectFrameworkRow: the constructor
' records the sending control's ID, a new association ID, an index into the parent's control
' collection, the row instance and the kind of change requested. Each value can also be replaced
' later through its read-write property.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' The values are 1 and 3 with no 2, so casting any other integer yields an unnamed OFChangeType
''' value.
''' </summary>
Public Enum OFChangeType
    AddRow = 1
    RemoveLastRow = 3
End Enum

Public Class AssociationTypeChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Only the row reference is stored, so handlers act on the row object that raised the change.
    ''' </summary>
    Public Sub New(ByVal Control_ID As String, ByVal New_Association_Yupe_ID As Integer, ByVal Parent_Control_Collection_Index As Integer, ByRef measinstance As _controls_Executions_DossierObjectFrameworkRow, ByVal changeType As OFChangeType)
        _controlID = Control_ID
        _newAssociationID = New_Association_Yupe_ID
        _parentControlCollectionIndex = Parent_Control_Collection_Index
        _RowInstance = measinstance
        _ChangeTypeRequired = changeType
    End Sub

    ''' <summary>
    ''' These backing fields have no declared type, so they hold Object, and each property's Get
    ''' converts the value to its declared type.
    ''' </summary>
    Private _ChangeTypeRequired

    Public Property ChangeTypeRequired() As OFChangeType
        Get
            Return _ChangeTypeRequired
        End Get
        Set(ByVal value As OFChangeType)
            _ChangeTypeRequired = value
        End Set
    End Property

    Private _RowInstance

    Public Property RowInstance() As _controls_Executions_DossierObjectFrameworkRow
        Get
            Return _RowInstance
        End Get
        Set(ByVal value As _controls_Executions_DossierObjectFrameworkRow)
            _RowInstance = value
        End Set
    End Property

    Private _parentControlCollectionIndex

    Public Property ParentControlCollectionIndex() As Integer
        Get
            Return _parentControlCollectionIndex
        End Get
        Set(ByVal value As Integer)
            _parentControlCollectionIndex = value
        End Set
    End Property

    Private _controlID

    Public Property ControlID() As String
        Get
            Return _controlID
        End Get
        Set(ByVal value As String)
            _controlID = value
        End Set
    End Property

    Private _newAssociationID
    Public Property NewAssociationID() As Integer
        Get
            Return _newAssociationID
        End Get
        Set(ByVal value As Integer)
            _newAssociationID = value
        End Set
    End Property

End Class
