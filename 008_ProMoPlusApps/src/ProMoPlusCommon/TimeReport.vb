Namespace Global.ProMoPlus.Common

    ''' <summary>
    ''' Measures a step: created with "Using New TimeReport(stepName, logger)", it logs the start
    ''' and, when disposed, the time the step took, at debug level.
    ''' </summary>
    Public NotInheritable Class TimeReport
        Implements IDisposable

        Private ReadOnly _stepName As String
        Private ReadOnly _logger As NLog.Logger
        Private ReadOnly _watch As Stopwatch = Stopwatch.StartNew()

        Public Sub New(stepName As String, logger As NLog.Logger)
            _stepName = stepName
            _logger = logger
            _logger?.Debug("-> {0}", _stepName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _watch.Stop()
            _logger?.Debug("<- {0} ({1} ms)", _stepName, _watch.ElapsedMilliseconds)
        End Sub

    End Class

End Namespace
