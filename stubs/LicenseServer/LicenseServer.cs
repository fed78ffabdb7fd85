// Stand-in for the licence web service (IMasterLicensesWebservice of 021), which is in no part.
// It listens on 127.0.0.1 only and refuses every call: no licence file, no login, every request
// denied. The agent's MasterLicensesWebservice setting points at it.
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Lorvivex.LicenseManagementSystem.ServiceLayerContract;
using Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts;
using Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main;

namespace LicenseServer
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, UseSynchronizationContext = false)]
    public class RefusingLicenseService : IMasterLicensesWebservice
    {
        public const string DefaultAddress = "http://127.0.0.1:47811/MasterLicensesWebservice.svc";
        public const string Refusal = "Servidor de licencias de pruebas: operación denegada";

        /// <summary>Starts the service at the address given; Close the host to stop it.</summary>
        public static ServiceHost Start(string address)
        {
            ServiceHost host = new ServiceHost(new RefusingLicenseService(), new Uri(address));
            host.AddServiceEndpoint(typeof(IMasterLicensesWebservice), new BasicHttpBinding { HostNameComparisonMode = HostNameComparisonMode.Exact }, "");
            host.Open();
            return host;
        }

        public static void Main(string[] args)
        {
            ServiceHost host = Start(args.Length > 0 ? args[0] : DefaultAddress);
            Console.WriteLine("Licence service stand-in (refuses every call) at " + host.BaseAddresses[0]);
            if (Console.IsInputRedirected)
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            Console.ReadLine();
            host.Close();
        }

        private static POCOResponseToRequest Denied()
        {
            return new POCOResponseToRequest { HasBeenAcepted = false, HasBeenDelayed = false, ShortDescription = Refusal, LongDescription = Refusal };
        }

        public byte[] GetLicenseFile(POCOComputers Computers, POCOVersions Agents) { return null; }
        public IEnumerable<POCODisplaylistsview> GetDisplayLists() { return new List<POCODisplaylistsview>(); }
        public POCOClients RecoveryClientData(POCOClients Client, POCOUsers CurrentUser) { return null; }
        public IEnumerable<POCOComputers> GetComputersByClientCIF(POCOClients Client) { return new List<POCOComputers>(); }

        public IEnumerable<POCOResponseToRequest> MakeRequests(POCOComputers Computer, POCOUntrustedclients Untrustedclient, IEnumerable<POCORequests> RequestList)
        {
            List<POCOResponseToRequest> result = new List<POCOResponseToRequest>();
            foreach (POCORequests request in RequestList ?? new List<POCORequests>())
                result.Add(Denied());
            return result;
        }

        public POCODistributors LoginDistributor(POCODistributors Distributor) { return null; }
        public POCOAdminlorvivex LoginAdmin(POCOAdminlorvivex Administrator) { return null; }
        public AgentServiceConfiguration Ping(Ping PingInformation) { return null; }
        public POCOResponseToRequest MainRequestAgent(RequestFromAgentInformation RequestData, POCOUntrustedclients UntrustedClient) { return Denied(); }
        public string BackwardcompatibilityProcess(POCOComputers Computer, List<string> OldIdUniques, int VersionId, int ModeId, int AgentId, string ExtraData) { return Refusal; }
        public byte[] SearchPackagesForPrinting(POCOAdminlorvivex Administrator, string Cif, int idProduct, string ClientName) { return null; }
        public void SetPackageAsPrinted(POCOAdminlorvivex Administrator, int IdPackage, DateTime? sendToClientDate) { throw new FaultException(Refusal); }
        public bool CheckService() { return true; }
        public bool LoginClient(POCOClients pocoUser) { return false; }
        public POCOAgentupdates GetLastUpdateAgent() { return null; }
        public List<string> GetServiceStatus(POCOAdminlorvivex user) { return new List<string>(); }
        public void ComputerChangeIdUnique(string oldIdUnique, string newIdUnique, POCOUsers currentUser) { throw new FaultException(Refusal); }
    }
}
