/*
 * Tags each answer choice with an EfrsbValue text; None carries the attribute with no text.
 */
using DomainExtensions;

namespace Answers
{
    internal enum AnswerOption
    {
        [EfrsbValue]
        None = 0,
        [EfrsbValue("Да")]
        Yes = 1,
        [EfrsbValue("Нет")]
        No = 2,
        [EfrsbValue("Частично")]
        Partially = 3,
    }
}
