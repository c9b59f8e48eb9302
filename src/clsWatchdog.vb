''' <summary>
''' Starts a stopwatch at construction and stores a millisecond limit; Dispose does nothing with
''' either.
''' </summary>
Public Class clsWatchdog
    Implements IDisposable
	Private _MaxRunningTime_ms As Integer
	Private _Stopwatch As Stopwatch

	Public Sub New(ByVal MaxRunningTime_ms As Integer)
		_MaxRunningTime_ms = MaxRunningTime_ms
		_Stopwatch = Stopwatch.StartNew()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
	End Sub
End Class
