/*
 * Declares the small contracts that describe an economic subject: name parts, passport, phone,
 * position, tax codes, addresses and sender or performer flags. Each interface covers one
 * capability, so a consumer can depend on just the part it needs. ISubject joins the item, note,
 * post-address, delete and edit contracts and adds only an email.
 */
using System;
using System.Collections.Generic;

using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// All equals Internal plus External (1 + 2 = 3), so the values read like bit flags, though no
    /// Flags attribute is declared.
    /// </summary>
    public enum SubjectSourceType { Internal = 1, External = 2, All = 3}

    public interface ISubjectIdentifier
    {
        /// <summary>
        /// Id is typed as object, so callers must know the key's runtime type to compare or cast
        /// it.
        /// </summary>
        object Id { get; set; }
    }

    public interface ISubject : IEconomicItem, INoteable, IPostAddressed, IDeleteable, IEditable
    {
        string Email { get; set; }
    }

    public interface ISearchByOption
    {
        string Name { get; }
        bool IsDefault { get; }
    }

    public interface ISearchBy
    {
        string Query { get; }
        IList<ISearchByOption> Options { get; }
    }

    public interface IName
    {
        string Name { get; set; }
    }

    public interface INaturalPersonName
    {
        string FirstName { get; set; }
        string MiddleName { get; set; }
        string LastName { get; set; }
    }

    /// <summary>
    /// OKOPF here is get-only, while IRussianTaxInfo declares a settable property of the same name;
    /// the two interfaces are not linked.
    /// </summary>
    public interface IOrganizationalForm
    {
        string OKOPF { get; }
        string Name { get; }
    }

    public interface IOwnershipForm
    {
        string OKFS { get; }
        string Name { get; }
    }

    public interface INaturalPersonPassportInfo
    {
        string Series { get; set; }
        string Number { get; set; }
        string WhoIssued { get; set; }
        /// <summary>
        /// Nullable, so a passport can be held without an issue date.
        /// </summary>
        DateTime? DateOfIssuance { get; set; }
    }

    public interface INaturalPersonPassported
    {
        /// <summary>
        /// Get-only, so callers fill series, number and issuer through the returned object rather
        /// than replacing it.
        /// </summary>
        INaturalPersonPassportInfo Passport { get; }
    }

    // телефон
    public interface IPhoned
    {
        string Phone { get; set; }
    }

    // Должность
    public interface IPositioned
    {
        string Position { get; set; }
    }


    public interface IWho
    {
        bool Error { get; }
        string Type { get; }
    }

    public interface IRussianTaxInfo
    {
        string INN { get; set; }
        string OKFS { get; set; }
        string OKOPF { get; set; }
        string OKPO { get; set; }
        string OKVED { get; set; }
    }

    /// <summary>
    /// Legal and natural persons share the IRussianTaxInfo codes and each adds its own fields: KPP
    /// and OGRN here, OGRNIP for natural persons.
    /// </summary>
    public interface IRussianTaxInfoLegalPerson: IRussianTaxInfo
    {
        string KPP { get; set; }
        string OGRN { get; set; }
    }

    public interface IRussianTaxInfoNaturalPerson: IRussianTaxInfo
    {
        string OGRNIP { get; set; }
    }

    // Способен ли быть отправителем, источником
    public interface ISenderable
    {
        bool IsSender { get; set; }
    }

    // Способен ли быть исполнителем
    public interface IPerformer
    {
        bool IsPerformer { get; set; }
    }

    public interface ISubjectFrom
    {
        SubjectSourceType SubjectFrom { get; }
    }


    // Почтовый адресат
    public interface IPostAddressed
    {
        /// <summary>
        /// Get-only, like RealAddress below, so a subject can expose a postal address separate from
        /// its real one.
        /// </summary>
        IAddress Address { get; }
    }

    // Реальный адресат
    public interface IRealAddressed
    {
        IAddress RealAddress { get; }
    }

}
