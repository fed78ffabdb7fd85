/*
 * Describes the environment a server runs in, using settable flags and free text.
 */
namespace Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
{
    public interface IServerInformationResponse
    {
        /// <summary>
        /// This is the only read-only property, so whatever implements the interface decides its
        /// value.
        /// </summary>
        bool AttentionRequired { get; }

        bool RunningInAServerOS { get; set; }

        bool RunningInIIS { get; set; }

        bool RunningInApache { get; set; }

        bool RunningInTerminalServer { get; set; }

        bool RunningInRDP { get; set; }

        bool RunningInCitrix { get; set; }

        string OtherData { get; set; }
    }
}
