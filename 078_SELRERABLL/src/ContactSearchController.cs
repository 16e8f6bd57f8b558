/*
 * Extension methods on DbServiceManager that find, enrich and merge contacts. FindContactsByTerm
 * builds predicate expressions for the Contacts repository, maps the rows to ContactModel with
 * AutoMapper and fills type names from the manager's cached LocalContactTypes. MoreContactInfo
 * loads names and grouped links into a model once, guarded by ExtraInfoLoaded. MergeContacts,
 * inside one transaction on the shared connection, moves links from the removed contacts to the
 * main one, deletes the removed rows and updates the main row, then reads it back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using AutoMapper;
using SELRERA.BLL.Utilities;
using SELRERA.DAL.DTO;
using SELRERA.Entity.Entities;

namespace SELRERA.BLL
{
    public static class ContactSearchController
    {
        public static IEnumerable<ContactModel> FindContactsByTerm(this DbServiceManager dbService, string term)
        {
            var contacts = new List<ContactDbModel>();
            // An all-digit term is matched exactly against the identification fields and the first
            // and middle names. An empty or whitespace-only term also takes this branch, because
            // All is true for an empty sequence.
            if (term.Trim().All(t => char.IsDigit(t)))
            {
                contacts = dbService.Contacts.GetByParams(t => t.KPP == term || t.OGRN == term || t.INN == term || t.FirstName == term || t.MiddleName == term).ToList();
            }
            else
            {
                // Substring search on last name or short name. Its hits are kept first, and the
                // name-part search below only appends new rows.
                contacts = dbService.Contacts.GetByParams(t => t.LastName.Contains(term) || t.ShortName.Contains(term))
                    .ToList();
                // The term is split on single spaces. For example, "A B C" gives three parts: part
                // 0 is matched against LastName, part 1 against FirstName, and part 2 and any
                // later parts against MiddleName.
                var arg = term.Trim().Split(' ');
                var expresses = new List<Expression<Func<ContactDbModel, bool>>>();
                for (var i = 0; i < arg.Length; i++)
                {
                    // Each iteration declares its own t, so every lambda captures that part and
                    // not the loop index.
                    var t = arg[i];
                    switch (i)
                    {
                        case 0:
                            expresses.Add(e => e.LastName.Contains(t));
                            continue;
                        case 1:
                            expresses.Add(e => e.FirstName.Contains(t));
                            continue;
                        default:
                            expresses.Add(e => e.MiddleName.Contains(t));
                            break;
                    }
                }

                // All part predicates are joined with And, so a row must match every part. Rows
                // whose ContactId is already in the list are skipped, which avoids duplicates from
                // the first query.
                contacts.AddRange(dbService.Contacts.GetByParams(expresses.GetExpression(ExpressionType.And))
                    .Where(t => contacts.All(r => r.ContactId != t.ContactId)));
            }

            var resultgen = new MapperConfiguration(t => t.CreateMap<ContactDbModel, ContactModel>()).CreateMapper().Map<IEnumerable<ContactModel>>(contacts).ToList();
            // A contact without TypeId is looked up under Guid.Empty. It gets a null TypeName
            // unless a cached type has that id.
            resultgen.ForEach(t=> t.TypeName = dbService.TypeNameById(t.TypeId ?? Guid.Empty));
            return resultgen;
        }

        public static string TypeNameById(this DbServiceManager dbService, Guid id)
        {
            // Reads the list cached when the manager was built, not the database. Returns null
            // when no type matches.
            return dbService.LocalContactTypes.FirstOrDefault(t => t.TypeId == id)?.Name;
        }

        public static string CategoryNameById(this DbServiceManager dbService, Guid id)
        {
            return dbService.LocalCategories.FirstOrDefault(t => t.CategoryId == id)?.Name;
        }

        public static ContactModel MoreContactInfo(this DbServiceManager dbService, ContactModel model)
        {
            // A model already enriched is returned unchanged, so repeated calls do not reload
            // links.
            if (model.ExtraInfoLoaded) return model;
            if (model.TypeId != null)
                model.TypeName = dbService.TypeNameById(model.TypeId.Value);
            if (model.PassportId != null)
                model.CategoryName = dbService.CategoryNameById(model.PassportId.Value);
            var id = model?.ContactId ?? Guid.Empty;
            model.GroupedLinks = LinkMethods.GetAllLinks(dbService, id);
            model.ExtraInfoLoaded = true;
            return model;
        }

        /// <summary>
        /// The main model's row survives the merge. Every other contact id in removeModels is
        /// deleted after its links are moved.
        /// </summary>
        public static ContactModel MergeContacts(this DbServiceManager dbService, ContactModel mainModel, ContactModel[] removeModels)
        {
            // If the main contact has no author, it takes the first author found among the removed
            // contacts. If none has one, it takes FirstUser.
            if (!mainModel.Author.HasValue)
            {
                mainModel.Author = removeModels.All(t => !t.Author.HasValue)
                    ? dbService.FirstUser
                    : removeModels.First(t => t.Author.HasValue).Author;
            }
            var dbContactId = mainModel.ContactId;
            // The main id is filtered out, so passing the main contact among removeModels does not
            // delete it.
            var gdIds = removeModels.Where(t=> t.ContactId != dbContactId).Select(t => t.ContactId).ToArray();
            using (var sqlTransaction = dbService.Connection.BeginTransaction())
            {
                try
                {
                    // Links are repointed to the main contact before the removed rows are deleted,
                    // all inside the same transaction.
                    LinkMethods.UpdateAllLinks(dbService, dbContactId, gdIds, sqlTransaction);
                    // Builds ContactId == id1 | ContactId == id2 ... from the ids. When gdIds is
                    // empty the builder returns null.
                    var expression = ExpressionBuilder.GetEqualOrExpression<ContactDbModel>(cr => cr.ContactId, gdIds);
                    dbService.Contacts.DeleteByParams(expression, sqlTransaction);
                    var niw = new MapperConfiguration(t => t.CreateMap<ContactModel, ContactDbModel>()).CreateMapper()
                        .Map<ContactDbModel>(mainModel);
                    dbService.Contacts.Update(niw, sqlTransaction);
                    sqlTransaction.Commit();
                    // The row is read back after commit, so the caller gets the stored state as a
                    // fresh ContactModel.
                    mainModel = new MapperConfiguration(t => t.CreateMap<ContactDbModel, ContactModel>()).CreateMapper()
                        .Map<ContactModel>(dbService.Contacts.GetById(dbContactId));
                    return mainModel;
                }
                catch (System.Exception e)
                {
                    // Any failure is logged and rolled back. The rethrown exception carries only
                    // the original message, not the original exception.
                    DbServiceManager.Log.Error(e);
                    sqlTransaction?.Rollback();
                    throw new System.Exception("Ошибка транзакции. Слияние не произошло " + e.Message);
                }
            }
        }
    }
}
