/*
 * Turns data-set rows fetched through business-object classes into JSON strings and model objects
 * for meeting screens. Most public methods load rows by a procedure, debtor or manager ID, pick
 * one contact row, convert it with the partial class's notify or vote-member helpers and serialize
 * it with Json.NET. Several lookups first create a missing contact and, for debtor contacts, link
 * it to the debtor, then read it back so the returned model comes from stored data. The creditor
 * member method gathers three groups of registry rows into one list through a shared,
 * progressively filled data set and merges duplicates at the end.
 */
using GARTARO.Debtor.Main.DebtorFamily.Data;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;

using log4net;

using Newtonsoft.Json;

using OBVEVO.Common;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Info;
using OBVEVO.Domain.CreditorMeetings.Member;

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using static OBVEVO.Data.BO.AssemblyBO;

using OBVEVO.Domain.CreditorMeetings;

namespace OBVEVO.Model.Assembly
{
	public static partial class JsonDBFactory
	{
		/// <summary>
		/// Returns a JSON array of ShortMeeting summaries, one per row of GetByManProcIDByType in
		/// that query's row order. For creditor, worker and builder meetings an item is marked
		/// current when its date equals the date of the first row of the current assembly data set;
		/// matching is by date alone, so every row with that date is flagged. For other types
		/// IsCurrent keeps its default.
		/// </summary>
		public static string GetAssemblyListByManProcByType(Guid manProcID, AssemblyType assemblyType)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetAssemblyListByManProcByType");
			List<ShortMeeting> listAssembly = new List<ShortMeeting>();
			AssemblyDS.AssemblyRow assemblyRowCurrent = null;
			// The current meeting is looked up only for these three types; when the lookup yields
			// null, assemblyRowCurrent stays null and no item gets IsCurrent assigned.
			if ((assemblyType == AssemblyType.Creditors || assemblyType == AssemblyType.Workers || assemblyType == AssemblyType.Builders) && GetCurrentAssemblyDS(manProcID, assemblyType) != null)
			{
				assemblyRowCurrent = GetCurrentAssemblyDS(manProcID, assemblyType).Assembly.FirstOrDefault();
			}
			foreach (AssemblyDS.AssemblyRow assemblyRow in GetByManProcIDByType(manProcID, assemblyType).Assembly.Rows)
			{
				var item = new ShortMeeting
				{
					Id = assemblyRow.assembly_id,
					MeetingDate = assemblyRow.assembly_date,
					IsAbsentee = assemblyRow.is_absentee,
					IsRepeated = assemblyRow.is_repeated
				};
				if ((assemblyType == AssemblyType.Creditors || assemblyType == AssemblyType.Workers || assemblyType == AssemblyType.Builders) && assemblyRowCurrent != null)
				{
					item.IsCurrent = (assemblyRowCurrent.assembly_date == assemblyRow.assembly_date);
				}
				// Only builders meetings parse the row's stored JSON, to expose the building name;
				// a missing MeetingBuilding gives a null BuildingName.
				if (assemblyType == AssemblyType.Builders)
				{
					var jsonItem = JsonConvert.DeserializeObject<Meeting>(assemblyRow.json);
					item.BuildingName = jsonItem.MeetingBuilding?.Name;
				}
				listAssembly.Add(item);
			}
			log.WarnFormat("JsonDBFactory закончили выполнение GetAssemblyListByManProcByType");
			log.WarnFormat("AssemblyController закончили выполнение GetAssembliesForManProc");
			// JsonDateSettings controls how the meeting dates are written.
			return JsonConvert.SerializeObject(listAssembly, JsonDateSettings);
		}

