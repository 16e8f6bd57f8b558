namespace OBVEVO.Domain.FA
{
    /// <summary>
    /// The implicit values run 0 to 4 in declaration order. Нет is 1, which is distinct from the
    /// default Неопределено 0.
    /// </summary>
    public enum Ходатайствовать
    {        
        Неопределено,

        /// <summary>
        /// Нет
        /// </summary>
        Нет,

        /// <summary>
        /// О переходе к процедуре
        /// </summary>
        О_переходе_к_процедуре,

        /// <summary>
        /// О завершении процедуры
        /// </summary>
        О_завершении_процедуры,

        /// <summary>
        /// О продлении текущей процедуры
        /// </summary>
        О_продлении_текущей_процедуры
    }

}
