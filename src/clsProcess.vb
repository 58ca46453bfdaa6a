' Connects processor-time sampling to three views that all read one shared clsProTime: a text
' value, a history graph and a clsSpeana-based view. clsProTime opens the "% Processor Time"
' counter for one processor or for the total. Create opens that counter and Update adds samples,
' while the views only read them. The views work on a fixed 0 to 100 scale in whole percentages,
' coloured from green through yellow to red.
Imports System.Diagnostics ' performance

Public Class clsProInfo
    ' prop
    Private _pt As clsProTime
    Private _val As clsPTVal
    Private _gra As clsPTGra
    Private _spe As clsPTSpe

    ' constructor
    Public Sub New()
        ' The same instance goes to every view, so they all show the same samples.
        _pt = New clsProTime()
        _val = New clsPTVal(_pt)
        _gra = New clsPTGra(_pt)
        _spe = New clsPTSpe(_pt)
    End Sub

    ' prop
    Public ReadOnly Property ProTime As clsProTime
        Get
            Return _pt
        End Get
    End Property
    Public ReadOnly Property Value As clsPTVal
        Get
            Return _val
        End Get
    End Property
    Public ReadOnly Property Graph As clsPTGra
        Get
            Return _gra
        End Get
    End Property
    Public ReadOnly Property Speana As clsPTSpe
        Get
            Return _spe
        End Get
    End Property

End Class

Public Class clsProTime
    Inherits clsPerfCnt

    Private Const PC_CATEGORY_PROCESSOR As String = "Processor"
    Private Const PC_CATEGORY_PROCESSOR_INFORMATION As String = "Processor Information"
    Private Const PC_COUNTER_NAME As String = "% Processor Time"
    Private Const PC_INSTANCE_PREFIX As String = "0,"
    Private Const PC_INSTANCE_TOTAL As String = "_Total"

    Public Const INSTANCE_TOTAL As Integer = -1

    ' mtd
    Public Shadows Function Create(ByVal instNum As Integer, ByVal histCntMax As Integer) As Boolean
        Dim inst As String
        ' -1 selects the "_Total" instance; any other number becomes the instance name, so 2 reads
        ' instance "2".
        If instNum = INSTANCE_TOTAL Then
            inst = PC_INSTANCE_TOTAL
        Else
            inst = instNum.ToString()
        End If
        Dim rst As Boolean
        rst = MyBase.Create(PC_CATEGORY_PROCESSOR, inst, PC_COUNTER_NAME, histCntMax)
        ' Falls back to the "Processor Information" category, whose instance names take a "0,"
        ' prefix, so processor 2 becomes "0,2" and the total becomes "0,_Total". The failed first
        ' attempt has already reset the history, and this call resets it again.
        If Not rst Then
            rst = MyBase.Create(PC_CATEGORY_PROCESSOR_INFORMATION, PC_INSTANCE_PREFIX + inst, PC_COUNTER_NAME, histCntMax)
        End If
        Return rst
    End Function

    ' mtd
    Public ReadOnly Shadows Property Value As Integer
        Get
            ' Converting the Single to Integer rounds to the nearest whole number, with halves
            ' going to even, so 37.6 reads as 38.
            Return MyBase.Value
        End Get
    End Property
    Public ReadOnly Shadows Property HistValue(n As Integer) As Integer
        Get
            Return MyBase.HistValue(n)
        End Get
    End Property

End Class

Public Class clsPTGra
    Inherits clsGraph

    Private _pc As clsProTime

    Public Sub New(ByVal pc As clsProTime)
        ' The graph draws only the data line, not the average line.
        MyBase.DrawAverage = False 'Not Average Bar
        _pc = pc
    End Sub

    Protected Overrides ReadOnly Property _data(n As Integer) As Integer
        Get
            ' Points come straight from the rounded history, so the graph has as many points as
            ' the history holds.
            Return _pc.HistValue(n)
        End Get
    End Property

    Protected Overrides ReadOnly Property _dataCount As Integer
        Get
            Return _pc.HistCount()
        End Get
    End Property

    Protected Overrides ReadOnly Property _scaleMax As Integer
        Get
            ' Readings are percentages, so the full rectangle height stands for 100.
            Return 100
        End Get
    End Property

    Protected Overrides Function _getColor(ByVal v As Integer, ByVal m As Integer, ByVal br As Integer) As Color
        Return clsColor.Brightness(clsColor.GradationGYR(v, m), br)
    End Function
End Class

Public Class clsPTSpe
    Inherits clsSpeana

    Private _pc As clsProTime

    Public Sub New(ByVal pc As clsProTime)
        ' These settings go to clsSpeana; this class supplies only the current rounded reading,
        ' the scale of 100 and the colour ramp.
        MyBase.PeekKeep = True
        MyBase.Increase = True
        MyBase.Decrease = False
        MyBase.Direction = EDIR.VERTICAL
        _pc = pc
    End Sub

    Protected Overrides ReadOnly Property _value As Integer
        Get
            Return _pc.Value
        End Get
    End Property

    Protected Overrides ReadOnly Property _scaleMax As Integer
        Get
            Return 100
        End Get
    End Property

    Protected Overrides Function _getColor(ByVal v As Integer, ByVal m As Integer, ByVal br As Integer) As Color
        Return clsColor.Brightness(clsColor.GradationGYR(v, m), br)
    End Function
End Class

Public Class clsPTVal
    Inherits clsValue

    Const SCALE_MAX As Integer = 100
    Const DATA_UNIT As String = "%"

    Private _pc As clsProTime

    Public Sub New(ByVal pc As clsProTime)
        _pc = pc
    End Sub

    Protected Overrides ReadOnly Property _fontMaxString As String
        Get
            ' The formatted form of the scale maximum, "100%".
            Return "100" + DATA_UNIT
        End Get
    End Property

    Protected Overrides ReadOnly Property _value As Integer
        Get
            Return _pc.Value
        End Get
    End Property

    Protected Overrides ReadOnly Property _scaleMax As Integer
        Get
            ' SCALE_MAX is 100, so values are graded as a percentage.
            Return SCALE_MAX
        End Get
    End Property

    Protected Overrides Function _getColor(ByVal v As Integer, ByVal m As Integer, ByVal br As Integer) As Color
        Return clsColor.Brightness(clsColor.GradationGYR(v, m), br)
    End Function

    Protected Overrides Function _format(ByVal v As Integer) As String
        ' For example, 42 becomes "42%".
        Return v.ToString() + DATA_UNIT
    End Function
End Class