		/// <summary>
		/// Returns one address from a previous meeting's stored JSON, chosen by meetingAddressType.
		/// When not editing it uses the first row as the query returns it, so the result depends on
		/// that ordering. When editing it picks the latest row dated strictly before the given
		/// date, which skips the edited meeting and any other meeting on the same date: rows on
		/// days 10, 5 and 1 with current day 5 give day 1.
		/// </summary>
		public static MemberAddress LastMeetingAddress(Guid manProcId, AssemblyType assemblyType, string currentMeetingDateStr, bool isEditAssembly, MeetingAddressType meetingAddressType = MeetingAddressType.MeetingAddress)
		{
			log.WarnFormat("JsonDBFactory начали выполнение LastAssemblyAddress");
			// DateTime.Parse uses the current culture and throws on text it cannot read; the
			// string is parsed even on the non-edit path, where the value is not used.
			var currentMeetingDate = DateTime.Parse(currentMeetingDateStr);
			var listAssembly = GetByManProcIDByType(manProcId, assemblyType).Assembly;
			Meeting lastMtg = null;

			if (listAssembly.Count >= 1)
			{
				if (!isEditAssembly)
				{
					var lastAssembly = listAssembly.First();
					// A first row without JSON yields null; the method does not fall back to an
					// older row.
					if (!lastAssembly.IsjsonNull())
					{
						lastMtg = JsonConvert.DeserializeObject<Meeting>(lastAssembly.json);
					}
				}
				else
				{
					var lastAssemblyPrev = listAssembly
						.Where(n => n.assembly_date < currentMeetingDate)
						.OrderByDescending(n => n.assembly_date)
						.FirstOrDefault();
					if (lastAssemblyPrev != null)
					{
						lastMtg = JsonConvert.DeserializeObject<Meeting>(lastAssemblyPrev.json);
					}
				}
			}

			// Null here covers an empty list, no earlier meeting on the edit path, and a first row
			// without JSON.
			if (lastMtg is null)
			{
				log.WarnFormat("JsonDBFactory закончили выполнение LastAssemblyAddress");
				return null;
			}

			log.WarnFormat("JsonDBFactory закончили выполнение LastAssemblyAddress");
			switch (meetingAddressType)
			{
				case MeetingAddressType.MeetingAddress:
					{
						return lastMtg.MeetingAddress;
					}

				case MeetingAddressType.AcquaintanceAddress:
					{
						return lastMtg.AcquaintanceAddress;
					}

				case MeetingAddressType.ViewResultAddress:
					{
						// A meeting without ViewResult returns an empty MemberAddress instead of
						// null, so this address type never yields null once a meeting was found.
						if (lastMtg.ViewResult is null)
						{
							return new MemberAddress();
						}
						return lastMtg.ViewResult.Address;
					}
			}

			// Reached only for a meetingAddressType value outside the three cases above.
			log.WarnFormat("JsonDBFactory закончили выполнение LastAssemblyAddress");
			return null;
		}

		/// <summary>
		/// Serializes only the first converted contact, or JSON null when the sequence is empty.
		/// </summary>
		public static string NotificationContactSelectedInLookup(IEnumerable<ContactDS.ContactRow> contacts)
		{
			return JsonConvert.SerializeObject(ConvertContactsToVoteMembers(contacts, true, false).FirstOrDefault());
		}

		public static string NotificationContactsSelectedInLookup(IEnumerable<ContactDS.ContactRow> contacts)
		{
			return JsonConvert.SerializeObject(ConvertContactsToVoteMembers(contacts, true, false));
		}

		/// <summary>
		/// Serializes the contact either as a notify model (usePostAddress) or as a vote-member
		/// model. memberStatus is used only by the first, and selected, registered and isVote only
		/// by the second. When no row exists, null is passed to the chosen helper.
		/// </summary>
		public static string ContactByID(Guid contactId, bool selected, bool registered, bool usePostAddress, string memberStatus, bool isVote = false)
		{
			var contactDS = ContactBO.GetById(contactId);
			var row = contactDS.Contact.FirstOrDefault();
			if (usePostAddress)
			{
				return JsonConvert.SerializeObject(ConstructNotifyModel(row, memberStatus, true));
			}

			return JsonConvert.SerializeObject(ConstructVoteMemberModel(row, selected, registered, isVote));
		}

		/// <summary>
		/// Resolves the manager's SRO contact by trying, in order, sro_inn, the memberof name and
		/// the shortsro name, stopping at the first hit. If nothing matches, it creates a
		/// SelfRegulatoryOrganization contact from the manager's fields and reads it back. It
		/// throws when the manager is missing and returns JSON null when no contact can be found or
		/// created.
		/// </summary>
		public static string GetSRO(Guid managerID)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetSRO");
			var manager = ManagerBO.GetById(managerID).Manager.FirstOrDefault();
			if (manager == null)
			{
				log.WarnFormat("AssemblyController закончили выполнение GetSRO");
				throw new Exception("Арбитражный управляющий не найден!");
			}

