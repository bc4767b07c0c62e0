''' <summary>
''' Keeps a growable, zero-based list of untyped values in an array that can be read and written by
''' index, appended to with Add and shrunk with Delete. The array starts with one empty slot, which
''' the first Add fills instead of growing the array. Count goes up with each accepted write.
''' StartIndex and StopIndex return the array bounds for looping.
''' </summary>
Public Class CFlatList
    Private DataPtr
    Public IsStatic
    Private Count

    Public Sub New()
        ReDim DataPtr(0)
        IsStatic = 1
        Count = 0
    End Sub

    ''' <summary>
    ''' Reading outside the bounds returns an empty string instead of failing. Writing past the
    ''' upper bound grows the array to that index and keeps existing values, while an index below
    ''' the lower bound is ignored. Every accepted write adds one to Count, even when it overwrites.
    ''' </summary>
    Default Public Property Data(ByVal Index)
        Get
            If Index < LBound(DataPtr, 1) Or Index > UBound(DataPtr, 1) Then
                Data = ""
            Else
                If IsStatic Then
                    Data = DataPtr(Index)
                Else
                    Data = DataPtr(Index)
                End If
            End If
        End Get
        Set(ByVal value)
            If Index < LBound(DataPtr, 1) Then
            ElseIf Index > UBound(DataPtr, 1) Then
                ReDim Preserve DataPtr(Index)
                If IsStatic Then
                    DataPtr(Index) = value
                Else
                    DataPtr(Index) = value
                End If
            ElseIf IsStatic Then
                DataPtr(Index) = value
            Else
                DataPtr(Index) = value
            End If
            If Index >= LBound(DataPtr, 1) Then Count = Count + 1
        End Set
    End Property

    Public Sub Add(ByVal Value)
        ' The first Add reuses the constructor's empty slot: on a new list, Add("a") stores at 0,
        ' then Add("b") grows the array to index 1.
        If Count = 0 And UBound(DataPtr, 1) >= 0 Then
            DataPtr(UBound(DataPtr, 1)) = Value
        Else
            ReDim Preserve DataPtr(UBound(DataPtr, 1) + 1)
            If IsStatic Then
                DataPtr(UBound(DataPtr, 1)) = Value
            Else
                DataPtr(UBound(DataPtr, 1)) = Value
            End If
        End If
        Count = Count + 1
    End Sub

    Public Function StartIndex()
        StartIndex = LBound(DataPtr, 1)
    End Function

    Public Function StopIndex()
        StopIndex = UBound(DataPtr, 1)
    End Function

    ''' <summary>
    ''' Later items move down one place and the last slot is dropped; Count is left as it was.
    ''' </summary>
    Public Sub Delete(ByVal Index)
        Dim i
        If Index < LBound(DataPtr, 1) Or Index > UBound(DataPtr, 1) Then
        Else
            For i = Index To UBound(DataPtr, 1) - 1
                DataPtr(i) = DataPtr(i + 1)
            Next
            ReDim Preserve DataPtr(UBound(DataPtr, 1) - 1)
        End If
    End Sub

End Class
