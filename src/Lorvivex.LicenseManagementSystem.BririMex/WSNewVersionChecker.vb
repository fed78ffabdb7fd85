Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

''' <summary>
''' Asks the licence service for the last update of the agent.
''' </summary>
Public Class WSNewVersionChecker

    ''' <summary>
    ''' Nothing when there is none or the service cannot be reached.
    ''' </summary>
    Public Function GetNewVersionData() As POCOAgentupdates
        Dim Factory As New ServiceFactory
        Try
            Dim Service = Factory.CreateMasterLicensesWebservice
            Dim Result As POCOAgentupdates = Service.GetLastUpdateAgent
            Factory.CloseAndDispose(Service)
            Return Result
        Catch ex As Exception
            Console.WriteLine("No se ha podido contactar con el servidor de licencias: " & ex.Message)
            Return Nothing
        End Try
    End Function

End Class
