namespace OBVEVO.Domain.PublicLegalEntity
{
    /// <summary>
    /// A debtor's former spouse as a relative (debtors_family.relationship), which the procedure import's
    /// 6.3 converter writes for the spouses of older files, apart from the current spouse
    /// (DebtorFamily.RelationshipType.Spouse); the values collide with none of RelationshipType's.
    /// </summary>
    public enum Relationship : short
    {
        FormerSpouse = 3,
        Divorced = 4,
    }
}
