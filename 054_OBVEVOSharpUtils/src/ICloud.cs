/*
 * Declares three separate interfaces, each with a single ajax method that takes an untyped options
 * object.
 */
namespace OBVEVO.SharpUtils;

public interface IExternalAjaxHelper
{
    void ajax(object options);
}

public interface IExternalDebtorAjaxHelper
{
    void ajax(object options);
}

public interface IExternalCreditorAjaxHelper
{
    void ajax(object options);
}
