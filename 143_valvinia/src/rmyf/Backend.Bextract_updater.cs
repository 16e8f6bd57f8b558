using System.Collections.Specialized;


namespace valvinia.rmyf {

    
    public partial class Backend {


        /// <summary>
        /// Пауза между запросом заказа и первого запроса выписки. 
        /// </summary>
        public int pause_after_order=120;
        /// <summary>
        /// Пауза между запросами выписки. 
        /// </summary>
        public int pause_between_update=30;
        /// <summary>
        /// Сколько времени с момента заказа ждём выписку прежде чем пометить заказ как безнадёжный.
        /// </summary>
        public int pause_to_bad_order=3600;

        /// <summary>
        /// Limit on days in one ordering period; only reported to the front end here.
        /// </summary>
        public int max_bextract_period_days=90;


        /// <summary>
        /// When true, sync_update asks the service without the pause checks.
        /// </summary>
        public bool disable_pause=false;

        /// <summary>
        /// Keys look like "valvinia.rmyf.Backend.pause_after_order"; values are in seconds, except
        /// max_bextract_period_days.
        /// </summary>
        private void read_pause_settings(NameValueCollection settings) {
            var base_name=typeof(Backend).FullName;
            read_int_option(settings,base_name+".pause_after_order",ref this.pause_after_order);
            read_int_option(settings,base_name+".pause_between_update",ref this.pause_between_update);
            read_int_option(settings,base_name+".pause_to_bad_order",ref this.pause_to_bad_order);
            read_int_option(settings,base_name+".max_bextract_period_days",ref this.max_bextract_period_days);

        }
        

    }
}
