' Declares the fields of a partial page class deriving from PageBase, including a top menu
' control, two CSQL_sql handles and report and parameter values.
Imports Microsoft.VisualBasic
Imports CVDate
Imports System.Data.SqlClient
Partial Public Class AdminRAPParametrii
    Inherits PageBase

    ''' <summary>
    ''' WithEvents lets this class handle the menu control's events through Handles clauses.
    ''' </summary>
    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected rs, rsc As CSQL_sql
    Protected id_raport As Int32
    Protected nume_camp, valoare_implicita, descriere, obligatoriu, conditia As Object
    Protected id_parametru As Int32
    Protected nidx As Int32
    Protected oidx As String

    Protected nume_raport, tip_input As Object
    Protected str_sql_cnt As String
    Protected numar_inregistrari As Integer
    Protected rc, lc, lv, fr As Object

End Class
