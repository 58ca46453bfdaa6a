' Samples processor usage from a Windows performance counter for one numbered processor or the
' total, and keeps a fixed-length sliding history of whole percentages. The constructor finds the
' counter by trying the Processor category first and then Processor Information. It fills the
' history with zeros. Each Update reads the counter, or 0 when none was found, drops the oldest
' entry and appends the new one, so index 0 of the indexer is the oldest sample and Power is the
' newest.
Imports System

Public Class clsCPUInfo

        ''' <summary>
        ''' Passing this as instNum selects the "_Total" instance instead of a numbered processor.
        ''' </summary>
        Public Const INSTANCE_TOTAL As Integer = -1

        Private Const PC_MACHINE_NAME As String = "."
        Private Const PC_CATEGORY_PROCESSOR As String = "Processor"
        Private Const PC_CATEGORY_PROCESSOR_INFORMATION As String = "Processor Information"
        Private Const PC_COUNTER_NAME As String = "% Processor Time"
        ''' <summary>
        ''' Processor Information instance names take this prefix, so instNum 3 looks up instance
        ''' "0,3".
        ''' </summary>
        Private Const PC_INSTANCE_PREFIX As String = "0,"
        Private Const PC_INSTANCE_TOTAL As String = "_Total"


        Private _pc As Diagnostics.PerformanceCounter

        Private _histMax As Integer
        Private _hist As List(Of Integer)

        Public Sub New(ByVal instNum As Integer, ByVal histMax As Integer)

            Dim inst As String
            If instNum = INSTANCE_TOTAL Then
                inst = PC_INSTANCE_TOTAL
            Else
                inst = instNum.ToString()
            End If

            _pc = Nothing
            Try

                _pc = CreatePerformanceCounter(PC_CATEGORY_PROCESSOR, inst)

                If _pc Is Nothing Then
                    ' Reached only when the Processor category, its counter or its instance is
                    ' missing, which CreatePerformanceCounter reports as Nothing.
                    _pc = CreatePerformanceCounter(PC_CATEGORY_PROCESSOR_INFORMATION, PC_INSTANCE_PREFIX + inst)

                End If

            Catch ex As Exception
                _pc = Nothing
            End Try

            _histMax = histMax
            _hist = New List(Of Integer)
            ' A negative histMax makes this Capacity assignment throw ArgumentOutOfRangeException.
            _hist.Capacity = _histMax

            _hist.Clear()
            ' The history starts full of zeros, so HistCount equals histMax from the start and
            ' each Update replaces rather than grows.
            For i = 0 To _histMax - 1
                _hist.Add(0)
            Next

        End Sub

        Public Sub Update()

            Dim p As Integer
            If Not _pc Is Nothing Then
                ' CInt rounds the float reading to the nearest integer, with halves going to the
                ' even value.
                p = CInt(_pc.NextValue())
            Else
                p = 0
            End If

            If HistCount >= _histMax Then
                _hist.RemoveAt(0)
            End If
            _hist.Add(p)

        End Sub

        Public ReadOnly Property Power As Integer
            Get

                If HistCount > 0 Then
                    Return _hist.Last()
                Else
                    Return 0
                End If

            End Get

        End Property

        Default Public ReadOnly Property HistPower(ByVal n As Integer) As Integer
            Get
                ' Out-of-range indexes return 0, the same value as an unsampled slot.
                If n >= 0 And n < HistCount Then
                    Return _hist(n)
                Else
                    Return 0
                End If
            End Get
        End Property

        Public ReadOnly Property HistCount As Integer
            Get
                Return _hist.Count()
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when the category, the counter or the instance is absent, or when any of
        ''' the lookups throws.
        ''' </summary>
        Private Function CreatePerformanceCounter(ByVal cate As String, ByVal inst As String) As Diagnostics.PerformanceCounter

            Dim result As Diagnostics.PerformanceCounter = Nothing

            Try

                If Diagnostics.PerformanceCounterCategory.Exists(cate, PC_MACHINE_NAME) = True Then

                    If Diagnostics.PerformanceCounterCategory.CounterExists(PC_COUNTER_NAME, cate, PC_MACHINE_NAME) = True Then

                        If Diagnostics.PerformanceCounterCategory.InstanceExists(inst, cate) = True Then
                            result = New Diagnostics.PerformanceCounter(cate, PC_COUNTER_NAME, inst, PC_MACHINE_NAME)
                        End If

                    End If

                End If

            Catch ex As Exception
                result = Nothing
            End Try

            Return result

        End Function

End Class
