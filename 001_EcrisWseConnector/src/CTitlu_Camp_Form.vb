' Holds a form field label and an error flag, and writes that label into the page's response.
Imports Microsoft.VisualBasic

Public Class CTitlu_Camp_Form

    Public text
    Private _eronat As Boolean
    Private myPage As PageBase


    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        Me.text = ""
        Me.eronat = False
    End Sub

    Public Property eronat() As Boolean
        Get
            Return _eronat
        End Get
        Set(ByVal value As Boolean)
            _eronat = value
        End Set
    End Property

    Public Sub Scrie()
        ' When eronat is set, the text goes out inside a red span; otherwise it is written
        ' unchanged.
        If _eronat Then
            myPage.Response.Write("<span style=""color:red;"">" & text & "</span>")
        Else
            myPage.Response.Write(text)
        End If

    End Sub


End Class