			var row = ContactBO.GetManagerSROByINN(manager.sro_inn).FirstOrDefault();
			if (row == null)
			{
				row = ContactBO.GetSROByName(manager.memberof).FirstOrDefault();
				if (row == null)
				{
					row = ContactBO.GetSROByName(manager.shortsro).FirstOrDefault();
				}
			}
		// A contact is created only when all four of sro_inn, sro_ogrn, sro_address and memberof
		// are non-empty; with any one empty the method ends with JSON null.
		if (row == null && !string.IsNullOrEmpty(manager.sro_inn) && !string.IsNullOrEmpty(manager.sro_ogrn) && !string.IsNullOrEmpty(manager.sro_address) && !string.IsNullOrEmpty(manager.memberof))
			{
				ContactDS newSRO = new ContactDS();
				ContactDS.ContactRow contactNew = ContactBO.NewContactRow(newSRO);
				contactNew.type_id = DBCommon.GetGuid(DBCommon.ContactType.SelfRegulatoryOrganization);
				contactNew.lastname = manager.memberof;
				contactNew.inn = manager.sro_inn;
				contactNew.ogrn = manager.sro_ogrn;
				contactNew.a_address = manager.sro_address;
				newSRO.Contact.AddContactRow(contactNew);
				ContactBO.Create(newSRO);
				// The new contact is re-read by memberof name, so the result is whatever
				// GetSROByName returns first for that name.
				row = ContactBO.GetSROByName(manager.memberof).FirstOrDefault();
			}

			if (row != null)
			{
				var rowNotifyMember = ConstructNotifyModel(row, "", true);
				log.WarnFormat("JsonDBFactory закончили выполнение GetSRO");
				log.WarnFormat("AssemblyController закончили выполнение GetSRO");
				return JsonConvert.SerializeObject(rowNotifyMember);
			}

