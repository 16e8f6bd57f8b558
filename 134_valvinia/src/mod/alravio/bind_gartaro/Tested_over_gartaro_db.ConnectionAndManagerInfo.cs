/*
 * Looks up one manager row by INN through the connection given to the constructor, and maps its
 * columns into a manager info object. Queries run through the protected connection field, and
 * Dispose releases nothing, so closing the connection is left to whoever supplied it.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using valvinia.db;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
    public partial class Tested_over_gartaro_db: MarshalByRefObject, IМетоды, IDisposable
        , IМетоды_работы_с_фотографиями
	{
		protected IConnection m_connection;

		private const int MaxFullPathLength = 260;
		/// <summary>
		/// 5242880 bytes is 5 × 1024 × 1024, that is 5 MiB.
		/// </summary>
		private const long MaxManualPhotoFileSizeBytes = 5242880L;

		public Tested_over_gartaro_db( IConnection connection )
		{
			this.m_connection = connection;
		}
		
		public void Dispose()
		{
		}

		private string e( string name )
		{ return m_connection.e( name ); }
		
		public valvinia.mod.alravio.manager.info получить_информацию_об_АУ( string ИНН_АУ )
		{
			var SQLquery =
				@"select 
                m.manager_id,
                m.lastname, m.firstname, m.middlename, m.inn,
                m.sex, m.phone, m.celphone, m.fax, m.email, m.snils,
                m.reception_time_begin, m.reception_time_end,
                m.c_address
            from Manager as m
            where m.inn=@manager_inn
            ;";

			var rows = m_connection.execute_query( SQLquery, 
				new { manager_inn = ИНН_АУ }
			);

			// Zero matches and duplicate INNs both throw, so a caller never receives an arbitrary
			// one of several rows.
			if ( 1 != rows.Count )
				throw new Exception( String.Format( "found {0} Manager rows for inn={1}", rows.Count, ИНН_АУ ) );

			dynamic row = rows[ 0 ];

			// The manager id is turned into a string, and reception times become 24-hour "HH:mm"
			// text, such as 09:30 or 14:00, or stay null when the column is null.
			var result = new valvinia.mod.alravio.manager.info()
			{
				ama_id = row.manager_id.ToString(),
				фамилия = row.lastname,
				имя = row.firstname,
				отчество = row.middlename,
				ИНН = row.inn,
				СНИЛС = row.snils,
				номер_телефона = row.phone,
				номер_мобильного_телефона = row.celphone,
				номер_факса = row.fax,
				email = row.email,
				приемное_время_начало = ( row.reception_time_begin != null ? row.reception_time_begin.ToString( "HH:mm" ) : null ),
				приемное_время_окончание = ( row.reception_time_end != null ? row.reception_time_end.ToString( "HH:mm" ) : null ),
				почтовый_адрес = row.c_address
			};

			return result;
		}
	}
}
