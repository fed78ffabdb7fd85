/*
 * Defines an agent that callers invoke by function name.
 */
using System;
using System.Runtime.InteropServices;

namespace Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
{
    [GuidAttribute("4D427258-17DB-48EB-AE13-AB1F5B65C66E")]
    public interface IAgent
    {
        IResponse InvokeFunction(String FunctionName, ref string[] @params);

        string[] ImplementedFunctions();
    }
}
