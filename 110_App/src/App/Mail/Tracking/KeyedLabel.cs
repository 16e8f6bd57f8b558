/*
 * A plain data holder pairing a Guid id with a label and an active flag.
 */
namespace App.Mail.Tracking;

using System;

public class KeyedLabel {
    public Guid Id { get; set; }

    public string Label { get; set; }

    public bool IsActive { get; set; }
}
