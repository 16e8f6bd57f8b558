namespace gartaro.datamart
{
    /// <summary>
    /// Pairs a debtor with its procedure.
    /// </summary>
    public class Процедура_над_должником
    {
        public Client.Должник Должник = new Client.Должник();
        public Client.Процедура Процедура = new Client.Процедура();

        /// <summary>
        /// The field initializers already create both objects; the constructor creates them again,
        /// which is harmless.
        /// </summary>
        public Процедура_над_должником()
        {
            Должник = new Client.Должник();
            Процедура = new Client.Процедура();
        }

        /// <summary>
        /// Shares the debtor and procedure instances with other instead of copying them.
        /// </summary>
        public Процедура_над_должником(Процедура_над_должником other)
        {
            Должник = other.Должник;
            Процедура = other.Процедура;
        }
    }
}
