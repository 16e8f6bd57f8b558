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

			// Entries are matched by key; the counts must agree and the candidate arrays are
			// compared element by element.
			var isEqual = this.Count == other.Count && this.All(pair => other.TryGetValue(pair.Key, out var candidates)
				&& (ReferenceEquals(pair.Value, candidates) || (pair.Value != null && candidates != null && pair.Value.SequenceEqual(candidates))));
			if(!isEqual)
				return -1;

			return 0;
		}

		public object DefaultWriteObject => new object[] {};
	}
}
