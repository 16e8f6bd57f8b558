/*
 * Groups the register lists and procedures of a single response into one object for Newtonsoft.
 * Each list stays null when its key is absent from the JSON.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.RegisterInfo.Models
{
    public class RegisterInfoModel
    {
        private List<MassiveRegisterModel> _allRegisters;
        private List<MassiveRegisterModel> _currentRegisters;
        private List<ProcedureModel> _procedures;

        [JsonProperty("allRegisters")]
        public List<MassiveRegisterModel> AllMassiveRegisters
        {
            get => _allRegisters;
            set => _allRegisters = value;
        }

        /// <summary>
        /// Binds only to the key spelled exactly "currentRegisteres", which differs from the
        /// property name.
        /// </summary>
        [JsonProperty("currentRegisteres")]
        public List<MassiveRegisterModel> CurrentRegisters
        {
            get => _currentRegisters;
            set => _currentRegisters = value;
        }

        [JsonProperty("procedures")]
        public List<ProcedureModel> Procedures
        {
            get => _procedures;
            set => _procedures = value;
        }
    }
}
