/*
 * Extends the base response with flags to mark the statement accounted or move to the next.
 */
namespace valvinia.rmyf.bextract.process
{
    public class Response : valvinia.bend.Response
    {
        public bool Отметить_как_учтённую;
        public bool Перейти_к_следующей_выписке;
    }
}
