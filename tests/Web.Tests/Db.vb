Imports System.Data
Imports System.Data.SqlClient

' The tests share one site and one database: they run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' The tests' own reads and writes in the courts database (through the SQL Server stand-in): the
' data a job starts from, what it left, and the cleaning after.
Public Module Db
    Public ReadOnly ConnectionString As String = "Data Source=127.0.0.1,1433;Initial Catalog=ecris_cdms_2007;User ID=ecris;Password=ecris;Encrypt=False"

    Public Function Exec(ByVal sql As String) As Integer
        Using c As New SqlConnection(ConnectionString), cmd As New SqlCommand(sql, c)
            c.Open()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function Scalar(ByVal sql As String) As Object
        Using c As New SqlConnection(ConnectionString), cmd As New SqlCommand(sql, c)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Table(ByVal sql As String) As DataTable
        Using c As New SqlConnection(ConnectionString), a As New SqlDataAdapter(sql, c)
            Dim t As New DataTable()
            a.Fill(t)
            Return t
        End Using
    End Function
End Module
