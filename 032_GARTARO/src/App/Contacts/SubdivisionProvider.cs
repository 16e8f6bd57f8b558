/*
 * Sends a query string to a Client set up once with a URL and license token, and maps each item it
 * returns into a SubdivisionInfo holding its id, name and code.
 */
using System.Collections.Generic;
using System.Linq;
using gartaro.valvinia.rvps;
using OBVEVO.Domain.PassportDocument;

namespace App.Contacts
{
    class PassportsService
    {
        readonly Client _subdivisionClient;

        public PassportsService(string url, string token)
        {
            _subdivisionClient = new Client(url);
            _subdivisionClient.license_token = token;
        }

        public IEnumerable<SubdivisionInfo> GetSubdivisions(string streamId)
        {
            var subdivisions = _subdivisionClient.Запросить_список_подходящих_подразделений_по_строке(streamId);

            // A null reply from the client yields an empty sequence, so callers never receive
            // null.
            return subdivisions?.Select(s => new SubdivisionInfo { Id = s.id_Subdivision, Name = s.Наименование, Code = s.Код_подразделения }) ?? Enumerable.Empty<SubdivisionInfo>();
        }   
        
    }
}
