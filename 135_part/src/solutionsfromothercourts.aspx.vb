' Shows decisions that other courts sent, filtered by session date, decision type, national case
' number and source court, and always leaves out rows whose source court is the institution stored
' in the session. butCauta_Click reads the posted filter values into page fields and calls
' InitGrid. InitGrid builds the WHERE clause through SetWhereContent and binds the grid. The
' filter inputs are written at render time by ScrieCampuri, so they show the values set earlier in
' the same request.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class SolutionsFromOtherCourts
    Inherits CommonPage
#Region "Fields"
    ''' <summary>
    ''' SQL fragments, each starting with " and ". They are appended to the base WHERE clause and
    ''' built again on each request, because every request gets a new page instance.
    ''' </summary>
    Private whereContent As String
    ''' <summary>
    ''' Named parameters for the fragments in whereContent, plus the current-institution parameter.
    ''' </summary>
    Private whereParameters As List(Of SqlParameter)
    ''' <summary>
    ''' Raw day, month and year text posted by the date inputs. data_dosar holds them joined with
    ''' slashes.
    ''' </summary>
    Protected data_dosar_ziua
    Protected data_dosar_luna
    Protected data_dosar_anul
    Protected data_dosar
    Protected comboSursa As CComboActiv
    Protected id_inst_sursa As Integer
    Protected id_tip_decizie As Integer
#End Region
#Region "Properties"
    ''' <summary>
    ''' Get the SW profile
    ''' </summary>
    ''' <value>The current SW profile</value>
    ''' <returns>The current SW profile</returns>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile(), System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Return the application instance
    ''' </summary>
    ''' <value>The application instance</value>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region
   Public cmb_y As Combo_Tree_Dinamic
   Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder
   Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
      cmb_y = New Combo_Tree_Dinamic(Me)
      ' Because the placeholder renders through ScrieCampuri, the inputs are written after the
      ' event handlers run. This lets them echo the values read in butCauta_Click.
      phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
      MyBase.OnLoad(e)
      divTitle.InnerText = Resources.GlobalResources.Solutions_from_other_Courts
      WcMessagePlaceholder1.ClearMessage()
      ' On a first load the grid is bound with no filters. Postbacks rebind it only through the
      ' grid or search handlers.
      If Not IsPostBack Then
         InitGrid()
      End If
   End Sub
#Region "Methods"
    ' The filter fields the search reads from the form: the session date, the decision type and
    ' the source court.
    Private Sub ScrieCampuri(ByVal w As System.Web.UI.HtmlTextWriter, ByVal container As System.Web.UI.Control)
        w.Write("Data şedinţei: <input name=""data_dosar_ziua"" size=""2"" value=""" & data_dosar_ziua & """ />/<input name=""data_dosar_luna"" size=""2"" value=""" & data_dosar_luna & """ />/<input name=""data_dosar_anul"" size=""4"" value=""" & data_dosar_anul & """ /> Soluţia: ")
        ' The decision-type combo posts under the name id_tip_decizie, which butCauta_Click reads
        ' back.
        cmb_y.nume = "id_tip_decizie" : cmb_y.tabela = "v_N_TipDecizie" : cmb_y.latime = 400 : cmb_y.valoare_cheie_selectata = id_tip_decizie
        cmb_y.Create()
        w.Write(" Instanţa: ")
        comboSursa = New CComboActiv(Me)
        ' The constant activ column marks every institution as active, and id_inst_sursa keeps the
        ' chosen court selected.
        comboSursa.FillCombo("id_inst_sursa", "SELECT id, nume, CAST(1 AS bit) AS activ FROM v_Institutie ORDER BY nume", id_inst_sursa)
    End Sub
    Protected Sub InitGrid()
        whereParameters = New List(Of SqlParameter)
        SetWhereContent()
        ' SetWhereContent must run before this concatenation, because it fills whereContent and
        ' whereParameters.
        Dim sqlText As String = "SELECT id, source_dosar_id, source_document_id, source_numar_national, source_session_date, source_institute_id, source_institute_name, source_solution_type_id, source_solution_type_name, source_minutes, source_solution_document_number, d_received_date, d_dosar_id, d_numar_national FROM v_SolutionsFromOtherCourts WHERE source_institute_id != @id_institutie_curenta" & whereContent & " ORDER BY id DESC"
        whereParameters.Add(New SqlParameter("@id_institutie_curenta", Session("id_institutie_curenta")))

      CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlText, whereParameters.ToArray())
      CourtsGridView1.DataBind()

   End Sub

   Private Sub SetWhereContent()
      ' The date filter applies only when day, month and year are all filled; data_dosar is read as day/month/year,
      ' matching CONVERT style 103.
      If Not String.IsNullOrEmpty(CStr(data_dosar_ziua)) AndAlso Not String.IsNullOrEmpty(CStr(data_dosar_luna)) AndAlso Not String.IsNullOrEmpty(CStr(data_dosar_anul)) Then
         ' Style 103 parses the text as day/month/year. With day 7 and month 2, the string "7/2/…"
         ' matches the 7th day of month 2.
         whereContent += " and source_session_date= CONVERT(SMALLDATETIME, @data_dosar, 103) "
         whereParameters.Add(New SqlParameter("@data_dosar", CStr(data_dosar)))
      End If
      ' A decision type of 0 means no filter on the solution type.
      If Not IsNull(id_tip_decizie) And Not id_tip_decizie = 0 Then
         whereContent += " and source_solution_type_id= " + id_tip_decizie.ToString()
      End If
      If Not String.IsNullOrEmpty(numar_national.Text.Trim) Then
         whereContent += " and source_numar_national= @numar_national"
         whereParameters.Add(New SqlParameter("@numar_national", numar_national.Text.Trim))
      End If
      ' A source court of 0 means any court, apart from the current institution, which the base
      ' query already leaves out.
      If Not IsNull(id_inst_sursa) And Not id_inst_sursa = 0 Then
         whereContent += " and source_institute_id= " + id_inst_sursa.ToString()
      End If
   End Sub
#End Region

   Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
      Try
         ' On this postback only the session-based exclusion is set, because the filter fields are
         ' filled only by butCauta_Click.
         InitGrid()
      Catch ex As Exception
         ' Database errors are shown in the message placeholder instead of being thrown.
         WcMessagePlaceholder1.ErrorMessage = ex.Message
      End Try
   End Sub

   Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
      Try
         InitGrid()
      Catch ex As Exception
         WcMessagePlaceholder1.ErrorMessage = ex.Message
      End Try
   End Sub

   Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand

   End Sub

   Protected Sub butCauta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butCauta.Click
      ' GetParamValue reads the raw inputs that ScrieCampuri renders outside server controls.
      data_dosar_ziua = Trim(GetParamValue("data_dosar_ziua"))
      data_dosar_luna = Trim(GetParamValue("data_dosar_luna"))
      data_dosar_anul = Trim(GetParamValue("data_dosar_anul"))
      ' Joined with slashes to match CONVERT style 103 in SetWhereContent.
      data_dosar = data_dosar_ziua & "/" & data_dosar_luna & "/" & data_dosar_anul

      id_tip_decizie = CInt(GetParamValue("id_tip_decizie"))
      id_inst_sursa = CInt(GetParamValue("id_inst_sursa"))
      InitGrid()
   End Sub
End Class
