using System.Collections.Generic;

namespace gartaro.datamart
{
	/// <summary>
	/// The data mart as the property exchange (Обмен_данных_экспозиции_КМ) sees it.
	/// </summary>
	public interface IExposure_client
	{
		Имущество_для_экспозиции_digest GetExposureAssetDigestsOrderedBy_ID_Object(Процедура_над_должником процедура_над_должником, string after_ID_Object = null, int max_portion_size = 100);
		Client.BaseResponse StoreExposureAssets(string id_MProcedure, Имущество_для_экспозиции имущество);
		void StoreExposureDocument(string id_MProcedure, Документ_для_экспозиции_на_загрузку документ);
		void DeleteExposureDocuments(string id_MProcedure, string ID_Object, List<string> filename_документов);
	}

	/// <summary>
	/// The data mart client.
	/// </summary>
	public interface IClient : IExposure_client
	{
	}
}
