using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	public class CandidateDictionary: Dictionary<Guid, CreditorCandidate[]>, IDefaultSerializable, IComparable {
		public int CompareTo(object? obj) {
			// Anything that is not a dictionary of the same shape becomes null here and compares
			// as -1.
			var other = obj as Dictionary<Guid, CreditorCandidate[]>;
			// Должны равняться объекты, состоящие при помощи присваивания
			if(this.Equals(other))
				return 0;

			if(other == null)
				return -1;

			// Zip pairs entries by enumeration order and stops at the shorter dictionary, so only
			// keys are compared and a different count of entries can still yield 0.
			var isEqual = this.Zip(other, (first, second) => first.Key.Equals(second.Key)).All(_ => _);
			if(!isEqual)
				return -1;

			return 0;
		}

		public object DefaultWriteObject => new object[] {};
	}
}
