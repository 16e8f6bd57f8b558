// The report sections that both report variants (legal entities and individuals) share stand in
// GARTARO.Data.CS's report models; the individuals' model classes name them without a namespace.
global using IOtherData = GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings.IOtherData;
global using СведенияОСтоимости = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСтоимости;
global using СведенияОСубсидиарке = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке;
global using Страхование = GARTARO.Data.CS.ManagerProcedure.Report.Models.Страхование;
global using СРО = GARTARO.Data.CS.ManagerProcedure.Report.Models.СРО;
global using СтоимостьОбъекта = GARTARO.Data.CS.ManagerProcedure.Report.Models.СтоимостьОбъекта;
global using Субсидиарка = GARTARO.Data.CS.ManagerProcedure.Report.Models.Субсидиарка;
