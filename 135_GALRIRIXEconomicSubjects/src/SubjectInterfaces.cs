using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// An organisation (legal person). The host's adapters implement just this; the tax codes,
    /// chief, bank accounts and full addresses are optional extras that callers reach by casting
    /// to IAdditionalDataLegalPerson and IFullAddressed.
    /// </summary>
    public interface ILegalPerson : ISubject, ILegalPersonName, ICustomFields
    {
    }

    /// <summary>A natural person; the extras are in IAdditionalDataNaturalPerson.</summary>
    public interface INaturalPerson : ISubject, INaturalPersonName, ICustomFields
    {
    }

    public interface IAdditionalDataLegalPerson : IRussianTaxInfoLegalPerson, IManaged, IBankAccounted
    {
    }

    public interface IAdditionalDataNaturalPerson : IRussianTaxInfoNaturalPerson, IManaged, IBorn, IEmployee, INaturalPersonPassported
    {
    }

    public interface IAddress
    {
        string ZipCode { get; set; }
        string Province { get; set; }
        string City { get; set; }
        string AddressLine { get; set; }
    }

    /// <summary>A subject with its postal, legal and real addresses.</summary>
    public interface IFullAddressed : IPostAddressed, ILegalAddressed, IRealAddressed
    {
    }

    public interface IContactType
    {
        string Name { get; set; }
    }
}
