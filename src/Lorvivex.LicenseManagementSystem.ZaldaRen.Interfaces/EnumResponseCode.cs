/*
 * Gives each result an agent can report a number from 0 to 14, then adds more names for these
 * numbers. Because the extra names add no new values, a caller can't tell apart names that share a
 * number; for example, LoginFailed and OperationUnauthorized are both 7. ToString on such a value
 * may return any of the names it shares.
 */
using System.Runtime.InteropServices;

namespace Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
{
    [GuidAttribute("E96019C7-EC4F-412E-8B74-0B98654E8971")]
    public enum EnumResponseCode
    {
        /// <summary>
        /// Because this member is 0, default(EnumResponseCode) and an unset Code both mean
        /// NothingValue, OK and ReplyToCaller.
        /// </summary>
        NothingValue = 0,
        IOFail = 1,
        UnauthorizedAccess = 2,
        WebserviceTimeOut = 3,
        AgentNotFound = 4,
        ProblemSerializingLicenseFile = 5,
        ThisFileIsNotForMe = 6,
        Unauthorized = 7,
        OperationGranted = 8,
        CancelledByUser = 9,
        WebOperations = 10,
        NotImplementedRequest = 11,
        PreactivatedKeyRejected = 12,
        LicenseFileNotFound = 13,
        YouHaveNotRights = 14,

        /// <summary>
        /// The agent's names for the same codes; each keeps the number of the name above it.
        /// </summary>
        OK = NothingValue,
        ReplyToCaller = NothingValue,
        IOError = IOFail,
        WriteToFileFailed = IOFail,
        UnauthorizedAccessException = UnauthorizedAccess,
        UnathorizedAccessToDiskOperation = UnauthorizedAccess,
        WebserviceFailed = WebserviceTimeOut,
        ConnectionToServerFail = WebserviceTimeOut,
        SecurityError = AgentNotFound,
        SoapExceptionProblemSerializing = ProblemSerializingLicenseFile,
        FileCheckFailIntegrity = ProblemSerializingLicenseFile,
        LicenseFileNotForMe = ThisFileIsNotForMe,
        FileIsNoForMe = ThisFileIsNotForMe,
        /// <summary>
        /// In a switch, cases for two names that share a value, such as this and LoginFailed, are
        /// duplicate labels and don't compile.
        /// </summary>
        OperationUnauthorized = Unauthorized,
        LoginFailed = Unauthorized,
        FileCheckPassed = OperationGranted,
        OperationCancelledByUser = CancelledByUser,
        OperationCanceled = CancelledByUser,
        WebOperationDelayed = WebOperations,
        CantExecuteAndUserNeedToDecide = WebOperations,
        OperationNotImplemented = NotImplementedRequest,
        FunctionDoesNotExist = NotImplementedRequest,
        PreactivateKeyRejected = PreactivatedKeyRejected,
        FileCheckFailAccessDenied = PreactivatedKeyRejected,
        FileCheckFailLicenseFileNotFound = LicenseFileNotFound,
        LicenseNotFound = YouHaveNotRights,
        FileCheckFailAccessDeniedForAIdUnique = YouHaveNotRights,
        /// <summary>
        /// This is the third name for 14, after LicenseNotFound and
        /// FileCheckFailAccessDeniedForAIdUnique.
        /// </summary>
        VersionNotFound = YouHaveNotRights
    }
}
