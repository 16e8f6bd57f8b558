namespace valvinia.evrono.Forms
{
    /// <summary>
    /// Статус инициализации WebView2
    /// </summary>
    public enum WebView2Status
    {
        /// <summary>
        /// Setup stages of WebView2 up to Ready, plus Disposed.
        /// </summary>
        NotInitialized,
        ControllerNotSet,
        CoreNotInitialized,
        Ready,
        Disposed
    }
}
