''' <summary>
''' Declares a liveness check, a stop request and a running-as-service flag.
''' </summary>
Public Interface IInterCommunication
    Function IsAlive() As Boolean
    Sub StopService()
    ReadOnly Property RunningAsService() As Boolean
End Interface
