// The report sections that both report variants (legal entities and individuals) share stand in
// GARTARO.Data.CS's report models; the individuals' model classes name them without a namespace.
global using IOtherData = GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings.IOtherData;
global using СведенияОСтоимости = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСтоимости;
global using СведенияОСтоимостиИГ = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСтоимостиИГ;
global using СведенияОСубсидиарке = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке;
global using СудебноеДело = GARTARO.Data.CS.ManagerProcedure.Report.Models.СудебноеДело;
global using Страхование = GARTARO.Data.CS.ManagerProcedure.Report.Models.Страхование;
global using СведенияОФинансовомАнализе = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОФинансовомАнализе;
global using СведенияОТекущихТребованияхКредиторов = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОТекущихТребованияхКредиторов;
global using Собрания = GARTARO.Data.CS.ManagerProcedure.Report.Models.Собрания;
global using Собрание = GARTARO.Data.CS.ManagerProcedure.Report.Models.Собрание;
global using Специалист = GARTARO.Data.CS.ManagerProcedure.Report.Models.Специалист;
global using СведенияОРеестреТребованийКредиторов = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОРеестреТребованийКредиторов;
global using СРО = GARTARO.Data.CS.ManagerProcedure.Report.Models.СРО;
global using СведенияОбОставлении = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОбОставлении;
