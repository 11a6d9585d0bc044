using System.Windows.Forms;

using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;

namespace CloudAdminUI.Helper
{
    /// <summary>
    /// Only NormalLogon is fixed at 0. The other members take the values 1 to 6 in declaration
    /// order; the names after TmpLicenseOk are other names of earlier values.
    /// </summary>
    public enum LoginState
    {
        NormalLogon = 0,
        EvalLicenseExpired,
        LicenseExpired,
        HostNotAllowed,
        ErrorVerifyTimeBomb,        // SECURITYALERT
        ErrorModulesNotFound,       // SECURITYALERT
        // Names the two login copies use: an expired evaluation licence that may still run is
        // TmpLicenseOk; the others name the states above.
        TmpLicenseOk,
        LicenseOk = NormalLogon,
        OK = NormalLogon,
        Error = ErrorVerifyTimeBomb,
        TimeBombInvalid = ErrorVerifyTimeBomb,
        TimeBombEvaluationExpired = EvalLicenseExpired,
        TimeBombExpired = LicenseExpired
    }
}
