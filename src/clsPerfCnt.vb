' Reads one performance counter on the local machine and keeps a fixed-length history of its
' samples. Create resets the history to histCntMax zeros and opens the counter. Each Update then
' drops the oldest sample, appends a new reading, and maintains a running total for Average and a
' peak for HistMax. If the counter could not be opened, Update still runs and records zeros.
Imports System.Diagnostics

Public Class clsPerfCnt
    Const PC_MACHINE_NAME As String = "."
    ' prop
    Private _pc As PerformanceCounter = Nothing
    Private _histCntMax As Integer = 0
    Private _histMax As Single = 0.0F
    ''' <summary>
    ''' Oldest sample first; Value reads the last one.
    ''' </summary>
    Private _hist As New List(Of Single)()
    ''' <summary>
    ''' Running sum of the samples in _hist, so Average needs no loop.
    ''' </summary>
    Private _ttl As Double = 0.0R


    ' mtd
    Public Function Create(ByVal cate As String, ByVal inst As String, ByVal cnt As String, ByVal histCntMax As Integer) As Boolean
        ' A negative length is treated as zero.
        If histCntMax < 0 Then
            _histCntMax = 0
        Else
            _histCntMax = histCntMax
        End If
        '
        _hist.Capacity = _histCntMax
        _hist.Clear()
        ' Pre-filling with zeros keeps the history full from the start, so Average always divides
        ' by the full length. With length 3 and a first reading of 30, the history is 0, 0, 30 and
        ' Average is 10.
        For i = 0 To _histCntMax - 1
            _hist.Add(0)
        Next
        _histMax = 0.0F
        _ttl = 0.0R
        '
        Dim ex As Exception
        Try
            _pc = CreatePerformanceCounter(cate, inst, cnt)
        Catch ex
            _pc = Nothing
        End Try
        '
        If _pc Is Nothing Then
            Return False
        End If
        Return True
    End Function
    Public Sub Update()
        Dim val As Single
        ' A sample is removed only once the history is full. With a length of 0, the second
        ' condition keeps just the latest sample instead of letting the list grow.
        If Me.HistCount >= _histCntMax AndAlso Me.HistCount > 0 Then
            val = _hist(0)
            _ttl = _ttl - val
            _hist.RemoveAt(0)
        End If
        If _pc IsNot Nothing Then
            ' A rate counter's first NextValue returns 0, since it needs two readings. Under Mono an
            ' idle processor can read a little below 0, which no colour can show.
            val = Math.Max(0.0F, _pc.NextValue())
        Else
            val = 0.0F
        End If
        _hist.Add(val)
        ' The peak only rises; only Create resets it.
        If _histMax < val Then
            _histMax = val
        End If
        _ttl = _ttl + val
    End Sub

    ' mtd - create
    Private Function CreatePerformanceCounter(ByVal cate As String, ByVal inst As String, ByVal cnt As String) As PerformanceCounter
        Dim rst As PerformanceCounter = Nothing
        Dim ex As Exception
        Try
            ' Category, counter and instance are each checked before constructing. Any exception
            ' yields Nothing, which Create reports as False.
            If PerformanceCounterCategory.Exists(cate, PC_MACHINE_NAME) Then
                If PerformanceCounterCategory.CounterExists(cnt, cate, PC_MACHINE_NAME) Then
                    If New PerformanceCounterCategory(cate, PC_MACHINE_NAME).GetInstanceNames().Contains(inst) Then
                        rst = New PerformanceCounter(cate, cnt, inst, PC_MACHINE_NAME)
                    End If
                End If
            End If
        Catch ex
            rst = Nothing
        End Try
        Return rst
    End Function

    ' mtd : current
    Public Overridable ReadOnly Property Value As Single
        Get
            Dim val As Single
            Try
                ' Last throws on an empty list, which reads as 0 here; HistValue likewise gives 0
                ' for an index out of range.
                val = _hist.Last()
            Catch ex As Exception
                val = 0.0F
            End Try
            Return val
        End Get
    End Property
    ' mtd : history
    Public Overridable ReadOnly Property HistValue(n As Integer) As Single
        Get
            Dim val As Single
            Try
                val = _hist(n)
            Catch ex As Exception
                val = 0.0F
            End Try
            Return val
        End Get
    End Property
    Public Overridable ReadOnly Property HistMax As Single
        Get
            Dim val As Single
            Try
                val = _histMax
            Catch ex As Exception
                val = 0.0F
            End Try
            Return val
        End Get
    End Property
    Public Overridable ReadOnly Property Average As Single
        Get
            Dim val As Single
            Try
                val = If(_hist.Count > 0, CSng(_ttl / _hist.Count), 0.0F)
            Catch ex As Exception
                val = 0.0F
            End Try
            Return val
        End Get
    End Property
    Public ReadOnly Property HistCount As Integer
        Get
            Return _hist.Count
        End Get
    End Property
End Class
