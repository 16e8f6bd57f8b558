#define uses_amod_rosa
#define uses_amod_rmyf

using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Activation;
using System.Drawing.Drawing2D;
using System.Windows.Forms;


using log4net;

using torlavan;
using torlavan.models;
using torlavan.models.manager;

using System.Security.Cryptography;

using valvinia.mod.welrinix.bind_gartaro;
using valvinia.mod.bind_gartaro;
using IМетоды = valvinia.mod.welrinix.bind_gartaro.IМетоды;


using valvinia.db;


namespace valvinia.welrinix.test.bind
{
  public partial class Tested_over_gartaro_db :
    MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable
  {
#region методы IМетоды
    public virtual ManagerInfo GetManagerInfo( string managerInn )
    {
      _functionMarker.Mark( MarkType.GetManagerInfo );

      ManagerInfo manager_info = new ManagerInfo(  );

      string select = @"
            select 
                m.manager_id,
                m.lastname,
                m.firstname,
                m.middlename,
                m.inn,
                m.sex,
                m.phone,
                m.celphone,
                m.fax,
                m.email,
                m.snils,
                m.reception_time_begin,
                m.reception_time_end,
                m.c_address,
                m.elrolor_regnum,
                m.memberof,
                m.sro_inn,
	            m.sro_ogrn,
	            m.sro_address,
	            m.shortsro,
                m.sign_image
            from
                Manager as m
            where
                m.inn=@manager_inn
            ;";
      Rows ds = c.execute_query( select
        , new
        {
          manager_inn = managerInn
        }
      );

      if ( 1 != ds.Count )
        throw new Exception( string.Format( "found {0} Manager rows for " +
          "inn={1}", ds.Count, managerInn ) );

      dynamic row = ds[ 0 ];

      string signature = string.Empty;
      if ( row.sign_image != null )
      {
        signature = Convert.ToBase64String( ( byte[] )row.sign_image );
      }

      manager_info.id_manager = row.manager_id.ToString();
      manager_info.ArbitrManagerID = -1;
      manager_info.LastName = NormalizeString(row.lastname);
      manager_info.FirstName = NormalizeString(row.firstname);
      manager_info.MiddleName = NormalizeString(row.middlename);
      manager_info.INN = NormalizeString(row.inn);
      manager_info.SNILS = NormalizeString(row.snils);
      manager_info.efrsbNumber = NormalizeString(row.elrolor_regnum);
      manager_info.email = NormalizeString(row.email);


      // extraParams
      manager_info.ExtraParams = new ManagerExtraParams(  );

      // extraParams.Phone
      manager_info.ExtraParams.Phone = NormalizeString( row.phone );

      // extraParams.Reception_time
      manager_info.ExtraParams.ReceptionHours = new ReceptionHours(  );
      manager_info.ExtraParams.ReceptionHours.Start = NormalizeString( row
        .reception_time_begin != null
          ? row.reception_time_begin.ToString(TimeFormat)
          : ( object )null );
      manager_info.ExtraParams.ReceptionHours.End = NormalizeString( row
        .reception_time_end != null
          ? row.reception_time_end.ToString(TimeFormat)
          : ( object )null );

      // extraParams.Address
      manager_info.ExtraParams.Address = new Address(  );
      manager_info.ExtraParams.Address.WorkAddress = 
        NormalizeString(row.c_address);

      // extraParams.SRO
      manager_info.ExtraParams.SRO = new SRO(  );
      manager_info.ExtraParams.SRO.Name =NormalizeString( row.shortsro ); 
      manager_info.ExtraParams.SRO.FullName =NormalizeString( row.memberof ); 
      manager_info.ExtraParams.SRO.OGRN = NormalizeString( row.sro_ogrn );
      manager_info.ExtraParams.SRO.Inn = NormalizeString( row.sro_inn );
      manager_info.ExtraParams.SRO.Address = 
        NormalizeString( row.sro_address );

      manager_info.ExtraParams.Facsimile = signature;

      return manager_info;
    }
#endregion
  }
}
