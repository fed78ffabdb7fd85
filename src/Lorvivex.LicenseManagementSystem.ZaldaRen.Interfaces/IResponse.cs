/*
 * Defines the result of an agent call: a flag, a code and text, string arrays and license details.
 */
using System.Runtime.InteropServices;

namespace Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
{
    [GuidAttribute("4C9DA69A-AC09-4D09-B152-B6A1D83D367E")]
    public interface IResponse
    {
        bool Response { get; set; }

        EnumResponseCode Code { get; set; }

        string Reason { get; set; }

        string Message { get; set; }

        string AdditionalData { get; set; }

        string[] Data { get; set; }


        string[] Value { get; set; }

        string ExpireDate { get; set; }

        EnumlicenseType LicenseType { get; set; }

        EnumProductMode ProductMode { get; set; }

        /// <summary>
        /// This property is read-only, so clients can only change the count by adding values
        /// through AddDataValue.
        /// </summary>
        int DataValuesCount { get; }

        /// <summary>
        /// This method is hidden from COM, so COM clients can only read the pairs through
        /// DataValuesCount and GetDataValue.
        /// </summary>
        [ComVisible(false)]
        void AddDataValue(string data, string value);

        string[] GetDataValue(int index);
    }
}
