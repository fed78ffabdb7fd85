using Microsoft.VisualBasic.CompilerServices;

namespace zalvaLin
{
    /// <summary>
    /// A standard module: members are reached without an instance.
    /// </summary>
    [StandardModule]
    public sealed class Demo
    {
        /// <summary>
        /// Sample values to pass to the obmezaProcessOCR constructors.
        /// </summary>
        private static object _Key = "YOUR_SUBSCRIPTION_KEY";

        private static object _Extremo = "https://westeurope.api.cognitive.microsoft.com/vision/v3.2";
        
        public static object Key => _Key;
        
        public static object Extremo => _Extremo;
    }
}