			log.WarnFormat("JsonDBFactory закончили выполнение GetSRO");
			log.WarnFormat("AssemblyController закончили выполнение GetSRO");
			return JsonConvert.SerializeObject(null);
		}

		/// <summary>
		/// Any error while loading or mapping heirs is logged and swallowed, so callers always get
		/// a JSON array, "[]" on failure.
		/// </summary>
		public static string GetDebtorHeir(Guid debtorId)
		{
			try
			{
				// Получаем наследников и мапим в DTO, нужную для заполнения грида "Состав участников" на форме выбора участников
				var congressParticipants = new DebtorFamilyDAO(DB.g_Connection).GetHeirsByDebtorId(debtorId);
				var resultHeirs = new HeirAdapter(debtorId).MapToHeirsList(congressParticipants);
				return JsonConvert.SerializeObject(resultHeirs);
			}
			catch (Exception e)
			{
				TypeLogger.Error("Произошла ошибка при получении списка наследников в собраниях.", e);
			}

			return "[]";
		}

		/// <summary>
		/// Finds the contact matching the debtor's fullname and inn. If none exists, it creates one
		/// from the debtor row, links it to the debtor and re-reads it before building the notify
		/// model. The variable named manager holds the debtor row, and indexing [0] assumes the
		/// debtor exists: an empty table throws instead of yielding null.
		/// </summary>
		public static string GetPhysicFIOAndAddress(Guid debtorId)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetPhysicFIOAndAddress");
			// Получение контактов за состав участников
			var manager = DeptorBO.GetById(debtorId).Deptor[0];
			var physic = ContactBO.ExistsByNameINN(manager.fullname, manager.inn, Guid.Empty).Contact.FirstOrDefault();
			if (physic == null)
			{
				var contactDebtorPhysicId = ContactBO.CreateContactOnDeptor(manager);
				DeptorContactsBO.Insert(debtorId, contactDebtorPhysicId);
				physic = ContactBO.GetById(contactDebtorPhysicId).Contact.FirstOrDefault();
			}

			if (physic != null)
			{
				var rowNotifyMember = ConstructNotifyModel(physic, "", true);
				log.WarnFormat("JsonDBFactory закончили выполнение GetPhysicFIOAndAddress");
				log.WarnFormat("AssemblyController закончили выполнение GetPhysicFIOAndAddress");
				return JsonConvert.SerializeObject(rowNotifyMember);
			}

			log.WarnFormat("JsonDBFactory закончили выполнение GetPhysicFIOAndAddress");
			log.WarnFormat("AssemblyController закончили выполнение GetPhysicFIOAndAddress");
			return JsonConvert.SerializeObject(null);
		}

		/// <summary>
		/// Builds the debtor's director name from the manager_* fields, then finds or creates that
		/// contact and returns its notify model. The method throws when the debtor is missing.
		/// </summary>
		public static string GetFIODirectorAndAddress(Guid debtorId)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetFIODirectorAndAddress");
			var deptor = DeptorBO.GetById(debtorId).Deptor.FirstOrDefault();
			if (deptor == null)
			{
				throw new Exception("Должник не найден!");
			}

			string director = "";
			if (!deptor.Ismanager_lastnameNull())
			{
				director += deptor.manager_lastname;
			}

			// With manager_type 1, last, first and middle names are joined with single spaces: X,
			// Y, Z give "X Y Z". Otherwise the first name is appended with no separator: X and Y
			// give "XY".
			if (deptor.manager_type == 1) // Физ.лицо
			{
				director += deptor.Ismanager_firstnameNull() ? "" : " " + deptor.manager_firstname;
				director += deptor.Ismanager_middlenameNull() ? "" : " " + deptor.manager_middlename;
			}
			else
			{
				director += deptor.Ismanager_firstnameNull() ? "" : deptor.manager_firstname;
			}

			// When every name field is null or empty, the method returns JSON null without
			// touching contacts.
			if (director == "")
			{
				log.WarnFormat("JsonDBFactory закончили выполнение GetFIODirectorAndAddress");
				log.WarnFormat("AssemblyController закончили выполнение GetFIODirectorAndAddress");
				return JsonConvert.SerializeObject(null);
			}

			// Replace runs a single pass over non-overlapping pairs, so four spaces become two
			// rather than one. The lookup matches by name only.
			var directorContact = ContactBO.ExistsByName(director.Replace("  ", " ")).Contact.FirstOrDefault();
			if (directorContact == null)
			{
				var contactDebtorPhysicId = ContactBO.CreateContactOnDirectorDeptor(deptor);
				DeptorContactsBO.Insert(debtorId, contactDebtorPhysicId);
				directorContact = ContactBO.GetById(contactDebtorPhysicId).Contact.FirstOrDefault();
			}

			if (directorContact != null)
			{
				var rowNotifyMember = ConstructNotifyModel(directorContact, "", true);
				log.WarnFormat("JsonDBFactory закончили выполнение GetFIODirectorAndAddress");
				log.WarnFormat("AssemblyController закончили выполнение GetFIODirectorAndAddress");
				return JsonConvert.SerializeObject(rowNotifyMember);
			}

			log.WarnFormat("JsonDBFactory закончили выполнение GetFIODirectorAndAddress");
			log.WarnFormat("AssemblyController закончили выполнение GetFIODirectorAndAddress");
			return JsonConvert.SerializeObject(null);
		}

		/// <summary>
		/// Returns the stored contact's notify model when the procedure already has a rosreestr_id
		/// that resolves to a contact. Otherwise it returns a RosreestrSearchInfo with the debtor's
		/// INN and full address, so the JSON shape differs between the two outcomes. It throws only
		/// on the second path when the debtor is missing.
		/// </summary>
		public static string GetRosreestr(Guid deptorId, Guid manProcId)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetRosreestr");
			var manproc = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
			if (!manproc.Isrosreestr_idNull())
			{
				var notifyMemberRow = ContactBO.GetById(manproc.rosreestr_id).Contact.FirstOrDefault();
				if (notifyMemberRow != null)
				{
					var rowNotifyMember = ConstructNotifyModel(notifyMemberRow, "", true);
					log.WarnFormat("JsonDBFactory закончили выполнение GetRosreestr");
					log.WarnFormat("AssemblyController закончили выполнение GetRosreestr");
					return JsonConvert.SerializeObject(rowNotifyMember);
				}
			}

			var deptor = DeptorBO.GetById(deptorId).Deptor.FirstOrDefault();
			if (deptor == null)
			{
				throw new Exception("Должник не найден!");
			}

			log.WarnFormat("JsonDBFactory закончили выполнение GetRosreestr");
			log.WarnFormat("AssemblyController закончили выполнение GetRosreestr");
			return JsonConvert.SerializeObject(new RosreestrSearchInfo
			{
				DebtorINN = deptor.inn,
				DebtorAddress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.FullAddressWithRegion)
			});
		}

		/// <summary>
		/// Acts only when the procedure has no rosreestr_id yet; an existing link is never
		/// replaced. Input without FullName or Id is ignored silently. Address must be non-null
		/// because its AddressString is read.
		/// </summary>
		public static void SaveRosreestr(Guid manProcID, string jsonRosreestr)
		{
			log.WarnFormat("JsonDBFactory начали выполнение SaveRosreestr");
			var manprocds = ManagerProcedureBO.GetByManProcId(manProcID);
			var manproc = manprocds.ManagerProcedure[0];
			var jsonNotify = JsonConvert.DeserializeObject<NotifyMember>(jsonRosreestr);
			if (manproc.Isrosreestr_idNull())
			{
				if (string.IsNullOrEmpty(jsonNotify.FullName))
				{
					return;
				}
				if (!jsonNotify.Id.HasValue)
				{
					return;
				}
				// The procedure is updated to point at the ID before the contact with that same ID
				// is created, so a failing Create leaves the procedure referring to an ID with no
				// contact row.
				manproc.rosreestr_id = jsonNotify.Id.Value;
				ManagerProcedureBO.Update(manprocds);
				ContactDS contactds = new ContactDS();
				ContactDS.ContactRow contactrow = ContactBO.NewContactRow(contactds);
				contactrow.contact_id = jsonNotify.Id.Value;
				contactrow.lastname = jsonNotify.FullName;
				contactrow.shortname = jsonNotify.ShortName;
				contactrow.fulladdress = jsonNotify.Address.AddressString;
				contactrow.a_address = jsonNotify.Address.AddressString;
				contactrow.type_id = Common.Util.ParseGuid("{00000003-0000-0000-0000-000000000000}");
				contactds.Contact.AddContactRow(contactrow);
				log.WarnFormat("JsonDBFactory внутри SaveRosreestr - начали создание контрагента Росреестра");
				ContactBO.Create(contactds);
				log.WarnFormat("JsonDBFactory внутри SaveRosreestr - закончили создание контрагента Росреестра");
			}

			log.WarnFormat("JsonDBFactory закончили выполнение SaveRosreestr");
			log.WarnFormat("AssemblyController закончили выполнение SaveRosreestr");
		}

		/// <summary>
		/// Returns an empty string, not JSON, when the procedure has no contact_id. Indexing
		/// Contact[0] assumes that contact exists.
		/// </summary>
		public static string GetJudgeInfo(Guid manProcID)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetJudgeInfo");
			var manproc = ManagerProcedureBO.GetByManProcId(manProcID).ManagerProcedure[0];
			if (manproc.Iscontact_idNull())
			{
				return string.Empty;
			}

			var notifyMemberRow = ContactBO.GetById(manproc.contact_id).Contact[0];
			log.WarnFormat("JsonDBFactory закончили выполнение GetJudgeInfo");
			log.WarnFormat("AssemblyController закончили выполнение GetJudgeInfo");
			return JsonConvert.SerializeObject(ConstructNotifyModel(notifyMemberRow, "", true));
		}

		/// <summary>
		/// Fills one data set in two steps: registry rows for creditor type 3, then the claims
		/// included as of assemblyDate. The second call works on the set filled by the first, so
		/// the order matters.
		/// </summary>
		private static CreditorRegistryDS FillCreditorsThirdStage(Guid manProcID, DateTime assemblyDate)
		{
			log.WarnFormat("JsonDBFactory начали выполнение FillCreditorsThirdStage");

			byte byCreditorType = 3;
			CreditorRegistryDS creditorsDS = new CreditorRegistryDS();

			CreditorRegistryBO.GetAllFirstSecondParts(manProcID, byCreditorType, creditorsDS, true);

			CreditorClaimBO.GetListIncludedByManProcId(creditorsDS, assemblyDate, manProcID);

			log.WarnFormat("JsonDBFactory закончили выполнение FillCreditorsThirdStage");
			return creditorsDS;
		}

		/// <summary>
		/// JSON wrapper around GetCreditorsBuildersForMembers with the same arguments.
		/// </summary>
		public static string GetCreditorsBuildersForMembersAsJson(Guid manProcId, DateTime assemblyDate)
		{
			return JsonConvert.SerializeObject(GetCreditorsBuildersForMembers(manProcId, assemblyDate));
		}

		/// <summary>
		/// Collects members in three groups. The first two read queue parts 1 and 2, using the
		/// values 10 and 3 respectively, and use the КонкурсныйКредитор status description. The
		/// third reads building creditors with 100 and uses the УчастникСтроительства description.
		/// Within the first two groups, part 2 rows are added before part 1 rows.
		/// </summary>
		public static List<CreditorMember> GetCreditorsBuildersForMembers(Guid manProcId, DateTime assemblyDate)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetCreditorsBuildersForMembers");
			string str1 = CodeAndDescriptionAttribute.GetDescription(StatusRepr.КонкурсныйКредитор);
			string strExcluded = CodeAndDescriptionAttribute.GetDescription(StatusRepr.УчастникСтроительства);
			byte byQueuePart1 = 1;
			byte byQueuePart2 = 2;
			byte byQueuePart3 = 10;
			byte byMother = 3;

			ContactDS.ContactDataTable allK1s = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, byQueuePart1, byQueuePart3);
			ContactDS.ContactDataTable allK2s = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, byQueuePart2, byQueuePart3);
			CreditorRegistryDS allCreditorsAllQueues = new CreditorRegistryDS();
			// allCreditorsAllQueues is filled once here and passed to every AddCreditorsToList
			// call as shared lookup data.
			CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, allCreditorsAllQueues, true);
			CreditorClaimBO.GetListIncludedByManProcId(allCreditorsAllQueues, assemblyDate, manProcId);
			List<CreditorMember> resultMembers = new List<CreditorMember>();

			AddCreditorsToList(allK2s, resultMembers, str1, manProcId, assemblyDate, byQueuePart3, allCreditorsAllQueues);
			AddCreditorsToList(allK1s, resultMembers, str1, manProcId, assemblyDate, byQueuePart3, allCreditorsAllQueues);

			ContactDS.ContactDataTable motherK1s = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, byQueuePart1, byMother);
			ContactDS.ContactDataTable motherK2s = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, byQueuePart2, byMother);
			List<CreditorMember> motherMembers = new List<CreditorMember>();
			AddCreditorsToList(motherK2s, motherMembers, str1, manProcId, assemblyDate, byMother, allCreditorsAllQueues);
			AddCreditorsToList(motherK1s, motherMembers, str1, manProcId, assemblyDate, byMother, allCreditorsAllQueues);

			byte byBuilding = 100;
			List<CreditorMember> buildingMembers = new List<CreditorMember>();

			var buildingK4s = CreditorRegistryBO.GetIncludedBuildingByDate(manProcId, assemblyDate);
			// Claim history is loaded into the shared set only at this point, so only the building
			// group's call sees history rows.
			CreditorClaimHistoryBO.GetListByManprocId(allCreditorsAllQueues, manProcId);

			AddCreditorsToList(buildingK4s, buildingMembers, strExcluded, manProcId, assemblyDate, byBuilding, allCreditorsAllQueues);

			List<CreditorMember> all = new List<CreditorMember>();
			all.AddRange(resultMembers);
			all.AddRange(motherMembers);
			all.AddRange(buildingMembers);

			// The combined list keeps group order (10, then 3, then building) before
			// SumDuplicateCreditors merges creditors appearing more than once.
			List<CreditorMember> listResult = SumDuplicateCreditors(all);

			log.WarnFormat("JsonDBFactory закончили выполнение GetCreditorsBuildersForMembers");
			log.WarnFormat("AssemblyController закончили выполнение GetCreditorsForMembers");
			return listResult;
		}

		/// <summary>
		/// Loads the same registry and included-claims data as the member method, lets
		/// AddCoCreditorsToNotificationList fill the claim groups and serializes them. An empty
		/// result becomes "[]".
		/// </summary>
		public static string GetGroupClaimsBuildersForMembers(Guid manProcId, DateTime assemblyDate)
		{
			log.WarnFormat("JsonDBFactory начали выполнение GetGroupClaimsBuildersForMembers");
			var resultClaimGroupList = new List<ClaimGroup>();
			var allCreditorsAllQueues = new CreditorRegistryDS();
			CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, allCreditorsAllQueues, true);
			CreditorClaimBO.GetListIncludedByManProcId(allCreditorsAllQueues, assemblyDate, manProcId);
			AddCoCreditorsToNotificationList(resultClaimGroupList, assemblyDate, allCreditorsAllQueues, manProcId);

			log.WarnFormat("JsonDBFactory закончили выполнение GetGroupClaimsBuildersForMembers");
			log.WarnFormat("AssemblyController закончили выполнение GetGroupClaimsForMembers");
			return JsonConvert.SerializeObject(resultClaimGroupList);
		}
	}
}
