using GARTARO.Documents.Domain;
using System;
using System.Runtime.CompilerServices;

namespace GARTARO.Documents.Utils
{
  internal static class DirectoryPathHelper
  {
    internal static string GetFolderName(this PersonTypeFolder personType)
    {
      // Members without the attribute, such as None, give an empty folder name, so Path.Combine
      // leaves that level out.
      return personType.GetFolderAttribute()?.FolderName ?? string.Empty;
    }

    internal static string GetFolderName(this ProcedureTypeFolder procedureType)
    {
      return procedureType.GetFolderAttribute()?.FolderName ?? string.Empty;
    }

    #region GetFileName
    /* ======================================================================================
         * 1. Все файлы html.
         * 2. Связка вида "запрос_folder{_postfix}", где:
         *    1) folder - bankType или orgType или procedureType 
         *    + personType (Например, администрация получает запросы от конкретной личности и о процедуре в целом,
         *                  что может выглядеть в папке как personType/procedureType (Debtor/RD))
         *    2) postfix:  _s(pouse) или _c(hild) или _u(nion) - для обозначения каталогов spouses или child
         *  Например, для администрации на запрос по персоне имя файла будет выглядеть как:
         *   "admin_RI_s.html" - для запроса по супругу в процедурах RI / UD;
         *   "admin_RD_c.html" - для запроса по ребенку в процедурах RD;
         * ======================================================================================
    */
    internal static string GetFileName(this RegulationOrgType regulationOrgType, string postfix = "")
    {
      return GetFileNameInternal(regulationOrgType, postfix);
    }

    internal static string GetFileName(this BankRequestType bankRequestType, string postfix = "")
    {
      return GetFileNameInternal(bankRequestType, postfix);
    }

    internal static string GetFileName(this BankRequestType bankRequestType, 
      ProcedureTypeFolder procedureType,
      PersonTypeFolder personType)
    {
      return GetFileName(bankRequestType, GetPostfix(procedureType, personType));
    }

    internal static string GetFileName(this RegulationOrgType orgType,
      ProcedureTypeFolder procedureType,
      PersonTypeFolder personType)
    {
      return GetFileName(orgType, GetPostfix(procedureType, personType));
    }
    
    /// <summary>
    /// The parameter is the postfix joined after an underscore. Example: "admin" with "RI_s" gives
    /// "admin_RI_s.html".
    /// </summary>
    private static string GetFileNameInternal(this Enum val, string prefix = "")
    {
      var attr = val.GetFileAttribute();

      var fileName = attr?.FileName ?? string.Empty;
      var fileNameWithPostfix = fileName;

      if (!string.IsNullOrEmpty(prefix))
        fileNameWithPostfix += $"_{prefix}";

      // Without the attribute the result is only the postfix, such as "_RD", with no extension.
      return $"{fileNameWithPostfix}{attr?.Exstension}";
    }
    #endregion

    #region Postfixes
    /// <summary>
    /// Any combination of two or more flags maps to "_u", matching the shared union folder.
    /// </summary>
    internal static string GetPostfix(this PersonTypeFolder personType)
    {
      switch (personType)
      {
        case PersonTypeFolder.Spouse:
          return "_s";

        case PersonTypeFolder.Child:
          return "_c";

        case PersonTypeFolder.DebtorSpouse:
        case PersonTypeFolder.DebtorChild:
        case PersonTypeFolder.SpouseChild:
        case PersonTypeFolder.DebtorSpouseChild:
          return "_u";

        case PersonTypeFolder.None:
        default:
          return string.Empty;
      }
    }

    internal static string GetPostfix(this ProcedureTypeFolder procedureType)
    {
      return GetFolderName(procedureType);
    }

    /// <summary>
    /// Procedure folder name comes first, then the person suffix. Example: RD and Child give "RD" +
    /// "_c" = "RD_c".
    /// </summary>
    internal static string GetPostfix(ProcedureTypeFolder procedureType, PersonTypeFolder personType)
    {
      return procedureType.GetPostfix() + personType.GetPostfix();
    }
    #endregion
  }
}
