Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports ECRIS.Court.BusinessLogic


Partial Class DosarMovements
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Comma-separated list of the current user's department ids, such as "3, 7". Page_Load fills
    ''' it on each request and GetFilterString reads it. When it is empty, no department clause is
    ''' added.
    ''' </summary>
    Dim MyDepartments As String = String.Empty

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
    ''' <summary>
    ''' Runs on every request, postbacks included. This fills MyDepartments before the paging and
    ''' sorting handlers call GridDatabind again.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        divTitle.InnerText = Global.Resources.GlobalResources.General_Dossier_Department_Movements
        WcMessagePlaceholder1.ClearMessage()


        'Initialization
        Dim oDeptCont As New DepartmentController
        Dim sComma As String
        ' A missing "id_user" session value becomes an empty string, and Integer.Parse throws on
        ' it.
        Dim myDS As DataSet = oDeptCont.GetByUserId(Integer.Parse(CStr(Session("id_user"))))
        sComma = String.Empty
        ' sComma stays empty for the first row only, so rows with ids 3 and 7 give "3, 7" with no
        ' leading separator.
        For Each r As DataRow In myDS.Tables(0).Rows
            MyDepartments = MyDepartments & sComma & (CInt(r("id_departament"))).ToString
            sComma = ", "
        Next

        GridDatabind()
    End Sub
    ''' <summary>
    ''' Both grid handlers only rebind, running the query again with the current filter controls.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        GridDatabind()
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        GridDatabind()
    End Sub
    Private Sub GridDatabind()
        Dim sFilter As String
        sFilter = GetFilterString()
        ' GetFilterString runs first, so any date error message is set before binding.
        CourtsGridView1.DataSource = VersionsUtilities.GetDepartmentMovementLog(ConnectionString, sFilter)
        CourtsGridView1.DataBind()

    End Sub
    ''' <summary>
    ''' Each add pairs an SQL fragment with a readable caption. A date error returns early with only
    ''' the department clause, which also skips the national number clause.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim myFilterList As New ReportsUtilities.clFilterList
        myFilterList.resetList()
        If MyDepartments.Equals(String.Empty) = False Then
            ' With "3, 7", a movement matches when its source or destination department is 3 or 7.
            myFilterList.add(" (A.id_departament_sursa in (" & MyDepartments & ") or A.id_departament_destinatie in (" & MyDepartments & ")) ", " - ")
        End If

        If WcDateFrom.isValid And WcDateTo.isValid Then
            If (WcDateFrom.isEmpty And WcDateTo.isEmpty) Then
                ' don't add any filter
            ElseIf (Not WcDateFrom.isEmpty And WcDateTo.isEmpty) Then
                ' Style 103 makes SQL Server read the text as dd/mm/yyyy.
                myFilterList.add(" A.data >= convert(datetime,'" & WcDateFrom.sDate & "',103) ", _
                                   "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf (WcDateFrom.isEmpty And Not WcDateTo.isEmpty) Then
                ' Adding 1 keeps the whole To day: a To date of day D compares below midnight of
                ' D+1.
                myFilterList.add(" A.data < convert(datetime,'" & WcDateTo.sDate & "',103) + 1 ", _
                                   "în perioada: ... - " & WcDateTo.sDate & " ")
            ElseIf (WcDateFrom.dDate <= WcDateTo.dDate) Then
                myFilterList.add(" A.data >= convert(datetime,'" & WcDateFrom.sDate & "',103) and " _
                                  & "A.data < convert(datetime,'" & WcDateTo.sDate & "',103) + 1 ", _
                                  "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
            Else
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                Return myFilterList.ResultFilter
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return myFilterList.ResultFilter
        End If
        ' Whitespace-only text is ignored. Replace doubles single quotes so the untrimmed text
        ' stays inside the SQL literal.
        If Len(Trim(txtNumarNational.Text)) Then
            myFilterList.add(" A.numar_national = '" & Replace(txtNumarNational.Text, "'", "''") & "' ", "Număr naţional: " _
              & txtNumarNational.Text)
        End If
        Return myFilterList.ResultFilter
    End Function
End Class
