/*
 * Shows a fixed dialog that hosts a WebView2 page for editing a DataAboutMessageEfrsbModel, and
 * gives the page this form as its script object. The constructor stores the model and the
 * IEfrsbPostMessage service and applies any optional settings. On Load, the form registers itself
 * for scripting and navigates to the embedded page. The page reads the model and settings as JSON
 * through GetData and GetSettings, and sends the edited model back through OkForm or
 * OkAndGoNextForm; these replace _dataInfo before closing, so callers read the result from
 * GetDataInfo once the dialog returns. Lookups and external actions run on worker tasks and are
 * marshalled back to the UI thread.
 */
using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.AutomationEFRSB.Models;
using Interop.Elrolor.Controller;
using Interop.Elrolor.Model;
using Interop.Instruction;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Common;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Interfaces;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.AutomationEFRSB.Forms
{
    [ComVisible(true)]
    public partial class FormDataAboutMessageEfrsb : Form
    {
        /// <summary>
        /// Resolved through PathHelper.GetPath in the Load handler, so navigation starts only when
        /// the form loads, not when it is constructed.
        /// </summary>
        private const string WEB_FORM_PATH = "dataAboutMessageEfrsb.index.html";

        /// <summary>
        /// Replaced by a new object on OK, so a reference taken before the dialog closes still
        /// points to the model the caller passed in.
        /// </summary>
        private DataAboutMessageEfrsbModel _dataInfo;

        #region конструктор

        /// <summary>
        /// Private, so every outside construction also supplies the service and the model.
        /// </summary>
        private FormDataAboutMessageEfrsb()
        {
            InitializeComponent();
        }

        /// <summary>
        /// efrsbPostMessage must not be null, because SetOwner is called on it at once. When
        /// setting is null, FormSettings keeps its field-initialised default: no hidden buttons,
        /// zero extra height and Instruction_49.
        /// </summary>
        public FormDataAboutMessageEfrsb(DataAboutMessageEfrsbModel dataEfsrb, IEfrsbPostMessage efrsbPostMessage, FormDataAboutMessageEfrsbSetting setting = null) : this()
        {
            _dataInfo = dataEfsrb;
            EfrsbPostMessage = efrsbPostMessage;
            // Runs in the constructor, before Load, so the service already has its owner before
            // the page can call any method that uses it.
            EfrsbPostMessage.SetOwner(this);

            if (setting != null)
            {
                FormSettings = setting;
                // Runs after InitializeComponent has set ClientSize, so the extra height is added
                // on top of the designed size.
                InitBySettings();
            }
        }

        #endregion конструктор

        #region методы

        private void InitBySettings()
        {
            if (FormSettings.AdditionalFormHeight == 0) return;
            // Adds the extra height scaled by DPI, as the form already scales its own height. At
            // 120 DPI an extra 100 adds 125.
            this.Height = this.Height + GetScaledValue(this, FormSettings.AdditionalFormHeight);
        }

        /// <summary>
        /// Multiplies by DpiX / 96 and truncates toward zero; at 120 DPI, 7 becomes 8 (8.75
        /// truncated). Zero, or a null control, returns val unchanged. The Graphics object is
        /// disposed by the using block.
        /// </summary>
        private static int GetScaledValue(Control control, int val)
        {
            if (val == 0) return val;
            if (control == null) return val;
            using (Graphics currentGraphics = control.CreateGraphics())
            {
                float dx = currentGraphics.DpiX / 96.0f;
                return (int)(val * dx);
            }
        }
        #endregion методы

        private void FormDataAboutMessageEfrsb_Load(object sender, EventArgs e)
        {
            // Assigned before Navigate, so the page's scripts can reach this form's public methods
            // as soon as they run.
            ucWV2Container.ObjectForScriptng = this;

            ucWV2Container.Navigate(PathHelper.GetPath(WEB_FORM_PATH));
        }

        #region support to JS
        public string GetData()
        {
            // Sends whatever model is current; the date fields go through DateConverter.
            return JsonConvert.SerializeObject(GetDataInfo);
        }

        public string GetSettings()
        {
            // AdditionalFormHeight and InstructionNumber are JsonIgnore, so the page only sees the
            // four button and extra-data fields.
            return JsonConvert.SerializeObject(FormSettings);
        }


        /// <summary>
        /// Sends statistic code 357, then sets DialogResult before Close so a ShowDialog caller
        /// receives OK.
        /// </summary>
        public void OkForm(string json)
        {
            _dataInfo = JsonConvert.DeserializeObject<DataAboutMessageEfrsbModel>(json);

            EfrsbPostMessage.DoSendStatisticToDatamart(357);
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// False until OkAndGoNextForm sets it; nothing here resets it.
        /// </summary>
        public bool IsGoToNext;
        /// <summary>
        /// Same model replacement as OkForm, but it sends no statistic and also sets IsGoToNext.
        /// </summary>
        public void OkAndGoNextForm(string json)
        {
            _dataInfo = JsonConvert.DeserializeObject<DataAboutMessageEfrsbModel>(json);

            DialogResult = DialogResult.OK;
            IsGoToNext = true;
            Close();
        }

        /// <summary>
        /// Only assigns Cancel; for a form shown with ShowDialog, assigning DialogResult ends the
        /// dialog.
        /// </summary>
        public void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Returns a callback id at once and does the lookup on a worker. When the lookup finds the
        /// message, it copies the parsed publish date and GUID into the page's model. The
        /// continuation then calls window.externalObj.success or fail, passing that id and the
        /// serialized model.
        /// </summary>
        public string FindInfoByMessageNumber(string json)
        {
            
            Guid callbackId = Guid.NewGuid();

            // Captured by both lambdas; the continuation reads it only after the worker task has
            // finished.
            string result = string.Empty;
            

            Task.Run(() =>
            {
                DataAboutMessageEfrsbModel model = JsonConvert.DeserializeObject<DataAboutMessageEfrsbModel>(json);

                // A missing number shows an alert and skips the lookup and the statistic. The task
                // still completes normally, so success is invoked.
                if (string.IsNullOrEmpty(model.MessageNumber))
                {
                    OBVEVO.Common.Alert.Info(this, "Для поиска данных о сообщении необходимо указать его номер.");
                    return;
                }

                EfrsbMessageRowClientInfo bankrot = EfrsbPostMessage.GetInfoByEfrsbMessageNumber(model.MessageNumber);
                // Sent for every lookup that reaches the service, whether or not anything is
                // found.
                EfrsbPostMessage.DoSendStatisticToDatamart(358);
                if (bankrot != null)
                {
                    DateTime date;
                    // Text that cannot be parsed leaves the page's existing value in place.
                    if(DateTime.TryParse(bankrot.PublishDate, out date))
                    {
                        model.MessageDate = date;
                    }

                    Guid guid;
                    if (Guid.TryParse(bankrot.MessageGUID, out guid))
                    {
                        // The "N" format is 32 hex digits with no hyphens or braces.
                        model.MessageGuidText = guid.ToString("N");
                    }

                    result = JsonConvert.SerializeObject(model);
                }
                else
                {
                    OBVEVO.Common.Alert.Info(this, "Информация по указанному номеру не найдена. Внесите данные о сообщении вручную.");
                }

            }).ContinueWith((Task t) =>
            {
                if (ucWV2Container.IsHandleCreated)
                {
                    string strScript = string.Empty; 
                    // An exception from deserialisation or from the service makes the task
                    // faulted, which selects fail.
                    if (t.IsCanceled || t.IsFaulted)
                    {
                        
                        // The id is embedded in the same JSON-quoted form that this method
                        // returns, so the page can compare the two strings directly.
                        strScript = $"window.externalObj.fail('{JsonConvert.SerializeObject(callbackId)}', {result});";
                    }
                    else
                    {
                        strScript = $"window.externalObj.success('{JsonConvert.SerializeObject(callbackId)}', {result});";
                    }

                    if (!this.IsDisposed)
                    {
                        // The continuation runs on a pool thread, so the script call is posted to
                        // the UI thread with BeginInvoke and does not wait for it.
                        if (this.InvokeRequired)
                        {
                            this.ucWV2Container.BeginInvoke((Action)(() => ucWV2Container.InvokeScript(strScript)));
                        }
                        else
                        {
                            ucWV2Container.InvokeScript(strScript);
                        }
                    }
                }
            });

            return JsonConvert.SerializeObject(callbackId);
        }

        /// <summary>
        /// Sends the decree statistic synchronously, then has a worker run OpenEfrsbMessagePrepare
        /// through Invoke, which blocks that worker until the UI thread finishes the call.
        /// </summary>
        public string OpenEfrsbMessage()
        {
            SendStatisticByArbitralDecree();
            Guid callbackId = Guid.NewGuid();

            Task.Run(() =>
            {
                if (!this.IsDisposed)
                {
                    if (this.InvokeRequired)
                    {
                        this.Invoke((Action)(()=> EfrsbPostMessageController.OpenEfrsbMessagePrepare(GetDataInfo.MessageType, GetDataInfo.ArbitralDecreeType, EfrsbPostMessage)));
                    }
                    else
                    {
                        EfrsbPostMessageController.OpenEfrsbMessagePrepare(GetDataInfo.MessageType, GetDataInfo.ArbitralDecreeType, EfrsbPostMessage);
                    }
                }
            });

            return JsonConvert.SerializeObject(callbackId);
        }

        public void OpenInstruction()
        {
            Task.Run(() =>
            {
                if (!this.IsDisposed)
                {
                    if (this.InvokeRequired)
                    {
                        // The enum is cast to int; it is Instruction_49 unless the settings
                        // replace it.
                        this.Invoke((Action)(()=> EfrsbPostMessage.OpenInstruction((int)(FormSettings.InstructionNumber))));
                    }
                    else
                    {
                        EfrsbPostMessage.OpenInstruction((int)(FormSettings.InstructionNumber));
                    }
                }
            });
        }

        public void OpenBankrot(string json)
        {
            // json is a JSON string literal such as "\"<guid>\"". A value that is not a GUID opens
            // nothing.
            if (Guid.TryParse(JsonConvert.DeserializeObject<string>(json), out Guid bankId))
            {
                DataAboutMessageEfrsbController.OpenUrlInBrowser(DataAboutMessageEfrsbController.GetBankrotUrl(bankId));
            }
        }

        public void OpenOldBankrot(string json)
        {
            if (Guid.TryParse(JsonConvert.DeserializeObject<string>(json), out Guid bankId))
            {
                DataAboutMessageEfrsbController.OpenUrlInBrowser(DataAboutMessageEfrsbController.GetOldBankrotUrl(bankId));
            }
        }

        /// <summary>
        /// Sends code 528 only for these three decree types; any other type sends nothing.
        /// </summary>
        public void SendStatisticByArbitralDecree() 
        {
            switch (GetDataInfo.ArbitralDecreeType)
            {
                case ArbitralDecreeType.ApprovalOfVoluntaryArrangement:
                case ArbitralDecreeType.ArbitralDecree20:
                case ArbitralDecreeType.RepealThePersonalVoluntaryAgreement:
                    EfrsbPostMessage.DoSendStatisticToDatamart(528);
                    break;
            }
        }

        #endregion support to JS

        #region свойства

        public DataAboutMessageEfrsbModel GetDataInfo
        {
            get { return _dataInfo; }
        }

        /// <summary>
        /// Replacing the service after construction does not call SetOwner on the new one.
        /// </summary>
        public IEfrsbPostMessage EfrsbPostMessage { get; set; }

        /// <summary>
        /// Default instance, so GetSettings and OpenInstruction have an object even when the
        /// constructor gets no settings.
        /// </summary>
        public FormDataAboutMessageEfrsbSetting FormSettings = new FormDataAboutMessageEfrsbSetting();

        #endregion свойства
        /// <summary>
        /// Serialized to the page with the camelCase keys given by JsonProperty.
        /// </summary>
        public class FormDataAboutMessageEfrsbSetting
        {
            [JsonProperty("hideMessageOnEfrsbBtn")]
            public bool HideMessageOnEfrsbBtn;

            [JsonProperty("hideFindByMessageNumberBtn")]
            public bool HideFindByMessageNumberBtn;
            
            /// <summary>
            /// Null unless the caller fills it, and then serialized as null.
            /// </summary>
            [JsonProperty("additionDataInfos")]
            public List<AdditionDataInfo> AdditionDataInfos;
            [JsonProperty("showGoToTheNextMessageBtn")]
            public bool ShowGoToTheNextMessageBtn;

            /// <summary>
            /// Applied only once, in the constructor; a change made later does not resize the form.
            /// It is given in 96-DPI pixels.
            /// </summary>
            [JsonIgnore]
            public int AdditionalFormHeight;

            [JsonIgnore]
            public InstructionUrlIds InstructionNumber = InstructionUrlIds.Instruction_49;

            public FormDataAboutMessageEfrsbSetting() { }

            public FormDataAboutMessageEfrsbSetting(DateTime MaxSupportDate) 
            {
                // Compared with local time; once MaxSupportDate has passed, the search button is
                // hidden.
                HideFindByMessageNumberBtn = MaxSupportDate < DateTime.Now;
            }

            /// <summary>
            /// A name/value pair that the page receives as displayName and displayValue.
            /// </summary>
            public class AdditionDataInfo {
                [JsonProperty("displayName")]
                public string DisplayName;
                [JsonProperty("displayValue")]
                public string DisplayValue;
            }
        }
    }
}
