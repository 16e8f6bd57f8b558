using System;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for IKmItemOS.
    /// </summary>
    public interface IKmItemOS : IKmItem
    {

        #region Methods

        /// <summary>
        /// Идентификатор группы основного средства (например номер амортизационной группы)
        /// </summary>
        string IdentifierGroupOS{ get;}

        /// <summary>
        /// Enum number from 1C; compare with EnumGroupOS.
        /// </summary>
        int IdGroupOS{ get;}

        /// <summary>
        /// Текущая амортизация (амортизация за все время эксплуатации, меняется
        /// при проведении регламентной операции "Начисление амортизации".
        /// </summary>
        double EndCost{ get;}

        DateTime DateCreate{ get;}

        /// <summary>
        /// 0 unless set; it does not follow Count.
        /// </summary>
        int ActualCount{ get;}

        double ActualPrice{ get;}

        #endregion
    }

}
