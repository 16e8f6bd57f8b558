namespace valvinia.rmyf {

    
    public partial class Backend {

    }
}
