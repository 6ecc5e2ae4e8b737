''' <summary>
''' 時間管理クラス
''' </summary>
Public Class TimeKeeper

    ''' <summary>
    ''' 計測時間を格納するStopwatchクラス
    ''' </summary>
    Private ReadOnly Watch As New Stopwatch

    ''' <summary>
    ''' Its Tick raises Periodically every Interval milliseconds while running.
    ''' </summary>
    Private WithEvents Clock As New Timer

    ''' <summary>
    ''' 一定時間ごとに発生するイベント
    ''' </summary>
    Event Periodically(sender As Object, e As EventArgs)

    Event ActuationChanged(sender As Object)

    ''' <summary>
    ''' Only Watch is checked, but Start and Stop switch Watch and Clock together.
    ''' </summary>
    Public ReadOnly Property IsRunning As Boolean
        Get
            Return Watch.IsRunning
        End Get
    End Property

    Property Interval As Integer
        Get
            Return Clock.Interval
        End Get
        Set(value As Integer)
            Clock.Interval = value
        End Set
    End Property
    Public ReadOnly Property ElapsedMilliseconds As Long
        Get
            Return Watch.ElapsedMilliseconds
        End Get
    End Property

    ''' <summary>
    ''' 複数起動を許可する
    ''' </summary>
    Sub Start()
        ' Restart zeroes the elapsed time, so Start while running begins a new measurement and
        ' still raises ActuationChanged.
        Watch.Restart()
        Clock.Start()
        RaiseEvent ActuationChanged(Me)
    End Sub

    ''' <summary>
    ''' 複数停止を許可する
    ''' </summary>
    Sub [Stop]() 'StopはKeyword
        ' Repeated Stop calls do nothing and raise no event; ElapsedMilliseconds keeps its value
        ' until the next Start.
        If IsRunning Then
            Watch.Stop()
            Clock.Stop()
            RaiseEvent ActuationChanged(Me)
        End If
    End Sub

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        ' Passes the timer as sender, not this TimeKeeper.
        RaiseEvent Periodically(sender, e)
    End Sub

End Class
