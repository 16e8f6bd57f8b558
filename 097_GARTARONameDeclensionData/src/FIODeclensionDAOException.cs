/*
 * Wraps declension DAO failures, keeping the original exception as the inner exception.
 */
using System;

namespace GARTARO.NameDeclension.Data {
    class FIODeclensionDAOException: Exception {
        internal FIODeclensionDAOException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
