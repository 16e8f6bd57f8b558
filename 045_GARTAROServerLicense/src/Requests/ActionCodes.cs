/*
 * Turns action name strings, the values exposed by Actions, into short hexadecimal codes that
 * LicenseServerClient writes into its error log messages. The first GetCode call builds the
 * name-to-enum map with CreateCodes and caches it in a static field. Each later call then looks up
 * the name and renders the enum's integer value through Format. Names absent from the map are
 * reported as the code of ActionCode.Unknown.
 */
using System.Collections.Generic;

namespace GARTARO.ServerLicense.Requests
{
    internal class ActionCodes
    {
        #region [ Context ]
        /// <summary>
        /// The explicit numbers are what appear in logs. Renumbering a member changes the code
        /// logged for that action. A new action needs a member here and an entry in CreateCodes.
        /// </summary>
        internal enum ActionCode
        {
            #region [ Unknown ]
            /// <summary>
            /// Unknown
            /// </summary>
            Unknown = 0,
            #endregion
            
            /// <summary>
            /// FindContractByMachineInfo
            /// </summary>
            FindContractByMachineInfo = 1,            
            
            GetLicense = 2,

            SendConfirmCode = 3,

            SendConfirmCodeSms = 4,

            SendConfirmCodeSmsTrial = 5,

            VerifyConfirmCodeSmsTrial = 6,

            CheckWorkplaceTrial = 7,

            VerifyConfirmCode = 8,

            VerifyConfirmCodeSms = 9,

            GetDataOfTrialManager = 10,

            GetLicenseManager = 11,
            
            SaveDatabaseId = 12,

            GetDatabase = 13,

            GetAmaVersions = 14,

            GetAmaPGVersions = 15,

            SaveProcedure = 16,

            SendBlockingCode = 17,

            VerifyBlockingCode = 18,

            TransferWorkplace = 19,

            GetCurrentDate = 20,

            SaveDiagnosticInfo = 21,

            GetLicenseParams = 22,

            /// <summary>
            /// 23 is the largest value and is formatted as "0x17".
            /// </summary>
            SaveShortlivedLicenseInfo = 23
        }
        /// <summary>
        /// Null until the first GetCode call, which fills it once. Every later call reuses the same
        /// map.
        /// </summary>
        private static Dictionary<string, ActionCode> codes;
        #endregion [ Context ]


        /// <summary>
        /// Keys are the strings returned by Actions, for example "getLicense". The collection
        /// initializer calls Add, so two Actions properties returning the same string would make
        /// construction throw ArgumentException.
        /// </summary>
        private static Dictionary<string, ActionCode> CreateCodes()
        {
            return new Dictionary<string, ActionCode>()
            {
                { Actions.FindContractByMachineInfo, ActionCode.FindContractByMachineInfo },
                { Actions.GetLicense, ActionCode.GetLicense },
                { Actions.SendConfirmCode, ActionCode.SendConfirmCode },
                { Actions.SendConfirmCodeSms, ActionCode.SendConfirmCodeSms },
                { Actions.SendConfirmCodeSmsTrial, ActionCode.SendConfirmCodeSmsTrial },
                { Actions.VerifyConfirmCodeSmsTrial, ActionCode.VerifyConfirmCodeSmsTrial },
                { Actions.CheckWorkplaceTrial, ActionCode.CheckWorkplaceTrial },
                { Actions.VerifyConfirmCode, ActionCode.VerifyConfirmCode }, 
                { Actions.VerifyConfirmCodeSms, ActionCode.VerifyConfirmCodeSms }, 
                { Actions.GetDataOfTrialManager, ActionCode.GetDataOfTrialManager },
                { Actions.GetLicenseManager, ActionCode.GetLicenseManager },
                { Actions.SaveDatabaseId, ActionCode.SaveDatabaseId },
                { Actions.GetDatabase, ActionCode.GetDatabase },
                { Actions.GetAmaVersions, ActionCode.GetAmaVersions },
                { Actions.GetAmaPGVersions, ActionCode.GetAmaPGVersions },
                { Actions.SaveProcedure, ActionCode.SaveProcedure },
                { Actions.SendBlockingCode, ActionCode.SendBlockingCode },
                { Actions.VerifyBlockingCode, ActionCode.VerifyBlockingCode },
                { Actions.TransferWorkplace, ActionCode.TransferWorkplace },
                { Actions.GetCurrentDate, ActionCode.GetCurrentDate },
                { Actions.SaveDiagnosticInfo, ActionCode.SaveDiagnosticInfo },
                { Actions.GetLicenseParams, ActionCode.GetLicenseParams },
                { Actions.SaveShortlivedLicenseInfo, ActionCode.SaveShortlivedLicenseInfo}
            };
        }

        /// <summary>
        /// Example: GetCode("getLicense") finds ActionCode.GetLicense (2) and returns "0x02".
        /// GetCode("unknownAction") falls back to Unknown and returns "0x00". A null action makes
        /// ContainsKey throw ArgumentNullException.
        /// </summary>
        public static string GetCode(string action)
        {
            if (codes == null)
                codes = ActionCodes.CreateCodes();
            return codes.ContainsKey(action) ? ActionCodes.Format(codes[action]) : ActionCodes.Format(ActionCode.Unknown);
        }

        /// <summary>
        /// X2 pads to at least two uppercase hex digits: 5 gives "0x05" and 23 gives "0x17". Values
        /// above 255 would print more digits.
        /// </summary>
        private static string Format(ActionCode code)
        {
            return string.Format("0x{0:X2}", (int)code);
        }
    }
}
