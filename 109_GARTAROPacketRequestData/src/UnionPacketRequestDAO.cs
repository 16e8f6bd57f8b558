/*
 * Serves spouse and child data for packet requests on top of PacketRequestDAO, reusing its
 * connection, debtor cache and decliner. The explicit ISpouseDAO<Spouse> members read spouse
 * records through DebtorFamilyDAO and SpouseAdapter. The public SpouseInfo members map those
 * records with MapToSpouseInfo, return nothing for non-person debtors and mark the current spouse.
 * Children come from the same family store, are filtered to the Child relationship and become
 * ChildInfo with declined names. Writes go only through the Spouse overload of UpdateSpouse.
 */
using GARTARO.Debtor.Main.DebtorFamily.Data;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;
using GARTARO.PacketRequest.Data.DBModel;
using GARTARO.PacketRequest.Data.Interfaces;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.PacketRequest;
using FoundationInfo = OBVEVO.Domain.PacketRequest.FoundationInfo;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.PacketRequest.Data
{
    public class UnionPacketRequestDAO : PacketRequestDAO, ISpouseDAO<SpouseInfo>, ISpouseDAO<Spouse>, IRelativePersonDAO<ChildInfo>
    {

        public UnionPacketRequestDAO(IDbConnection conn)
            : base(conn)
        {
        }

        /// <summary>
        /// Loads the spouses first, then calls GetDebtorById to put the debtor in the cache if
        /// needed. If the debtor is still absent or is not a person, the result is empty. The sex
        /// handed to the mapper is the negation of the debtor's.
        /// </summary>
        public IEnumerable<SpouseInfo> GetDebtorSpouses(Guid id)
        {
            DebtorInfoDBModel dInfo;
            var spouses = ((ISpouseDAO<Spouse>)this).GetDebtorSpouses(id);
            if (!_debtorCache.ContainsKey(id))
                GetDebtorById(id);
            if (!_debtorCache.ContainsKey(id)) return Enumerable.Empty<SpouseInfo>();
            dInfo = _debtorCache[id];
            if (dInfo != null && dInfo.IsPerson)
            {
                var _result = spouses.Select(spouse =>
                spouse.MapToSpouseInfo(!dInfo.Sex, _decliner)).ToArray();
                // MapToSpouseInfo always sets both certificate models, so in practice this means a
                // marriage date exists and no divorce date does.
                Func<SpouseInfo, bool> hasOnlyMarriedFunc = t =>
                {
                    if (t.MarriageCertificate != null)
                        if (t.MarriageCertificate.Date.HasValue)
                            return t.DivorceCertificate == null || !t.DivorceCertificate.Date.HasValue;
                    return false;
                };
                if (_result.Any(t => hasOnlyMarriedFunc(t)))
                {
                    // A spouse without a marriage date sorts as DateTime.MinValue, that is last,
                    // and OrderByDescending is stable, so ties keep mapping order. The first entry
                    // without a divorce date is then the latest marriage still in force. Example:
                    // an earlier marriage with a divorce and a later one without give the order
                    // later, earlier, and the later one is marked.
                    var orderedByMarriageDateResult = _result.OrderByDescending(t =>
                    {
                        if (t.MarriageCertificate != null)
                        {
                            if (t.MarriageCertificate.Date.HasValue)
                                return t.MarriageCertificate.Date.Value;
                        }
                        return DateTime.MinValue;
                    }).ToArray();
                    var selected = orderedByMarriageDateResult.FirstOrDefault(t => t.DivorceCertificate == null || !t.DivorceCertificate.Date.HasValue);
                    if(selected!=null)
                        selected.IsCurrent = true;
                    return orderedByMarriageDateResult;
                }
                // With no dated, undissolved marriage the mapping order is kept and no spouse is
                // marked current.
                return _result;
            }
            else
                return Enumerable.Empty<SpouseInfo>();
        }
        /// <summary>
        /// Rebuilds the whole list, so the returned item carries IsCurrent, then matches PersonId
        /// exactly; gives null when nothing matches.
        /// </summary>
        public SpouseInfo GetDebtorSpouseById(Guid debtorId, string spouseId) =>
            GetDebtorSpouses(debtorId).FirstOrDefault(t => t.PersonId == spouseId);

        public void UpdateSpouse(Guid debtorId, SpouseInfo spouseInfo)
        {
            // This overload is not supported; changes must go through the Spouse overload.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns a deferred query, so the mapping and its decliner calls run again each time the
        /// result is enumerated.
        /// </summary>
        public IEnumerable<ChildInfo> GetDebtorChildren(Guid debtorId)
        {
            if (!_debtorCache.ContainsKey(debtorId))
                GetDebtorById(debtorId);
            var dInfo = _debtorCache[debtorId];

            if (dInfo.IsPerson)
            {
                var uDao = new DebtorFamilyDAO(_conn);
                var children = uDao.GetDependentsByDebtorId(debtorId);
                // Only dependents whose Relationship is Child are kept. A missing foundation type
                // defaults to Aforemention, but its declined text is built from an empty string. A
                // missing foundation date becomes an empty string.
                var childs = children.Where(t => t.Relationship == OBVEVO.Domain.DebtorFamily.RelationshipType.Child).Select(child =>
                {
                    var childFullNames = child.Lastname.Trim();
                    if (!string.IsNullOrWhiteSpace(child.Firstname)) childFullNames += $" {child.Firstname.Trim()}";
                    if (!string.IsNullOrWhiteSpace(child.Middlename)) childFullNames += $" {child.Middlename.Trim()}";

                    // Prefers the birth certificate, then the adoption one. With neither, a
                    // CertificateInfo of type None is used, so the property is never null.
                    OBVEVO.Domain.PassportDocument.CertificateInfo selectedCert = null;
                    child.Certificates.TryGetValue(OBVEVO.Domain.PassportDocument.CertificateType.Birth, out selectedCert);
                    if(selectedCert == null)
                        child.Certificates.TryGetValue(OBVEVO.Domain.PassportDocument.CertificateType.Adoption, out selectedCert);

                    return new ChildInfo
                    {
                        IsDependent = child.IsDependent,
                        FullNames = _decliner.GetDeclension(childFullNames, false, true, !child.Sex),
                        ShortNames = _decliner.GetDeclension(childFullNames, true, true, !child.Sex),
                        Sex = child.Sex,
                        INN = child.INN,
                        SNILS = child.SNILS,
                        Passport = child.Passport,
                        Address = new OBVEVO.Domain.Address.AddressModel
                        {
                            индекс = child.PostIndex,
                            субъект = new OBVEVO.Domain.Address.AddressField { text = child.Region },
                            город = new OBVEVO.Domain.Address.AddressField { text = child.City },
                            улица = new OBVEVO.Domain.Address.AddressField { text = child.AAddress },
                            дом=string.Empty,
                        },
                        Relationship = child.Relationship,
                        CertificateInfo = selectedCert??new OBVEVO.Domain.PassportDocument.CertificateInfo(OBVEVO.Domain.PassportDocument.CertificateType.None),
                        RequestFoundationInfo = new FoundationInfo
                        {
                            FoundationType = child.RequestFoundation.FoundationType ?? OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention,
                            FoundationTypeDeclension = _decliner.GetDeclension(
                                child.RequestFoundation.FoundationType.HasValue ?
                                child.RequestFoundation.FoundationType.Value.GetText(true) : string.Empty),
                            FoundationDate = child.RequestFoundation.FoundationDate.HasValue ?
                                child.RequestFoundation.FoundationDate.Value.ToShortDateString() : string.Empty
                        }
                    };

                });
                return childs;
            }
            else
                return Enumerable.Empty<ChildInfo>();
        }

        #region For manager procedure
        /// <summary>
        /// Collects the debtor's spouse records into a list, mapping each one with an adapter bound
        /// to the debtor id.
        /// </summary>
        IEnumerable<Spouse> ISpouseDAO<Spouse>.GetDebtorSpouses(Guid debtorId)
        {
            var uDao = new DebtorFamilyDAO(_conn);

            var spouses = uDao.GetSpousesByDebtorId(debtorId);
            var adapter = new SpouseAdapter(debtorId);
            var models = new List<Spouse>();
            foreach (var spouseRel in spouses)
            {
                var spouseModel = adapter.MapToSpouse(spouseRel);

                models.Add(spouseModel);
            }
            return models;
        }

        /// <summary>
        /// spouseId must be a GUID string, because new Guid throws FormatException otherwise;
        /// returns null when no record has that id.
        /// </summary>
        Spouse ISpouseDAO<Spouse>.GetDebtorSpouseById(Guid debtorId, string spouseId)
        {
            var uDao = new DebtorFamilyDAO(_conn);
            var spouseRel = uDao.GetById(new Guid(spouseId));
            if (spouseRel != null)
            {
                var adapter = new SpouseAdapter(debtorId);
                var spouseModel = adapter.MapToSpouse(spouseRel);

                return spouseModel;
            }
            return null;
        }

        /// <summary>
        /// Loads the stored record by the spouse's ID, lets the adapter merge the new values into
        /// it, then saves it under the record's own Id; the ID must parse as a GUID.
        /// </summary>
        public void UpdateSpouse(Guid debtorId, Spouse spouseInfo)
        {
            var uDao = new DebtorFamilyDAO(_conn);
            var adapter = new SpouseAdapter(debtorId);
            var spouseRel = uDao.GetById(new Guid(spouseInfo.ID));

            var rel = adapter.MapFromSpouse(spouseInfo, spouseRel);

            uDao.Update(rel.Id, rel);
        }

        #endregion
    }
}
