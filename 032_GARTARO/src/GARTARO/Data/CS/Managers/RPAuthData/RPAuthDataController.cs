/*
 * Shows the credentials dialog for the postal service and converts the stored secrets on the way
 * in and out. EditRPAuthData decrypts the stored values into a form model, runs FormRPAuthData
 * modally with an RPAuthDataExternal, and on OK encrypts the edited values again. Encrypt and
 * Decrypt both use the same Rijndael setup, so a value written by one can be read by the other.
 */
namespace GARTARO.Data.CS.Managers.RPAuthData
{
    using System;
    using System.IO;
    using System.Security.Cryptography;
    using System.Text;
    using System.Windows.Forms;
    using OBVEVO.Domain.Manager;

    /// <summary>
    /// Контроллер данных сервиса "Отправка"
    /// </summary>
    public class RPAuthDataController
    {
        public ManagerRPAuthData EditRPAuthData(ManagerRPAuthData model, IRPAuthBridge bridge, IWin32Window owner = null, bool isShortMode = false, bool isShowDocsButton = true)
        {
            var formModel = new FormRPAuthDataModel();
            if (model != null)
            {
                // In short mode, Login, Password and Token stay empty in the form, and on OK they
                // are not encrypted. When model is null, none of the assignments run, so both
                // flags keep the model defaults.
                if (!isShortMode)
                {
                    formModel.Login = model.Login;
                    formModel.Password = string.IsNullOrEmpty(model.Password) ? string.Empty : Decrypt(model.Password);
                    formModel.Token = string.IsNullOrEmpty(model.Token) ? string.Empty : Decrypt(model.Token);
                }
                formModel.ApiId = model.ApiId;
                formModel.ApiToken = string.IsNullOrEmpty(model.ApiToken) ? string.Empty : Decrypt(model.ApiToken);
                formModel.IsShortMode = isShortMode;
                formModel.IsShowDocButton = isShowDocsButton;
            }
            var external = new RPAuthDataExternal(formModel, bridge);

            using (var view = new FormRPAuthData(external))
            {
                // ShowDialog returns OK only after RPAuthDataExternal.Save sets it. Any other
                // result returns the caller's original object unchanged.
                if (view.ShowDialog(owner) == DialogResult.OK)
                {
                    if (!isShortMode)
                    {
                        external.Model.Password = string.IsNullOrEmpty(external.Model.Password) ? string.Empty : Encrypt(external.Model.Password);
                        external.Model.Token = string.IsNullOrEmpty(external.Model.Token) ? string.Empty : Encrypt(external.Model.Token);
                    }

                    external.Model.ApiId = external.Model.ApiId;
                    external.Model.ApiToken = string.IsNullOrEmpty(external.Model.ApiToken) ? string.Empty : Encrypt(external.Model.ApiToken);

                    return external.Model;
                }
                else
                {
                    return model;
                }
            }
        }

        internal static string Encrypt(string text)
        {
            var inputBuffer = Encoding.UTF8.GetBytes(text);

            using (var ms = new MemoryStream())
            {
                var rj = Rijndael();
                // Closing the CryptoStream writes the final padded block. The result is read
                // afterwards; MemoryStream.ToArray still works once the stream is closed. A 6-byte
                // input is padded to 16 bytes, which becomes 24 Base64 characters.
                using (var cs = new CryptoStream(ms, rj.CreateEncryptor(rj.Key, rj.IV), CryptoStreamMode.Write))
                {
                    cs.Write(inputBuffer, 0, inputBuffer.Length);
                    cs.Close();
                }
                return Convert.ToBase64String(ms.ToArray());
            }
        }

        internal static string Decrypt(string text)
        {
            // Input that is not valid Base64 throws here. Data encrypted under a different key or
            // IV typically fails with a padding error when the stream closes.
            var inputBuffer = Convert.FromBase64String(text);

            using (var ms = new MemoryStream())
            {
                var rj = Rijndael();
                using (var cs = new CryptoStream(ms, rj.CreateDecryptor(rj.Key, rj.IV), CryptoStreamMode.Write))
                {
                    cs.Write(inputBuffer, 0, inputBuffer.Length);
                    cs.Close();
                }

                return Encoding.UTF8.GetString(ms.ToArray());
            }
        }

        private static Rijndael Rijndael()
        {
            // Both methods build the cipher here with the same key and IV on every call. That is
            // why encryption in one session can be reversed in another.
            var rj = RijndaelManaged.Create();
            var rgbIV = Encoding.ASCII.GetBytes("IV_PLACEHOLDER00");
            var rgbKey = Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_0123456789ABCDEF");
            rj.Key = rgbKey;
            rj.IV = rgbIV;
            return rj;
        }
    }
}
