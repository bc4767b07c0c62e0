Imports Microsoft.VisualBasic
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Text
Imports System.Collections.Generic
Imports Resources

''' <summary>
''' Shared helpers that query movement and version views and turn version counts into asterisk
''' strings. The first three methods take their connection string from the caller, while VersionNo,
''' VersionNos and GetVersionNo read the connection string named "ConnectionString" from
''' configuration.
''' </summary>
Public Class VersionsUtilities

    ''' <summary>
    ''' The filter is appended verbatim after WHERE, so it must be a SQL condition over the aliases
    ''' A to D. A blank, whitespace-only or Nothing filter adds no WHERE clause, because VB's Trim
    ''' turns Nothing into an empty string. Rows land in table "dt", newest A.data first, with
    ''' DateOfMovement formatted in SQL Server style 103 (dd/mm/yyyy).
    ''' </summary>
    Public Shared Function GetDepartmentMovementLog(ByVal ConnectionString As String, _
                                                ByVal filter As String) As DataSet
        Dim ds As New DataSet("ds")

        Dim sSQL As New StringBuilder

        sSQL.Append("select ")
        sSQL.Append("	distinct A.numar_national as NumarNational, A.data, ")
        sSQL.Append("	convert(varchar(50),A.data,103) as DateOfMovement, ")

        sSQL.Append("	A.id_institutie as idInstantaSursa, B.nume as InstantaSursa, ")
        sSQL.Append("	A.id_departament_sursa as idDepartamentSursa, C.nume as DepartamentSursa, ")

        ' The destination institution columns reuse A.id_institutie and B.nume, so they always
        ' equal the source institution columns; only the departments differ.
        sSQL.Append("	A.id_institutie as idInstantaDestinatie, B.nume as InstantaDestinatie, ")
        sSQL.Append("	A.id_departament_destinatie as idDepartamentDestinatie, D.nume as DepartamentDestinatie ")
        sSQL.Append("from v_Department_Movement A ")
        sSQL.Append("inner join v_N_Institutie_Instanta B on B.id = A.id_institutie ")
        sSQL.Append("inner join v_departament C on C.id_departament = A.id_departament_sursa ")
        sSQL.Append("inner join v_departament D on D.id_departament = A.id_departament_destinatie ")

        If Len(Trim(filter)) > 0 Then
            sSQL.Append("where " + filter)
        End If

        sSQL.Append(" order by A.data desc")

        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL.ToString, ds, New String() {"dt"})

        Return ds
    End Function

    ''' <summary>
    ''' Applies the same filter rule to the columns of v_VersionActionLog. Rows come back in table
    ''' "dt2", sorted by DateOfMovement descending, with that date also given as text in the Date
    ''' column.
    ''' </summary>
    Public Shared Function GetVersionActionLog(ByVal ConnectionString As String, _
                                                ByVal filter As String) As DataSet
        Dim ds2 As New DataSet("ds2")

        Dim sSQL As New StringBuilder

        sSQL.Append("select ")
        sSQL.Append("	id_version_action, NumarNational, DossierID, ")
        sSQL.Append("	convert(varchar(20),DateOfMovement, 103) as Date, ")
        sSQL.Append("	TypeOfMovement, ")
        sSQL.Append("	Actiune, ")
        sSQL.Append("	action_type, ")
        sSQL.Append("	id_departament_sursa, departament_sursa, ")
        sSQL.Append("	id_departament_destinatie, departament_destinatie, ")
        sSQL.Append("	id_institutie, institutie, ")
        sSQL.Append("	id_institutie_sursa, institutie_sursa, ")
        sSQL.Append("	id_institutie_destinatie, institutie_destinatie ")
        sSQL.Append("from v_VersionActionLog ")
        If Len(Trim(filter)) > 0 Then
            sSQL.Append("where " + filter)
        End If

        sSQL.Append(" order by DateOfMovement desc ")

        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL.ToString, ds2, New String() {"dt2"})

        Return ds2
    End Function

    ''' <summary>
    ''' Mirrors GetVersionActionLog over v_VersionHistory, returning id_version_history in place of
    ''' id_version_action with the same other columns, ordering and table name.
    ''' </summary>
    Public Shared Function GetVersionHistory(ByVal ConnectionString As String, _
                                                ByVal filter As String) As DataSet
        Dim ds2 As New DataSet("ds2")

        Dim sSQL As New StringBuilder

        sSQL.Append("select ")
        sSQL.Append("	id_version_history, NumarNational, DossierID, ")
        sSQL.Append("	convert(varchar(20),DateOfMovement, 103) as Date, ")
        sSQL.Append("	TypeOfMovement, ")
        sSQL.Append("	Actiune, ")
        sSQL.Append("	action_type, ")
        sSQL.Append("	id_departament_sursa, departament_sursa, ")
        sSQL.Append("	id_departament_destinatie, departament_destinatie, ")
        sSQL.Append("	id_institutie, institutie, ")
        sSQL.Append("	id_institutie_sursa, institutie_sursa, ")
        sSQL.Append("	id_institutie_destinatie, institutie_destinatie ")
        sSQL.Append("from v_VersionHistory ")
        If Len(Trim(filter)) > 0 Then
            sSQL.Append("where " + filter)
        End If

        sSQL.Append(" order by DateOfMovement desc ")

        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL.ToString, ds2, New String() {"dt2"})

        Return ds2
    End Function

    ''' <summary>
    ''' Turns the row count from VersionNo into a marker string. For example, three matching rows
    ''' give "***" and none give an empty string.
    ''' </summary>
    Public Shared Function HasVersion(numar_national As String) As String
        Dim vers As String

        Dim count As Integer = VersionNo(numar_national)

        vers = GetVersion(count)

        Return vers
    End Function

    Public Shared Function GetVersion(versionCount As Integer) As String
        Return New String("*"c, versionCount)
    End Function
    Public Shared Function VersionNo(numar_national As String) As Integer
        Dim ConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

        Dim ds2 As New DataSet("ds2")

        Dim sSQL As New StringBuilder

        ' Because the match uses LIKE, any % or _ in numar_national acts as a wildcard. A Nothing
        ' argument is sent as an empty string.
        sSQL.Append("select * from v_VersionActionLog where NumarNational like @NumarNational")

        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL.ToString, ds2, New String() {"dt2"}, _
                              New SqlParameter("@NumarNational", If(numar_national, String.Empty)))
        Return ds2.Tables(0).Rows.Count
    End Function
    ''' <summary>
    ''' Batch form of VersionNo that runs one grouped query for the whole list. It matches with IN,
    ''' so values are compared exactly rather than as LIKE patterns. An empty list returns an empty
    ''' dictionary without a query. A value with no rows is absent from the result rather than
    ''' mapped to 0.
    ''' </summary>
    Public Shared Function VersionNos(numar_nationalList As List(Of String)) As Dictionary(Of String, Integer)
        ' cache version numbers for each numar national
        Dim dictVersionNumbers As New Dictionary(Of String, Integer)

        If numar_nationalList.Count <> 0 Then

            Dim ConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
            Dim ds2 As New DataSet("ds2")

            Dim sSQL As New StringBuilder
            Dim parameters As New List(Of SqlParameter)

            sSQL.Append("SELECT count(*),NumarNational FROM v_VersionActionLog where NumarNational IN(")
            ' Each entry gets its own parameter, so two entries produce "IN(@p0,@p1)"; entries
            ' that are Nothing are sent as empty strings.
            For i As Integer = 0 To numar_nationalList.Count - 1
                If i <> 0 Then sSQL.Append(",")
                sSQL.AppendFormat("@p{0}", i)
                parameters.Add(New SqlParameter("@p" & i, If(numar_nationalList(i), String.Empty)))
            Next
            sSQL.Append(") GROUP BY NumarNational")

            SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL.ToString, ds2, New String() {"dt2"}, parameters.ToArray())
            If ds2.Tables.Count <> 0 AndAlso ds2.Tables(0).Rows.Count <> 0 Then
                Dim key As String
                For i As Integer = 0 To ds2.Tables(0).Rows.Count - 1
                    key = ds2.Tables(0).Rows(i).Item(1).ToString

                    ' Column 1 holds NumarNational and column 0 the count. GROUP BY already gives
                    ' one row per value, and ContainsKey keeps Add from failing on a repeated key.
                    If Not dictVersionNumbers.ContainsKey(key) Then
                        dictVersionNumbers.Add(key, CInt(ds2.Tables(0).Rows(i).Item(0)))
                    End If

                Next
            End If
        End If
        Return dictVersionNumbers
    End Function

    ''' <summary>
    ''' Builds one counting SELECT per input row, joins them with UNION ALL and runs them as a
    ''' single batch; dt must have id_version_action and id_dosar columns. An empty dt skips the
    ''' query and returns a new empty DataTable.
    ''' </summary>
    Public Shared Function GetVersionNo(dt As DataTable) As DataTable
        Dim ds2 As New DataSet("ds2")

        If dt.Rows.Count <> 0 Then
            Dim ConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

            Dim i As Integer
            Dim id_version_action As String
            Dim sSQL As New StringBuilder
            For i = 0 To dt.Rows.Count - 1
                If i > 0 Then
                    sSQL.Append(vbNewLine + " UNION ALL " + vbNewLine)
                End If

                id_version_action = dt.Rows(i).Item("id_version_action").ToString

                ' An id_version_action of -1 counts every v_Version_Dosar row for that id_dosar.
                ' Any other value counts only rows with a smaller id_version_action; for example,
                ' id_dosar 10 with id_version_action 5 counts rows for 10 whose ids are below 5.
                If id_version_action = "-1" Then
                    sSQL.AppendFormat(" SELECT count(*) as nr, {0} as id_dosar,-1 as id_version_action FROM v_Version_Dosar with(nolock) where id_dosar ={0} ", dt.Rows(i).Item("id_dosar").ToString)
                Else
                    sSQL.AppendFormat(" SELECT count(*) as nr, {0} as id_dosar,{1} as id_version_action FROM v_Version_Dosar with(nolock) where id_dosar ={0} and id_version_action < {1} ", dt.Rows(i).Item("id_dosar").ToString, id_version_action)
                End If
            Next

            SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL.ToString, ds2, New String() {"dt2"})
        End If

        Return CType(IIf(ds2.Tables.Count > 0, ds2.Tables(0), New DataTable()), DataTable)
    End Function
End Class
