''' <summary>
''' Contract for a schedulable job with an enabled flag, run interval, next execution time and a
''' message event.
''' </summary>
Public Interface ILorvivexTask
    Sub DoWork(forceExecution As Boolean)
    Function ShouldExecute() As Boolean

    Property ExecuteOnFirstRun As Boolean
    Property Enabled As Boolean
    Property IntervalInMinutes As Double
    Property NextExecutionTime As Date?

    Event ShowMessage(sender As Object, message As String)
End Interface
