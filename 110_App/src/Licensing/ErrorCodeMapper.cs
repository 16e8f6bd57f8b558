using System.Collections.Generic;

namespace Licensing
{
    class ErrorCodeMapper
    {
        internal enum ErrorCode
        {
            Code00 = 0,
            Code01 = 1,
            Code02 = 2,
            Code03 = 3,
            Code04 = 4,
            Code05 = 5,
            Code06 = 6,
            Code07 = 7,
            Code08 = 8,
            Code09 = 9,
            Code10 = 10,
            Code11 = 11,
            Code12 = 12,
            Code13 = 13,
            Code14 = 14,
            Code15 = 15,
            Code16 = 16,
            Code17 = 17,
            Code18 = 18,
            Code19 = 19,
            Code20 = 20,
            Code21 = 21,
            Code22 = 22,
            Code23 = 23,
        }

        static Dictionary<string, ErrorCode> _errors;

        private static Dictionary<string, ErrorCode> errorsInit() => new Dictionary<string, ErrorCode>()
        {
            { ResourceKeys.ValidateKey,             ErrorCode.Code01 },
            { ResourceKeys.ActivateKey,             ErrorCode.Code02 },
            { ResourceKeys.DeactivateKey,           ErrorCode.Code03 },
            { ResourceKeys.CheckKey,                ErrorCode.Code04 },
            { ResourceKeys.RefreshKey,              ErrorCode.Code05 },
            { ResourceKeys.RegisterKey,             ErrorCode.Code06 },
            { ResourceKeys.StatusKey,               ErrorCode.Code07 },
            { ResourceKeys.UpdateKey,               ErrorCode.Code08 },
            { ResourceKeys.QueryKey,                ErrorCode.Code09 },
            { ResourceKeys.TrialKey,                ErrorCode.Code10 },
            { ResourceKeys.ReportKey,               ErrorCode.Code11 },
            { ResourceKeys.ProfileKey,              ErrorCode.Code12 },
            { ResourceKeys.LicenseKey,              ErrorCode.Code13 },
            { ResourceKeys.ProductKey,              ErrorCode.Code14 },
            { ResourceKeys.HeartbeatKey,            ErrorCode.Code15 },
            { ResourceKeys.ClientInfoKey,           ErrorCode.Code16 },
            { ResourceKeys.SubmitKey,               ErrorCode.Code17 },
            { ResourceKeys.UploadKey,               ErrorCode.Code18 },
            { ResourceKeys.ReleaseKey,              ErrorCode.Code19 },
            { ResourceKeys.EncryptedLicenseKey,     ErrorCode.Code20 },
            { ResourceKeys.LogKey,                  ErrorCode.Code21 },
            { ResourceKeys.SettingsKey,             ErrorCode.Code22 },
            { ResourceKeys.SessionKey,              ErrorCode.Code23 },
        };

        public static string GetErrorMessage(string hash)
        {
            if (_errors == null)
                _errors = errorsInit();

            if (_errors.ContainsKey(hash))
                return GetErrorMessage(_errors[hash]);

            return GetErrorMessage(ErrorCode.Code00);
        }

        private static string GetErrorMessage(ErrorCode mid)
        {
            string result = string.Format("MID - {0}", (int)mid);
            return result;
        }
    }

}
