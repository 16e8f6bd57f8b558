/*
 * Kinds of organisation a request is addressed to. The FileName attribute on each member gives the
 * template's base name and extension, and DirectoryPathHelper appends the procedure and person
 * postfix between them. For example, Administration with RD and Spouse becomes "admin_RD_s.html".
 * Only the member's attribute matters for the path, not its name or numeric value.
 */
using GARTARO.Documents.Utils;
using System.Runtime.CompilerServices;

namespace GARTARO.Documents.Domain
{
  public enum RegulationOrgType
  {
    /// <summary>
    /// None carries no attribute, so its file name is the postfix alone with no extension: RD plus
    /// Spouse gives "_RD_s".
    /// </summary>
    None = 0,

    [FileName("admin", ".html")]
    Administration,

    [FileName("bki", ".html")]
    BKI,

    [FileName("bti", ".html")]
    BTI,

    [FileName("ckki", ".html")]
    CKKI,

    [FileName("commersant", ".html")]
    Commersant,

    [FileName("debtor", ".html")]
    Debtor,

    [FileName("depositary", ".html")]
    Depositary,

    /// <summary>
    /// EGRN_FULL and EGRN are separate templates: "egrn_full…" and "egrn…".
    /// </summary>
    [FileName("egrn_full", ".html")]
    EGRN_FULL,

    [FileName("egrn", ".html")]
    EGRN,

    [FileName("employer", ".html")]
    Employer,

    [FileName("gibdd", ".html")]
    GIBDD,

    [FileName("gims", ".html")]
    GIMS,

    [FileName("gostehnadzor", ".html")]
    Gostehnadzor,

    [FileName("ifns", ".html")]
    IFNS,

    [FileName("lombard", ".html")]
    Lombard,

    [FileName("nsis", ".html")]
    NSIS,

    [FileName("rosavia", ".html")]
    Rosavia,

    [FileName("rosgvardia", ".html")]
    Rosgvardia,

    [FileName("rosimuschestvo", ".html")]
    Rosimuschestvo,

    [FileName("rospatent", ".html")]
    Rospatent,

    [FileName("rosreestr", ".html")]
    Rosreestr,

    [FileName("securities", ".html")]
    SecuritiesRegistrator,

    [FileName("sfr", ".html")]
    SFR,

    [FileName("ssp", ".html")]
    SSP,

    [FileName("szn", ".html")]
    SZN,

    [FileName("uvm", ".html")]
    UVM,

    [FileName("zags", ".html")]
    ZAGS,

  }
}
