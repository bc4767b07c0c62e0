' Holds a period of optional years, months and days, tied to an execution ID through its base
' class. GetValuesFromControls reads the values from three text boxes, and SetValuesToControls
' writes them back, so a form can round-trip them. ToString and ToStringForProb render the period
' as HTML fragments. HasValue decides whether those fragments show the parts or a single dash.
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls

<Serializable()> _
Public Class ExecutionPeriod
    Inherits ExecutionBaseObject

    ''' <summary>
    ''' Nothing marks a part that was left empty or could not be parsed as a Short.
    ''' </summary>
    Private _days As Short?
    Private _months As Short?
    Private _years As Short?

    ''' <summary>
    ''' The execution ID goes straight to the base constructor, and all three parts start as
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal executionID As Long)
        MyBase.new(executionID)
    End Sub

    Public Sub New()
        MyBase.new()
    End Sub


    Public ReadOnly Property HasValue() As Boolean
        Get
            ' True when at least one part is set; when all three are Nothing, both formatters
            ' output just a dash.
            HasValue = _years.HasValue OrElse _months.HasValue OrElse _days.HasValue
        End Get

    End Property

    Public Property Days() As Short?

        Get
            Return _days
        End Get

        Set(ByVal value As Short?)
            _days = value
        End Set

    End Property

    Public Property Months() As Short?

        Get
            Return _months
        End Get

        Set(ByVal value As Short?)
            _months = value
        End Set

    End Property

    Public Property Years() As Short?

        Get
            Return _years
        End Get

        Set(ByVal value As Short?)
            _years = value
        End Set

    End Property

    ''' <summary>
    ''' A missing day count yields an empty string rather than Nothing.
    ''' </summary>
    Public Function GetDaysAsString() As String
        If _days.HasValue Then
            GetDaysAsString = _days.Value.ToString
        Else
            GetDaysAsString = String.Empty
        End If


    End Function

    Public Function GetMonthsAsString() As String
        If _months.HasValue Then
            GetMonthsAsString = _months.Value.ToString

        Else
            GetMonthsAsString = String.Empty

        End If

    End Function

    Public Function GetYearsAsString() As String

        If _years.HasValue Then
            GetYearsAsString = _years.Value.ToString
        Else
            GetYearsAsString = String.Empty
        End If

    End Function

    Public Overrides Function ToString() As String
        Dim str As String = ""
        If HasValue Then

            If Years.HasValue Then
                str += "Ani: &nbsp; &nbsp;<strong>" & Years.Value & "</strong>"

            End If
            ' The separator check looks at the text built so far, not at the next part. So with
            ' years 2, no months and days 5, two separator runs end up between the years and days
            ' parts.
            If Not String.IsNullOrEmpty(str) Then
                str += "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
            End If
            If Months.HasValue Then
                str += "Luni: &nbsp; &nbsp;<strong>" & Months.Value & "</strong>"
            End If

            ' With months set but no days, this leaves the separator trailing at the end of the
            ' output.
            If Not String.IsNullOrEmpty(str) Then
                str += "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
            End If
            If Days.HasValue Then
                str += "Zile: &nbsp; &nbsp;<strong>" & Days.Value & "</strong>"
            End If
        Else
            str = "-"

        End If

        ToString = str

    End Function

    ''' <summary>
    ''' Shorter variant with unbolded labels and two-space separators, using the same separator
    ''' logic as ToString.
    ''' </summary>
    Public Function ToStringForProb() As String
        Dim str As String = ""
        If HasValue Then

            If Years.HasValue Then
                str += "Ani:" & Years.Value

            End If
            If Not String.IsNullOrEmpty(str) Then
                str += "&nbsp;&nbsp;"
            End If
            If Months.HasValue Then
                str += "Luni:" & Months.Value
            End If

            If Not String.IsNullOrEmpty(str) Then
                str += "&nbsp;&nbsp;"
            End If
            If Days.HasValue Then
                str += "Zile:" & Days.Value
            End If
        Else
            str = "-"

        End If

        ToStringForProb = str

    End Function

    ''' <summary>
    ''' Missing parts become blank text; set values reach Text through implicit Short-to-String
    ''' conversion.
    ''' </summary>
    Public Sub SetValuesToControls(ByRef yearCnt As TextBox, ByRef monthCnt As TextBox, ByRef dayCnt As TextBox)

        If _years.HasValue Then
            yearCnt.Text = _years.Value
        Else
            yearCnt.Text = ""
        End If

        If _months.HasValue Then
            monthCnt.Text = _months.Value
        Else
            monthCnt.Text = ""

        End If

        If _days.HasValue Then
            dayCnt.Text = _days.Value
        Else
            dayCnt.Text = ""

        End If


    End Sub

    Public Sub GetValuesFromControls(ByRef yearCnt As TextBox, ByRef monthCnt As TextBox, ByRef dayCnt As TextBox)
        Dim valueCopy As Short = 0

        ' TryParse only validates here; valueCopy is discarded and CShort parses the text again.
        ' Text such as "abc", or "40000", which exceeds Short range, fails TryParse and sets the
        ' part to Nothing.
        If (Not String.IsNullOrEmpty(yearCnt.Text)) AndAlso Short.TryParse(yearCnt.Text, valueCopy) Then
            _years = CShort(yearCnt.Text)
        Else
            _years = Nothing
        End If

        If (Not String.IsNullOrEmpty(monthCnt.Text)) AndAlso Short.TryParse(monthCnt.Text, valueCopy) Then
            _months = CShort(monthCnt.Text)
        Else
            _months = Nothing
        End If


        If (Not String.IsNullOrEmpty(dayCnt.Text)) AndAlso Short.TryParse(dayCnt.Text, valueCopy) Then
            _days = CShort(dayCnt.Text)
        Else
            _days = Nothing
        End If

    End Sub
End Class
