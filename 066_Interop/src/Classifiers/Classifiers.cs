/*
 * Two enums pair numeric codes with Russian labels through EfrsbValue attributes: a yes/no/partial
 * answer and a creditor queue rank. In both, None = 0 is the default value, and its attribute has
 * no label argument.
 */
using DomainExtensions;

namespace Classifiers
{
    enum YesNoPartial
    {

        [EfrsbValue]
        None = 0,

        [EfrsbValue("Да")]
        Yes = 1,         // Да

        [EfrsbValue("Нет")]
        No = 2,          // Нет

        [EfrsbValue("Частично")]
        Partially = 3,    // Частично
    }

    enum CreditorQueue
    {
        [EfrsbValue]
        None = 0,

        [EfrsbValue("1 очередь")]
        FirstQueue = 1,

        [EfrsbValue("2 очередь")]
        SecondQueue = 2,

        [EfrsbValue("3 очередь")]
        ThirdQueue = 3,

        [EfrsbValue("4 очередь")]
        FourthQueue = 4,

        [EfrsbValue("За реестром")]
        OutOfRegistryQueue = 5,

        [EfrsbValue("Иное")]
        Other = 6,

    }
}
