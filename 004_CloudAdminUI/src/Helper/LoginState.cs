using System.Windows.Forms;

using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;

namespace CloudAdminUI.Helper
{
    /// <summary>
    /// Only NormalLogon is fixed at 0. The other members take the values 1 to 5 in declaration
    /// order.
    /// </summary>
    public enum LoginState
    {
        NormalLogon = 0,
        EvalLicenseExpired,
        LicenseExpired,
        HostNotAllowed,
        ErrorVerifyTimeBomb,        // SECURITYALERT
        ErrorModulesNotFound        // SECURITYALERT
    }
}
