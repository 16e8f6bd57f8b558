namespace GALRIRIX.SyncData
{
    /// <summary>Пол объекта (для того чтобы управлять грамматикой)</summary>
    public enum Gender
    {
        /// <summary>Мужской ("Он", "Его", "Ему"...)</summary>
        He,
        /// <summary>Женский ("Она", "Её", "Ей"...)</summary>
        She,
        /// <summary>Средний ("Оно", "Его", "Ему"...)</summary>
        It
    }
}
