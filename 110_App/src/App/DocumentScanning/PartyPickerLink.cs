/*
 * A link label for picking a party: a click opens a ResultForm on the current PremiseForm, and on
 * OK the returned form becomes the party, the label text is refreshed and registered handlers run.
 */
using System;
using System.Windows.Forms;
using App.Browsing;
using App.DebtDialogs;
using App.Resources;
using System.Threading;

namespace App.DocumentScanning {
	public class PartyPickerLink : LinkLabel {
		private const string DefaultText = "Указать...";
		private PremiseForm party;
		private Action clicked;
		public PartyPickerLink() {
		}

		public PremiseForm GetParty() {
			// Created on first use so the dialog always gets a non-null form.
			return party ?? (party = new PremiseForm());
		}

		public void SetParty(PremiseForm value) {
			party = value;
			string text = party.ToString();
			// Empty text falls back to StringTable.CiO(); a null value throws on ToString before
			// this check.
			if (string.IsNullOrEmpty(text)) {
				Text = StringTable.CiO();
				return;
			}

			Text = text;
		}

		public void AddClicked(Action handler) {
			Action current = clicked;
			Action previous;
			// Lock-free update: the swap succeeds only if clicked still holds the delegate just
			// read, otherwise it retries with the newer one.
			do {
				previous = current;
				Action combined = (Action)Delegate.Combine(previous, handler);
				current = Interlocked.CompareExchange(ref clicked, combined, previous);
			} while (current != previous);
		}

		public void RemoveClicked(Action handler) {
			Action current = clicked;
			Action previous;
			do {
				previous = current;
				Action removed = (Action)Delegate.Remove(previous, handler);
				current = Interlocked.CompareExchange(ref clicked, removed, previous);
			} while (current != previous);
		}

		protected override void OnClick(EventArgs e) {
			using (ResultForm dialog = new ResultForm(GetParty())) {
				// Cancelling leaves the party and text unchanged and fires no handlers.
				if (dialog.ShowDialog(this) == DialogResult.OK) {
					SetParty(dialog.HookContextMenu());
					clicked?.Invoke();
				}
			}
		}
	}
}
