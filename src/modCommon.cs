/*
 * Holds process-wide static state: a connection error string and one shared clsJolie instance,
 * created when the module initializes.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;

namespace ObteVio
{
    [StandardModule]
        internal sealed class modCommon
        {
            public static string g_ConnectionError;
            public static clsJolie g_Jolie = new clsJolie();

            public static void Bugger(string Title)
            {
            }
        }
}
