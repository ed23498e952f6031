' Replacement for the logger of the EAI_Utils library, which can't be had. It hands each line on
' to log4net, configured in its plainest form so that the lines appear on the console.
Public Class clsLog4Net

    Shared Sub New()
        log4net.Config.BasicConfigurator.Configure()
    End Sub

    Public Sub LogInfo(ByVal message As String)
        log4net.LogManager.GetLogger(GetType(clsLog4Net)).Info(message)
    End Sub

End Class
