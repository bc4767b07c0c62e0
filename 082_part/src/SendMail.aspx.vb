' Lets the user email a document to parties and participants linked to the current id_dosar. On
' the first load, a checkbox list is filled from two views, covering only rows with an email
' address, and a client-side checkParti() script is attached to the send-type dropdown and also
' run at startup. On send, the selected values are joined into one comma-separated string and
' passed to the Document_SendMail stored procedure. Its output error code decides whether the
' success or the error panel is shown.
Imports ECRIS.Controls.WebControls
Imports Microsoft.ApplicationBlocks.Data

Public Class SendMail
   Inherits CommonPage
   Implements System.Web.SessionState.IRequiresSessionState
#Region "Constants"
   ''' <summary>
   ''' Column names shared by the recipient query, the checkbox binding and GetDictionary.
   ''' </summary>
   Const ID As String = "id"
   Const NUME As String = "nume"
#End Region

#Region "Members"
   ''' <summary>
   ''' Set on every request, postbacks included, because btnSend_Click passes it to the stored
   ''' procedure; it stays 0 when the request has no id_document.
   ''' </summary>
   Protected id_document As Long
   Private _info As String = ""
#End Region

#Region "Proprietati"

   Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
      Get
         Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
      End Get
   End Property

   Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
      Get
         Return CType(Context.ApplicationInstance, ASP.global_asax)
      End Get
   End Property
#End Region

   Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

      If Request("id_document") <> Nothing And Request("id_document") <> String.Empty Then
         ' Long.Parse throws on a non-numeric value, so a malformed id_document fails the page
         ' load.
         id_document = Long.Parse(Request("id_document"))
      End If
      ' Binding only on the first load keeps the user's checked boxes intact across the Send
      ' postback.
      If Not Page.IsPostBack Then

         divInfo.InnerHtml = String.Empty : divError.InnerHtml = String.Empty

         chkMemberList.DataValueField = ID
         chkMemberList.DataTextField = NUME

         chkMemberList.DataSource = PartiSiParticipanti()
         chkMemberList.DataBind()

         ddlSendToType.Attributes.Add("onchange", "checkParti();")

         ClientScript.RegisterStartupScript(Me.GetType, "alert", "javascript: checkParti();", True)
      End If
   End Sub

   Private Function PartiSiParticipanti() As DataSet
      Dim sb As New System.Text.StringBuilder
      ' The suffix keeps ids from the two views apart, so party 7 becomes "7_1" and participant 7
      ' becomes "7_2".
      sb.Append("SELECT cast(p.id_parte as varchar(30)) + '_1' id, p.nume ")
      sb.Append("FROM v_Parte p ")
      sb.Append("WHERE id_dosar = @id_dosar and email_address is not null ")

      ' UNION ALL keeps duplicates, so a name present in both views produces two checkboxes.
      sb.Append("UNION ALL ")

      sb.Append("SELECT cast(id_participant as varchar(30)) + '_2', nume ")
      sb.Append("FROM v_Participant ")
      sb.Append("WHERE id_dosar = @id_dosar and email_address is not null")

      ' One parameter object serves both @id_dosar placeholders, since the union runs as a single
      ' command.
      Dim dosarParam As New SqlClient.SqlParameter("@id_dosar", SqlDbType.BigInt)
      dosarParam.Value = id_dosar

      Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString, dosarParam)
   End Function

   Private Function GetDictionary(ByVal ds As DataSet) As Dictionary(Of String, Integer)
      Dim dict As New Dictionary(Of String, Integer)
      Dim row As DataRow

      With ds.Tables(0)
         For Each row In .Rows
            ' When names repeat, the id from the first row is kept and later rows are ignored.
            If Not dict.ContainsKey(row(NUME).ToString) Then
               dict.Add(row(NUME).ToString, Convert.ToInt32(row(ID)))
            End If
         Next
      End With

      Return dict
   End Function

   Private Function TipClassa() As DataSet
      Dim StringSql As New System.Text.StringBuilder
      StringSql.Append("SELECT id, nume ")
      StringSql.Append("FROM v_N_TipClass ")

      Dim ds As DataSet

      ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, StringSql.ToString)
      Return ds
   End Function

   Private Function GetIDFromDictionary(ByVal numeCautat As String, ByVal dict As Dictionary(Of String, Integer)) As Integer
      If dict.ContainsKey(numeCautat) Then
         Return Convert.ToInt32(dict(numeCautat).ToString)
      Else
         ' -1 marks a name that is not in the dictionary.
         Return -1
      End If
   End Function

   Private Sub DisplayInfo()
      divInfo.InnerHtml = "Trimiterea s-a efectuat cu succes. Urmariti istoricul pentru mai multe detalii."
      divInfo.Visible = True
   End Sub

   Private Sub DisplayError(ByVal msg As String)
      divError.InnerHtml = msg
      divError.Visible = True
   End Sub

   Protected Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.Click
      ' SelectedValue is the first checked item's value, or empty when nothing is checked. Only
      ' send type "1" requires a selection; other types continue without one.
      If ddlSendToType.SelectedValue = "1" AndAlso chkMemberList.SelectedValue.Length = 0 Then
         DisplayError("Selectati cel putin o parte / participant.")
      Else
         divInfo.Visible = False

         Dim spParam(4) As SqlClient.SqlParameter
         spParam(0) = New SqlClient.SqlParameter("@id_dosar", SqlDbType.BigInt, 4)
         spParam(1) = New SqlClient.SqlParameter("@id_document", SqlDbType.BigInt, 4)
         spParam(2) = New SqlClient.SqlParameter("@id_utilizator", SqlDbType.Int, 4)
         spParam(3) = New SqlClient.SqlParameter("@ids_parti", SqlDbType.VarChar, 4000)
         ' Declared as output so the procedure's result code can be read back after execution.
         spParam(4) = New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)

         spParam(0).Value = id_dosar
         spParam(1).Value = id_document
         spParam(2).Value = id_user
         ' Checking "7_1" and "12_2" yields "7_1,12_2". An empty result is sent as DBNull below.
         Dim ids As String = String.Join(",", (From item As ListItem In chkMemberList.Items Where item.Selected Select item.Value).ToArray())
         If ids.Length > 0 Then
            spParam(3).Value = ids
         Else
            spParam(3).Value = DBNull.Value
         End If
         spParam(4).Value = DBNull.Value

         SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "Document_SendMail", spParam)

         Dim iErrorCode As Integer = Convert.ToInt32(spParam(4).Value)

         ' Any positive code is reported as a missing file for the document, while zero or a
         ' negative code counts as success.
         If iErrorCode > 0 Then
            DisplayError("Trimiterea de email nu a fost inregistrata: Nu exista un fisier in sistem pentru document.")
         Else
            DisplayInfo()
         End If
      End If
   End Sub

End Class
