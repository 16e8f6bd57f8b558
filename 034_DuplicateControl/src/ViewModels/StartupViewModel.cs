using System;
using SELRERA.BLL;
using DbTypes = SELRERA.DB.DbTypes;

namespace DuplicateControl.ViewModels
{
    /// <summary>
    /// Connection settings entered on the start window, handed to DbServiceManager.
    /// </summary>
    public class DbConnectionModel : ConnectionInfoModel, System.ComponentModel.INotifyPropertyChanged
    {
        private string dbPath, dbServer, dbPort, dbUser, dbName, dbPassword;
        private bool ssl;
        private DbTypes dbType = DbTypes.PostgreSql;
        private ConnectionStatus connectionStatus = ConnectionStatus.Closed;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        private void Set<T>(ref T field, T value, [System.Runtime.CompilerServices.CallerMemberName] string name = null)
        {
            field = value;
            PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public override string DbPath { get => dbPath; set => Set(ref dbPath, value); }
        public override string DbServer { get => dbServer; set => Set(ref dbServer, value); }
        public override string DbPort { get => dbPort; set => Set(ref dbPort, value); }
        public override string DbUser { get => dbUser; set => Set(ref dbUser, value); }
        public override string DbName { get => dbName; set => Set(ref dbName, value); }
        public override string DbPassword { get => dbPassword; set => Set(ref dbPassword, value); }
        public override bool Ssl { get => ssl; set => Set(ref ssl, value); }

        /// <summary>Database kind chosen on the start window.</summary>
        public DbTypes DbType { get => dbType; set => Set(ref dbType, value); }

        public Array DbTypeValues => Enum.GetValues(typeof(DbTypes));

        public ConnectionStatus ConnectionStatus { get => connectionStatus; set => Set(ref connectionStatus, value); }

        public DbTypes GetDbType() => DbType;
    }

    public class StartupViewModel : BaseViewModel
    {
        public static StartupViewModel ViewModel { get; } = new StartupViewModel();

        public DbConnectionModel DbModel { get; } = new DbConnectionModel();
    }
}
