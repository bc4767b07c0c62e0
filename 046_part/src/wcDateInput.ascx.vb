' Collects a date from three text boxes, date_z for the day, date_l for the month and date_a for
' the year, and exposes it as a Date, a nullable Date and dd/MM/yyyy strings. The private _date
' field is the shared state. The dDate setter writes it and fills the boxes, and isValidStrict
' reads the boxes back into it. OnLoad calls isValidStrict on every request, so later reads see
' the posted values. A Date of Nothing (Date.MinValue) stands for no date throughout. OnPreRender
' wires the boxes, date_imgcal and date_hidden to client functions and appends any caller-supplied
' scripts.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class _controls_wcDateInput
    Inherits UserControl
    Implements IwcDateInput

    ''' <summary>
    ''' Current date of the control, or Nothing when there is none. Only isValidStrict, dDate and
    ''' sDate assign it.
    ''' </summary>
    Private _date As Date

    ''' <summary>
    ''' Plain fields are not kept in ViewState, so callers must set these scripts again on each
    ''' request before PreRender.
    ''' </summary>
    Private _OnKeyDownClientScript As String = String.Empty
    Private _OnChangeClientScript As String = String.Empty

    ' Properties
    Public ReadOnly Property dayText() As String
        Get
            ' Drops a leading zero from a typed day, so "07" gives "7". A single "0" is returned
            ' unchanged because of the length check.
            If ((Me.date_z.Text.Length > 1) And Me.date_z.Text.StartsWith("0")) Then
                Return Me.date_z.Text.Replace("0", "")
            End If
            Return Me.date_z.Text
        End Get
    End Property

    Public ReadOnly Property monthText() As String
        Get
            If ((Me.date_l.Text.Length > 1) And Me.date_l.Text.StartsWith("0")) Then
                Return Me.date_l.Text.Replace("0", "")
            End If
            Return Me.date_l.Text
        End Get
    End Property

    Public ReadOnly Property yearText() As String
        Get
            If ((Me.date_a.Text.Length > 1) And Me.date_a.Text.StartsWith("0")) Then
                Return Me.date_a.Text.Replace("0", "")
            End If
            Return Me.date_a.Text
        End Get
    End Property

    ''' <summary>
    ''' Runs isValidStrict only to refresh _date. Its result is ignored, so invalid boxes leave
    ''' _date as it was.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The posted boxes give dDate, so a postback that does not validate them (paging, sorting)
        ' still reads the date they show.
        Me.isValidStrict()
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)

        ' When the control is disabled, no client handlers are attached.
        If Me.Enabled Then
            Dim strDataId As String = Me.date_a.ClientID
            ' Cutting the last two characters from the year box's client id gives the prefix that
            ' the client functions join with the '_z', '_l' and '_a' suffixes passed to them.
            strDataId = strDataId.Remove(Me.date_a.ClientID.Length - 2, 2)
            Me.date_z.Attributes.Add("onkeyup", "onkeyup_date();")
            ' The caller's key-down script runs after the built-in handler in the same attribute.
            Me.date_z.Attributes.Add("onkeydown", "onkeydown_date();" & Me.OnKeyDownClientScript)
            Me.date_l.Attributes.Add("onkeyup", "onkeyup_date();")
            Me.date_l.Attributes.Add("onkeydown", "onkeydown_date();" & Me.OnKeyDownClientScript)
            Me.date_a.Attributes.Add("onkeyup", "onkeyup_date();")
            Me.date_a.Attributes.Add("onkeydown", "onkeydown_date();" & Me.OnKeyDownClientScript)
            Me.date_imgcal.Attributes.Add("onclick", "javascript:setTxtDate('" & strDataId & "','_z','_l','_a');")
            Me.date_hidden.Attributes.Add("onchange", "javascript:displayMYY('" & strDataId & "','_z', '_l', '_a');" & Me.OnChangeClientScript)

            ' The boxes get a change handler only when a caller script exists. That handler
            ' refreshes the date first and then runs the script.
            If Not String.IsNullOrEmpty(Me.OnChangeClientScript) Then
                Me.date_z.Attributes.Add("onchange", "refreshDate('" & strDataId & "','_z', '_l', '_a');" & Me.OnChangeClientScript)
                Me.date_l.Attributes.Add("onchange", "refreshDate('" & strDataId & "','_z', '_l', '_a');" & Me.OnChangeClientScript)
                Me.date_a.Attributes.Add("onchange", "refreshDate('" & strDataId & "','_z', '_l', '_a');" & Me.OnChangeClientScript)
            End If
        End If
    End Sub

    ' Metodi Pubblici
    Public Function isEmpty() As Boolean
        If Me.date_a.Text.Equals(String.Empty) OrElse Me.date_l.Text.Equals(String.Empty) OrElse Me.date_z.Text.Equals(String.Empty) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when all three boxes are empty, unlike isEmpty.
    ''' </summary>
    Public Function isEmptyStrict() As Boolean
        If Me.date_a.Text.Equals(String.Empty) AndAlso Me.date_l.Text.Equals(String.Empty) AndAlso Me.date_z.Text.Equals(String.Empty) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when each filled box holds a day (1-31), a month (1-12) or a four-digit year, so a
    ''' partial date such as month and year passes; three filled boxes must make a real date.
    ''' </summary>
    Public Function isValid() As Boolean
        Dim z, l, a As Integer
        ' An empty day passes; "32" or "abc" fails.
        If Not (Me.date_z.Text.Equals(String.Empty) OrElse (Integer.TryParse(Me.date_z.Text, z) AndAlso z >= 1 AndAlso z <= 31)) Then Return False
        If Not (Me.date_l.Text.Equals(String.Empty) OrElse (Integer.TryParse(Me.date_l.Text, l) AndAlso l >= 1 AndAlso l <= 12)) Then Return False
        If Not (Me.date_a.Text.Equals(String.Empty) OrElse (Integer.TryParse(Me.date_a.Text, a) AndAlso a >= 1000 AndAlso a <= 9999)) Then Return False
        ' Partial dates stop at isEmpty. Only three filled boxes reach isValidStrict, which also
        ' updates _date.
        Return Me.isEmpty() OrElse Me.isValidStrict()
    End Function

    ''' <summary>
    ''' True when all three boxes are empty or together make a real date. The boxes' date becomes
    ''' the one dDate returns (Nothing when they are empty).
    ''' </summary>
    Public Function isValidStrict() As Boolean Implements IwcDateInput.isValidStrict
        If Me.isEmptyStrict() Then
            Me._date = Nothing
            Return True
        End If
        Dim z, l, a As Integer
        If Not (Integer.TryParse(Me.date_z.Text, z) AndAlso Integer.TryParse(Me.date_l.Text, l) AndAlso Integer.TryParse(Me.date_a.Text, a)) Then Return False
        ' DaysInMonth rejects impossible days. For 29/2/2023 it returns 28, so the result is False
        ' and _date keeps its old value.
        If a < 1000 OrElse a > 9999 OrElse l < 1 OrElse l > 12 OrElse z < 1 OrElse z > Date.DaysInMonth(a, l) Then Return False
        Me._date = New Date(a, l, z)
        Return True
    End Function

    Public Sub Clear()
        Me.date_z.Text = String.Empty
        Me.date_l.Text = String.Empty
        Me.date_a.Text = String.Empty
    End Sub
    Public Property dDate() As Date Implements IwcDateInput.dDate
        Set(ByVal value As Date)
            Me._date = value
            ' Assigning Nothing or Date.MinValue clears all three boxes instead of showing 1/1/1.
            If Me._date = Nothing Then
                Me.date_z.Text = String.Empty
                Me.date_l.Text = String.Empty
                Me.date_a.Text = String.Empty
            Else
                ' The Integer-to-String conversion writes no leading zero, so 5 March shows "5"
                ' and "3".
                Me.date_z.Text = Me._date.Day
                Me.date_l.Text = Me._date.Month
                Me.date_a.Text = Me._date.Year
            End If
        End Set
        Get
            Return Me._date
        End Get
    End Property

    Public Property sDate() As String
        Set(ByVal value As String)
            ' Tries dd/MM/yyyy first, then dd.MM.yyyy. For example, "07.03.2024" fails the first
            ' pattern and matches the second, so the boxes show 7, 3 and 2024.
            If (Not Date.TryParseExact(value, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Me._date)) Then
                If (Not Date.TryParseExact(value, "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Me._date)) Then
                    Me.dDate = Nothing
                End If
            End If
            ' A failed parse leaves _date at its default, so this assignment clears the boxes.
            Me.dDate = Me._date
        End Set
        Get
            If (Me.dDate = Nothing) Then
                Return String.Empty
            End If
            ' Without a culture argument, '/' becomes the current culture's date separator, unlike
            ' ValueStr.
            Return Me.dDate.ToString("dd/MM/yyyy")
        End Get
    End Property

    Public Property ValueStr() As String Implements IwcDateInput.ValueStr
        Get
            ' Uses dd/MM/yyyy with the invariant culture, which the setter accepts. An unset
            ' date gives an empty string.
            If (Me.dDate = Nothing) Then
                Return String.Empty
            End If
            Return Me.dDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            Me.sDate = value
        End Set
    End Property

    Public Property Value() As Date Implements IwcDateInput.Value
        Get

            Return Me.dDate

        End Get
        Set(ByVal value As Date)
            Me.dDate = value
        End Set
    End Property

    Public Property ValueN() As Date? Implements IwcDateInput.ValueN
        Get
            Dim val As Date? = Nothing
            ' An unset date becomes a null Date? rather than Date.MinValue.
            If (Me.dDate <> Nothing) Then
                val = Me.dDate
            End If
            Return val
        End Get
        Set(ByVal value As Date?)
            If value.HasValue Then
                Me.dDate = value
            Else
                Me.dDate = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property HasValue() As Object Implements IwcDateInput.HasValue
        Get
            ' And evaluates both sides, so isValidStrict always runs and refreshes _date. A valid,
            ' non-empty set of boxes gives True, returned boxed as Object.
            Dim myRet As Boolean = Me.isValidStrict() And (Not Me.isEmptyStrict())
            Return myRet

        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            ' If the value was never set, it defaults to True. ViewState keeps it across
            ' postbacks.
            Return IIf(IsNothing(Me.ViewState("ENABLED")), True, Me.ViewState("ENABLED"))
        End Get
        Set(ByVal value As Boolean)
            ' Only the three boxes are disabled; OnPreRender reads the stored value to skip the
            ' client wiring.
            Me.date_z.Enabled = value
            Me.date_l.Enabled = value
            Me.date_a.Enabled = value
            Me.ViewState("ENABLED") = value
        End Set
    End Property

    Public Property OnKeyDownClientScript() As String
        Get
            Return _OnKeyDownClientScript
        End Get
        Set(ByVal value As String)
            _OnKeyDownClientScript = value
        End Set
    End Property

    Public Property OnChangeClientScript() As String
        Get
            Return _OnChangeClientScript
        End Get
        Set(ByVal value As String)
            _OnChangeClientScript = value
        End Set
    End Property

End Class
