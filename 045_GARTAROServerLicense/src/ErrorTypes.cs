/*
 * Maps six-digit error code strings from the license server to the Types enum. GetErrorTypeByCode
 * rebuilds the dictionary on every call and searches it for an exact key match.
 */
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.ServerLicense
{
    public class ErrorTypes
    {
        /// <summary>
        /// Members take the implicit values 0 to 17 in declaration order. Lookup goes through the
        /// string keys below, so reordering members changes their numeric values but not the code
        /// mapping.
        /// </summary>
        public enum Types 
        {
            LIMIT_WP,
            LIMIT_AU,
            BLOCKED_WP,
            BLOCKED_CONTRACT,
            END_TRIAL_PERIOD,
            ERROR_VALIDATE_TECHSUPPORT,
            NOT_FOUND_PAIDINFO,
            ERROR_EDITION,
            ERROR_PARSE_REQUEST,
            ALREADY_EXIST_TRIAL_FOR_MANAGER,
            ALREADY_EXIST_TRIAL_FOR_PLACE,
            ALREADY_EXIST_TRIAL_FOR_CONTRACT,
            WORKPLACE_FIND_IN_KEYS,
            EMAIL_ALREADY_EXIST_IN_TRIAL,
            LIMIT_TRANSFER_COUNT,
            NOT_VALID_TRIAL_DISTRIB_VERSION,
            SUBSCRIPTION_EXPIRED,
            INCORRECT_CODE
        }

        /// <summary>
        /// The getter returns a newly built dictionary on every access. No instance is kept between
        /// calls.
        /// </summary>
        static Dictionary<string, Types> ErrorTypesDict
        {
            get
            {
                return new Dictionary<string, Types>()
                {
                    {"000001", Types.LIMIT_WP},
                    {"000002", Types.LIMIT_AU},
                    {"000003", Types.BLOCKED_WP},
                    {"000004", Types.BLOCKED_CONTRACT},
                    {"000005", Types.END_TRIAL_PERIOD},
                    {"000006", Types.ERROR_VALIDATE_TECHSUPPORT},
                    {"000007", Types.NOT_FOUND_PAIDINFO},
                    {"000008", Types.ERROR_EDITION},
                    {"000009", Types.ERROR_PARSE_REQUEST},
                    {"000010", Types.ALREADY_EXIST_TRIAL_FOR_MANAGER},
                    {"000011", Types.ALREADY_EXIST_TRIAL_FOR_PLACE},
                    {"000012", Types.ALREADY_EXIST_TRIAL_FOR_CONTRACT},
                    {"000013", Types.WORKPLACE_FIND_IN_KEYS},
                    {"000014", Types.EMAIL_ALREADY_EXIST_IN_TRIAL},
                    {"000015", Types.LIMIT_TRANSFER_COUNT},
                    {"000016", Types.NOT_VALID_TRIAL_DISTRIB_VERSION},
                    {"000017", Types.SUBSCRIPTION_EXPIRED},
                    {"000018", Types.INCORRECT_CODE}
                };
            }
        }

        public static Types GetErrorTypeByCode(string code)
        {
            // This is a linear scan with ordinal string equality. If nothing matches, including a
            // null code, FirstOrDefault yields a default pair whose Value is default(Types), which
            // is LIMIT_WP, so "999999" returns LIMIT_WP.
            return ErrorTypesDict.Where(x => x.Key == code).FirstOrDefault().Value;
        }
    }
}
